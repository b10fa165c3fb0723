' Exposes the Zaun signature's spacing, length and calculation type in a property grid and keeps
' them on the drawing as extended data. saveCacheData deletes and regenerates the signature
' entities, then writes a header record to the border curve and to each signature entity, plus an
' HMapSig record holding the parameters. getCacheData reads those parameters back from the first
' signature entity by fixed offsets, so both methods must agree on the record layout. createSig
' joins the steps for a new object: the user picks a model-space curve, defaults are loaded, the
' calc type is applied and saveCacheData builds and tags the entities.
Imports Autodesk.AutoCAD.DatabaseServices
Imports TORTERIO.HMap.HMapObjects.HMapSigBase
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOTools

Partial Public Class HMapObjects

    Partial Class HMapSigZaun
        Inherits HMapSigBase

        '************************************************************************************************************************************************
#Region " Members "
        '************************************************************************************************************************************************

        '************************************************************************************************************************************************
#End Region
#Region " Properties "
        '************************************************************************************************************************************************

        <System.ComponentModel.Browsable(True)> _
        <System.ComponentModel.DefaultValue(6.0)> _
        <System.ComponentModel.DisplayName("Abstand SignaturLinien")> _
        <System.ComponentModel.Description("Abstand der Signaturlinien (mm am Plot)")> _
        <System.ComponentModel.Category("HMapSig-Zaun")> _
        Public Property SigDist As Double
            Get
                Return Me.pSigDist
            End Get
            Set(ByVal value As Double)
                ' Values of zero or below are refused with a message box and the previous spacing
                ' is kept.
                If value <= 0.0 Then
                    MsgBox("Wert unzulässig, muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                Else
                    Me.pSigDist = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' DefaultValue only tells the property grid which value counts as unchanged; the field is
        ''' not initialised from it.
        ''' </summary>
        <System.ComponentModel.Browsable(True)> _
        <System.ComponentModel.DefaultValue(0.5)> _
        <System.ComponentModel.DisplayName("Länge SignaturLinien")> _
        <System.ComponentModel.Description("Länge der Signaturlinien (mm am Plot)")> _
        <System.ComponentModel.Category("HMapSig-Zaun")> _
        Public Property SigDist2 As Double
            Get
                Return Me.pSigDist2
            End Get
            Set(ByVal value As Double)
                ' Same rule as SigDist: values of zero or below are refused and the previous
                ' length is kept.
                If value <= 0.0 Then
                    MsgBox("Wert unzulässig, muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                Else
                    Me.pSigDist2 = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' CalcType has no range check; any integer is stored and later written to the extended
        ''' data as text.
        ''' </summary>
        <System.ComponentModel.Browsable(True)> _
        <System.ComponentModel.DefaultValue(0)> _
        <System.ComponentModel.DisplayName("Darstellungstyp")> _
        <System.ComponentModel.Description("Darstellungstyp der Zaun-Signaturlinien")> _
        <System.ComponentModel.Category("HMapSig-Zaun")> _
        Public Property CalcType As Integer
            Get
                Return Me.pCalcType
            End Get
            Set(ByVal value As Integer)
                Me.pCalcType = value
            End Set
        End Property

        '************************************************************************************************************************************************
#End Region
#Region " Constructor, Destructor "
        '************************************************************************************************************************************************


        Public Sub New(ByRef ParentClassType As Type)

            MyBase.New(ParentClassType)

        End Sub

        Public Overloads Sub myFinalize()

            '---finalize the Parent-Object------------
            MyBase.myFinalize()

        End Sub


        '************************************************************************************************************************************************
#End Region
#Region " Methods "
        '************************************************************************************************************************************************


        Public Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal ReInit As Boolean) As Boolean

            ' Returns True only when the geometry was collected and an HMapSig record on the first
            ' signature entity was read without error.
            getCacheData = False

            If getAllGeom(TrAct, AcadDoc, ReInit) Then
                ' Parameters are read from the first entry of pSigLines, one of the entities
                ' saveCacheData tags with the full record.
                Dim tmpdbo As DBObject = getObjectByObjectID(TrAct, Me.pSigLines(0), OpenMode.ForRead)
                If tmpdbo IsNot Nothing AndAlso tmpdbo.XData IsNot Nothing Then
                    ' AsArray flattens the data of every application into one array, so the loop
                    ' looks for the 1001 entry named HMapSig and reads values by fixed offsets
                    ' from it.
                    Dim tmprb() As TypedValue = tmpdbo.XData.AsArray 'RegAppName + SigRefID + SigEntityType + SigCalcType + SigMinWall + SignLength
                    Dim tmprb_max As Integer = tmprb.GetUpperBound(0)

                    For i As Integer = 0 To tmprb_max
                        If tmprb(i).TypeCode = 1001 Then
                            If tmprb(i).Value.ToString = "HMapSig" Then
                                Try
                                    ' Offsets follow the buffer saveCacheData writes: +3 calc type
                                    ' stored as text and converted back by CInt, +4 spacing, +7
                                    ' length. Example: HMapSig found at index 4 puts the calc type
                                    ' at 7, the spacing at 8 and the length at 11.
                                    Me.pCalcType = CInt(tmprb(i + 3).Value)
                                    Me.pSigDist = CDbl(tmprb(i + 4).Value)
                                    ' Records ending before +7 carry no length, and it is taken
                                    ' from the HMapSig_MauerDist2 setting instead.
                                    If tmprb.GetUpperBound(0) >= i + 7 Then
                                        Me.pSigDist2 = CDbl(tmprb(i + 7).Value)
                                    Else
                                        Me.pSigDist2 = My.Settings.HMapSig_MauerDist2
                                    End If
                                    getCacheData = True
                                Catch ex As Exception
                                    ' A record that is too short or fails to convert is reported
                                    ' and the scan goes on with later entries; the first record
                                    ' read without error ends the loop.
                                    TORTERIOMessaging.MessageAdd("Daten der Signatur nicht konsistent, Detailinformation Abrufen wurde abgebrochen (SignaturID: '" & Me.Key & "', Element-Handle: '" & Hex(Me.pSigLines(0).Handle.Value) & "')", "TORTERIO.HMap.HMapObjects.HMapSigZaun.getCacheData", ex, TORTERIOMessaging.MsgTypes.ErrorBox, False, Nothing)
                                    Continue For
                                End Try
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If

        End Function

        Public Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document) As Boolean

            ' Starts as True, so with an invalid first border nothing is regenerated or written
            ' and the call still reports success.
            saveCacheData = True
            If Me.pBorderObjID1.IsValid Then
                'Signaturlinien löschen
                deleteSigLines(TrAct, AcadDoc)
                'und neu generieren
                If createSigLines(TrAct, AcadDoc) Then
                    ' Each buffer pair is a parallel array of group codes and values for the COM
                    ' SetXData call: 1001 application name, 1000 string, 1040 real, 1070 16-bit
                    ' integer, 1071 32-bit integer.
                    Dim ibuffer(2) As Short
                    Dim tbuffer(2) As Object
                    Dim ibuffer2(7) As Short
                    Dim tbuffer2(7) As Object

                    Try
                        '---Main-Cache in Ent 1 (Grenzlinie)---
                        ibuffer(0) = 1001
                        ' The header uses the object's Key as application name; the border gets
                        ' the Border1 entity type and flag 1.
                        tbuffer(0) = Me.Key
                        ibuffer(1) = 1071
                        tbuffer(1) = SigEntityType.Border1
                        ibuffer(2) = 1070
                        tbuffer(2) = 1 '1 = Grenzlinie

                        ' SetXData replaces only the data of the named application, so tagging the
                        ' border leaves data of other applications in place.
                        CType(getObjectByObjectID(TrAct, Me.pBorderObjID1, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(ibuffer, tbuffer)

                        '---Sub-Cache Daten in Ent 2 (Signaturlinien)---
                        If Me.pSigLines IsNot Nothing AndAlso Me.pSigLines.Count > 0 Then
                            ' The same header buffers are reused with the SubEnt type and flag 2
                            ' for the signature entities.
                            ibuffer(0) = 1001
                            tbuffer(0) = Me.Key
                            ibuffer(1) = 1071
                            tbuffer(1) = SigEntityType.SubEnt
                            ibuffer(2) = 1070
                            tbuffer(2) = 2 '2 = andere Objekte

                            ' getCacheData reads this record by offset from the HMapSig entry, so
                            ' the order here has to match the offsets used there.
                            ibuffer2(0) = 1001
                            tbuffer2(0) = "HMapSig"
                            ibuffer2(1) = 1000
                            tbuffer2(1) = Me.Key
                            ibuffer2(2) = 1000
                            tbuffer2(2) = "HMapZaun"
                            ibuffer2(3) = 1000
                            tbuffer2(3) = Me.pCalcType.ToString
                            ibuffer2(4) = 1040
                            tbuffer2(4) = Me.pSigDist
                            ibuffer2(5) = 1070
                            tbuffer2(5) = 0 'nicht mehr verwendet (frühere MinWall)
                            ibuffer2(6) = 1070
                            ' getCacheData does not read this value; it detects the trailing
                            ' length by the array's size instead.
                            tbuffer2(6) = 4 'v4
                            ibuffer2(7) = 1040
                            tbuffer2(7) = Me.pSigDist2

                            ' Each entity is tagged under two application names, Key and HMapSig,
                            ' so the two calls keep two separate records.
                            For Each tmpsigid As ObjectId In Me.pSigLines
                                CType(getObjectByObjectID(TrAct, tmpsigid, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(ibuffer, tbuffer)
                                CType(getObjectByObjectID(TrAct, tmpsigid, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(ibuffer2, tbuffer2)
                            Next
                        End If
                    Catch ex As Exception
                        TORTERIOMessaging.MessageAdd("Schreiben der Signatur-Detailinformation wurde abgebrochen (SignaturID: '" & Me.Key & "')", "TORTERIO.HMap.HMapObjects.HMapSigZaun.saveCacheData", ex, TORTERIOMessaging.MsgTypes.ErrorBox, False, Nothing)
                        ' An exception stops the loop; entities tagged before it keep their data
                        ' while the call returns False.
                        saveCacheData = False
                    End Try
                Else
                    ' Generation produced nothing, which is reported and returned as failure.
                    TORTERIOMessaging.MessageAdd("Es konnten keine Signaturlinien generiert werden", "TORTERIO.HMap.HMapObjects.HMapSigZaun.saveCacheData", Nothing, TORTERIOMessaging.MsgTypes.ErrorBox, False, Nothing)
                    saveCacheData = False
                End If
            End If

        End Function

        Public Shared Function createSig(ByRef TrAct As Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal CalcType As Integer) As HMapSigZaun

            ' Asks the user for one curve and builds a fence symbol from the stored defaults with
            ' the given calc type. It returns Nothing on any failure; exceptions are reported
            ' as a message.
            createSig = Nothing
            Dim Border1 As Curve = Nothing
            Try
                Dim MS As BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForRead)
                Border1 = selectSingleCurve(TrAct, AcadDoc, ControlChars.Cr & "Zaunlinie wählen: ", OpenMode.ForRead, False)
                ' Only curves owned by model space are accepted; a missing curve or one owned
                ' elsewhere is reported and Nothing is returned.
                If Border1 IsNot Nothing AndAlso Border1.OwnerId = MS.ObjectId Then
                    ' The key is built from "HMapZaun" and the picked curve's handle in hex.
                    Dim tmpSig As New HMapSigZaun(Border1.ObjectId, CreateSigKey("HMapZaun", Hex(Border1.Handle.Value)))
                    If tmpSig IsNot Nothing Then
                        If tmpSig.getDefaults Then
                            ' The passed calc type overrides the loaded default; it goes through
                            ' the property, which stores it without checking.
                            tmpSig.CalcType = CalcType
                            ' Set explicitly before saving, since saveCacheData does nothing
                            ' unless this id is valid.
                            tmpSig.pBorderObjID1 = Border1.ObjectId
                            ' The object is returned only after its entities were generated and
                            ' tagged.
                            If tmpSig.saveCacheData(TrAct, AcadDoc) Then
                                createSig = tmpSig
                            End If
                        End If
                    End If
                Else
                    TORTERIOMessaging.MessageAdd("Kein Element gezeigt oder Element nicht im Modellbereich", "TORTERIO.HMap.HMapObjects.HMapSigZaun.createSig", Nothing, TORTERIOMessaging.MsgTypes.ErrorEndDialog, False, Nothing)
                End If
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd("Erzeugen der Zaun-Signatur wurde abgebrochen", "TORTERIO.HMap.HMapObjects.HMapSigZaun.createSig", ex, TORTERIOMessaging.MsgTypes.ErrorBox, False, Nothing)
            End Try

        End Function


        '************************************************************************************************************************************************
#End Region
    End Class

End Class
