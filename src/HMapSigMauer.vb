' Holds the Mauer signature's editable spacing and calculation-type properties and stores its
' settings in extended entity data and reads them back. saveCacheData rebuilds the lines with
' createSigLines. It tags both borders and every signature entity with their role under an
' application named after Key. It also writes an internal HMapSig record holding the calc type,
' both distances and two flags. getCacheData runs after getAllGeom has gathered the geometry and
' reads that record back from the first signature entity at fixed offsets, so both methods must
' keep the same field order.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.ApplicationServices
Imports BricscadDb

Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports System.ComponentModel

Partial Public Class HMapObjects
    ''' <summary>
    ''' Signaturklasse "Mauer"
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class HMapSigMauer
        Inherits HMapSigBase

        '''<summary>
        ''' Abstand 1 SignaturLinien
        '''</summary>
        <Browsable(True), DefaultValue(6.0), DisplayName("Abstand 1 SignaturLinien"), Description("Abstand der Signaturliniengruppe (mm am Plot)"), Category("HMapSig-Mauer")>
        Public Property SigDist() As Double
            Set(ByVal value As Double)
                ' Rejected values show a message box and leave pSigDist unchanged; the spacing
                ' must be positive and at least four times the short distance, so with SigDist2 =
                ' 0.5 any value below 2.0 is refused.
                If value <= 0 Then
                    MsgBox("Wert unzulässig, muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap-Hinweis") : Exit Property
                End If
                If value < 4F * pSigDist2 Then
                    MsgBox("Wert unzulässig, muss > 4-fach Abstand-2 sein", MsgBoxStyle.OkOnly, "HMap-Hinweis") : Exit Property
                End If
                pSigDist = value
            End Set
            Get
                Return pSigDist
            End Get
        End Property
        '''<summary>
        ''' Abstand 2 SignaturLinien
        '''</summary>
        <Browsable(True), DefaultValue(0.5), DisplayName("Abstand 2 SignaturLinien"), Description("kurzer Abstand der Signaturlinien innerhalb der 4-er Gruppe (mm am Plot)"), Category("HMapSig-Mauer")>
        Public Property SigDist2() As Double
            Set(ByVal value As Double)
                ' Mirrors the SigDist rule: the short distance must be positive and at most a
                ' quarter of SigDist, so 1.5 is the largest value accepted with SigDist = 6;
                ' rejected values leave pSigDist2 unchanged.
                If value <= 0 Then
                    MsgBox("Wert unzulässig, muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap-Hinweis") : Exit Property
                End If
                If value > pSigDist / 4F Then
                    MsgBox("Wert unzulässig, muss < 1/4 Abstand-1 sein", MsgBoxStyle.OkOnly, "HMap-Hinweis") : Exit Property
                End If
                pSigDist2 = value
            End Set
            Get
                Return pSigDist2
            End Get
        End Property

        '''<summary>
        ''' Darstellungstyp (Rechtwinkel,Winkel zu Mittellinie) der Mauersignaturlinien
        '''</summary>
        <Browsable(True), DefaultValue(0), DisplayName("Darstellungstyp"), Description("Darstellungstyp (Winkel) der Mauersignaturlinien"), Category("HMapSig-Mauer")>
        Public Property CalcType() As Integer
            Set(ByVal value As Integer)
                ' Stored without any range check.
                pCalcType = value
            End Set
            Get
                Return pCalcType
            End Get
        End Property

        ''' <summary>
        ''' Hands the parent class type on to the base constructor.
        ''' </summary>
        Public Sub New(ByRef ParentClassType As Type)
            MyBase.New(ParentClassType)
        End Sub

        ''' <summary>
        ''' Only delegates to the base cleanup.
        ''' </summary>
        Public Overloads Sub myFinalize()
            MyBase.myFinalize()
        End Sub

        ''' <summary>
        ''' Fails as soon as getAllGeom fails; otherwise it returns True only if an HMapSig record
        ''' on the first signature entity could be parsed.
        ''' </summary>
        Public Overloads Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal ReInit As Boolean) As Boolean
            getCacheData = False
            If Not getAllGeom(TrAct, AcadDoc, ReInit) Then
                Exit Function
            End If
            ' Only the first signature entity is read, since saveCacheData writes the same record
            ' to every one.
            Dim DbObj As DBObject = getObjectByObjectID(TrAct, pSigLines.Item(0), OpenMode.ForRead)
            If Not DbObj Is Nothing AndAlso Not DbObj.XData Is Nothing Then
                ' eigene Daten auslesen
                Dim XDataValue As TypedValue() = DbObj.XData.AsArray
                Dim i As Integer
                For i = 0 To XDataValue.GetUpperBound(0)
                    ' XData holds the entries of every application, so the scan looks for the 1001
                    ' application marker with the value HMapSig and reads fields at fixed offsets
                    ' from it.
                    If XDataValue(i).TypeCode = 1001 AndAlso _
                        XDataValue(i).Value.ToString = "HMapSig" Then
                        ' HMap -Appl
                        Try
                            ' Offsets follow the layout written by saveCacheData: +3 calc type
                            ' (stored as text, converted by CInt), +4 SigDist, +7 SigDist2. The
                            ' fields are set directly, so the property checks do not apply.
                            pCalcType = CInt(XDataValue(i + 3).Value) ' 0: SigDist, 1: LineCount, 2: LineLen
                            pSigDist = CDbl(XDataValue(i + 4).Value)
                            If XDataValue.GetUpperBound(0) >= i + 7 Then ' avoid a overrun when i+7 > upper bound
                                pSigDist2 = CDbl(XDataValue(i + 7).Value)
                            Else ' no CalcType 4 data stored, use settings values
                                pSigDist2 = My.Settings.HMapSig_MauerDist2
                            End If
                            getCacheData = True
                        Catch ex As Exception
                            MessageAdd("Daten der Signatur nicht konsistent, Detailinformation Abrufen wurde abgebrochen (SignaturID: '" & Key & "', Element-Handle: '" & Hex(pSigLines.Item(0).Handle.Value) & "')", "TORTERIO.HMap.HMapObjects.HMapSigMauer.getCacheData", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Alert, False, Nothing)
                            ' A malformed record is reported and the scan goes on in case a later
                            ' HMapSig entry parses; the first successful parse ends the loop.
                            Continue For
                        End Try
                        Exit For
                    End If
                Next
            End If
        End Function

        Public Overloads Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            saveCacheData = True
            ' Without both borders nothing is written, yet the method still reports True.
            If Not pBorderObjID1.IsValid OrElse Not pBorderObjID2.IsValid Then Exit Function
            ' erst einmal alle Linien löschen
            deleteSigLines(TrAct, AcadDoc)
            ' createSigLines fills pSigLines with the new entities; if it produces none, no XData
            ' is written and False is returned.
            If Not createSigLines(TrAct, AcadDoc) Then
                MessageAdd("Es konnten keine Signaturlinien generiert werden", "TORTERIO.HMap.HMapObjects.HMapSigMauer.saveCacheData", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Alert, False, Nothing)
                Return False
            End If
            ' Group codes: 1001 is the application name (here the signature Key), 1071 a 32-bit
            ' integer holding the entity role, 1070 a 16-bit integer.
            Dim XDAppName(2) As Short, XDAppValue(2) As Object
            XDAppName(0) = 1001
            XDAppValue(0) = Key
            XDAppName(1) = 1071
            XDAppValue(1) = SigEntityType.Border1
            XDAppName(2) = 1070
            XDAppValue(2) = 1
            Try
                ' Border entities are tagged through their COM wrapper, each with the role Border1
                ' or Border2 and the value 1.
                CType(getObjectByObjectID(TrAct, pBorderObjID1, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(XDAppName, XDAppValue)
                If pBorderObjID2.IsValid Then
                    XDAppName(1) = 1071
                    XDAppValue(1) = SigEntityType.Border2
                    CType(getObjectByObjectID(TrAct, pBorderObjID2, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(XDAppName, XDAppValue)
                End If
                If Not pSigLines Is Nothing AndAlso pSigLines.Count > 0 Then
                    ' write Signature-Line-Data
                    '--------------------------------
                    ' write SigEntType Line-Entity
                    ' write Signature Object Id
                    XDAppName(0) = 1001
                    ' Signature entities reuse the same arrays with the role SubEnt and the value
                    ' 2 under the Key application.
                    XDAppValue(0) = Key
                    XDAppName(1) = 1071
                    XDAppValue(1) = SigEntityType.SubEnt
                    XDAppName(2) = 1070
                    XDAppValue(2) = 2

                    ' set internal Signatur storrage for line-Type depending algorithm data
                    Dim XDInternalName(7) As Short, XDInternalValue(7) As Object
                    ' Record layout read back by getCacheData: 0 application HMapSig, 1 key, 2
                    ' signature type name, 3 calc type as text, 4 SigDist, 5 hidden flag, 6 value
                    ' 4, 7 SigDist2; reordering breaks that reader.
                    XDInternalName(0) = 1001
                    XDInternalValue(0) = "HMapSig"
                    XDInternalName(1) = 1000
                    XDInternalValue(1) = Key
                    XDInternalName(2) = 1000
                    XDInternalValue(2) = "HMapMauer"
                    XDInternalName(3) = 1000
                    XDInternalValue(3) = pCalcType.ToString
                    XDInternalName(4) = 1040
                    XDInternalValue(4) = pSigDist ' 4 = Distance
                    XDInternalName(5) = 1070
                    XDInternalValue(5) = 0 ' 0 = flag IsHidden
                    XDInternalName(6) = 1070
                    XDInternalValue(6) = 4 ' 4 = flag new Mauersignature
                    XDInternalName(7) = 1040
                    XDInternalValue(7) = pSigDist2
                    ' end of internal Data for Mauer-Sig
                    For Each SigLineID As ObjectId In pSigLines
                        ' write Object Data
                        CType(getObjectByObjectID(TrAct, SigLineID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(XDAppName, XDAppValue)
                        ' write internal Data
                        CType(getObjectByObjectID(TrAct, SigLineID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(XDInternalName, XDInternalValue)
                    Next
                End If
            Catch ex As Exception
                ' Any failure while writing is reported with the signature key and makes the
                ' method return False.
                MessageAdd("Schreiben der Signatur-Detailinformation wurde abgebrochen (SignaturID: '" & Key & "')", "TORTERIO.HMap.HMapObjects.HMapSigMauer.saveCacheData", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Alert, False, Nothing)
                Return False
            End Try
            Return True
        End Function

    End Class

End Class
