' Adds fence hatching along one picked model-space curve. createSig picks the curve, calls
' getDefaults, applies the given display type and calls saveCacheData. saveCacheData rebuilds the
' generated lines and tags the curve and each generated entity with XData. getCacheData reads
' spacing, length and type back from the HMapSig record on the first generated entity, using the
' same fixed offsets that saveCacheData writes. The three browsable properties expose these values
' to a property grid and refuse distances that are not positive.
Imports System.Linq
Imports System.Math
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools

Partial Public Class HMapObjects

  'Signatur-Objekt für Zaunsignaturen
  Partial Public Class HMapSigZaun
    Inherits HMapSigBase

    ''' <summary>
    ''' Hands the parent type to the base constructor; this constructor sets no signature fields.
    ''' </summary>
    Public Sub New(ByRef ParentClassType As Type)
     MyBase.New(ParentClassType)
    End Sub
    Public Sub myFinalize()
        MyBase.myFinalize()
    End Sub
    '-------------------------------------------------------------------------------------
    '- Distanz der Signaturlinien (am Plot in mm) -----------------------------------------
    <System.ComponentModel.Category("HMapSig-Zaun")> _
    <System.ComponentModel.Description("Abstand der Signaturlinien (mm am Plot)")> _
    <System.ComponentModel.DefaultValue(6.0)> _
    <System.ComponentModel.DisplayName("Abstand SignaturLinien")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property SigDist As Double
        Get
            Return pSigDist
        End Get
        Set(ByVal value As Double)
            ' A value of zero or below only shows a message box and keeps the old value.
            ' DefaultValue above affects only the property grid's reset and display, not the
            ' field's starting value.
            If value <= 0.0 Then
                MsgBox("Wert unzulässig, muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
            Else
                pSigDist = value
            End If
        End Set
    End Property
    '-------------------------------------------------------------------------------------
    '- Länge der Signaturlinien (am Plot in mm) -------------------------------------------
    <System.ComponentModel.Category("HMapSig-Zaun")> _
    <System.ComponentModel.Description("Länge der Signaturlinien (mm am Plot)")> _
    <System.ComponentModel.DefaultValue(0.5)> _
    <System.ComponentModel.DisplayName("Länge SignaturLinien")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property SigDist2 As Double
        Get
            Return pSigDist2
        End Get
        Set(ByVal value As Double)
            ' Same rule as SigDist: zero or a negative value keeps the previous length.
            If value <= 0.0 Then
                MsgBox("Wert unzulässig, muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
            Else
                pSigDist2 = value
            End If
        End Set
    End Property

    '- Berechnung der Signaturlinien ------------------------------------------------------
    <System.ComponentModel.Category("HMapSig-Zaun")> _
    <System.ComponentModel.Description("Darstellungstyp der Zaun-Signaturlinien")> _
    <System.ComponentModel.DefaultValue(0)> _
    <System.ComponentModel.DisplayName("Darstellungstyp")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property CalcType As Integer
        Get
            Return pCalcType
        End Get
        Set(ByVal value As Integer)
            ' Accepted without a range check; saveCacheData stores it as text in the XData record.
            pCalcType = value
        End Set
    End Property

    Public Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal ReInit As Boolean) As Boolean
        getCacheData = False
        If getAllGeom(TrAct, AcadDoc, ReInit) Then
            ' Item(0) needs pSigLines to hold at least one ID once getAllGeom returns True; only
            ' the first generated entity is read.
            Dim SigObj As DBObject = getObjectByObjectID(TrAct, pSigLines.Item(0), OpenMode.ForRead)

            If SigObj IsNot Nothing AndAlso SigObj.XData IsNot Nothing Then
                Dim TV As TypedValue()
                ' The array can hold records of several applications, so the loop looks for the
                ' 1001 entry named HMapSig and reads values at fixed offsets from it.
                TV = SigObj.XData.AsArray
                For i As Integer = 0 To TV.GetUpperBound(0)
                    If TV(i).TypeCode = 1001 AndAlso TV(i).Value.ToString = "HMapSig" Then
                        Try
                            ' Offsets follow saveCacheData: +3 is the type (written as text and
                            ' converted back by CType), +4 the spacing and +7 the length.
                            pCalcType = CType(TV(i + 3).Value, Integer)
                            pSigDist = CType(TV(i + 4).Value, Double)
                            ' A record with fewer than eight entries has no length, so the setting
                            ' HMapSig_MauerDist2 is used instead.
                            If TV.GetUpperBound(0) >= i + 7 Then
                                pSigDist2 = CType(TV(i + 7).Value, Double)
                            Else
                                pSigDist2 = My.Settings.HMapSig_MauerDist2
                            End If
                            getCacheData = True
                        Catch ex As Exception
                            TORTERIOTools.TORTERIOMessaging.MessageAdd("Daten der Signatur nicht konsistent, Detailinformation Abrufen wurde abgebrochen (SignaturID: '" & Key & "', Element-Handle: '" & Hex(pSigLines.Item(0).Handle.Value) & "')", "TORTERIO.HMap.HMapObjects.HMapSigZaun.getCacheData", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
                            ' After a failed conversion the search goes on with later entries; the
                            ' result stays False unless another HMapSig record converts.
                            Continue For
                        End Try
                        Exit For
                    End If
                Next
            End If
        End If
    End Function
    '---------------------------------------------------------------------------------------
    '- Signaturlinien neu erzeugen und Signatur-Details als XData speichern ---------------
    Public Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
        ' Result is False when no lines are created or writing the XData throws. A missing
        ' border still returns True.
        saveCacheData = True
        ' A fence needs only this one curve, unlike the two-edge stair.
        If pBorderObjID1.IsValid Then
            'Ref-Linien löschen
            deleteSigLines(TrAct, AcadDoc)

            'Ref-Linien erzeugen
            If createSigLines(TrAct, AcadDoc) Then
                'Signaturexistenz-Information als XData auf HMap-Linie
                Dim ValType1(2) As Short
                Dim ValData1(2) As Object
                Dim ValType2(7) As Short
                Dim ValData2(7) As Object
                Try
                    'Signaturlinie
                    ValType1(0) = 1001 : ValData1(0) = Key                    'Anwendungsname
                    ' The fence curve gets role Border1 and code 1 under the application name Key.
                    ValType1(1) = 1071 : ValData1(1) = SigEntityType.Border1  '=1001
                    ValType1(2) = 1070 : ValData1(2) = 1                      'Code für MapLinie
                    CType(getObjectByObjectID(TrAct, pBorderObjID1, OpenMode.ForWrite).AcadObject, BricscadDb.AcadEntity).SetXData(ValType1, ValData1)

                    'SignaturSubs setzen
                    If Not pSigLines Is Nothing AndAlso pSigLines.Count > 0 Then
                        'Setzen in Erzeugungslinien
                        ValType1(0) = 1001 : ValData1(0) = Key                  'Anwendungsname
                        ' Generated entities get role SubEnt and code 2 in the same layout.
                        ValType1(1) = 1071 : ValData1(1) = SigEntityType.SubEnt '=1000
                        ValType1(2) = 1070 : ValData1(2) = 2                    'Code für Erzeugungslinien

                        'Setzen der eigentlichen Signatur-Details auf die Erzeugungslinien
                        ValType2(0) = 1001 : ValData2(0) = "HMapSig"                      'Anwendungsname
                        ValType2(1) = 1000 : ValData2(1) = Key                            'Signatur-Key
                        ValType2(2) = 1000 : ValData2(2) = "HMapZaun"
                        ' The display type is stored as a 1000 string, unlike the numeric entries
                        ' around it; getCacheData converts it back.
                        ValType2(3) = 1000 : ValData2(3) = pCalcType.ToString             'Darstellungstyp
                        ValType2(4) = 1040 : ValData2(4) = pSigDist                      'Muster-Abstand
                        ValType2(5) = 1070 : ValData2(5) = 0                              'reserviert (für Rotation)
                        ValType2(6) = 1070 : ValData2(6) = 4                              'reserviert
                        ' The eighth entry holds the line length; getCacheData falls back to a
                        ' setting when it is missing.
                        ValType2(7) = 1040 : ValData2(7) = pSigDist2
                        For Each SigID As ObjectId In pSigLines
                            CType(getObjectByObjectID(TrAct, SigID, OpenMode.ForWrite).AcadObject, BricscadDb.AcadEntity).SetXData(ValType1, ValData1)
                            CType(getObjectByObjectID(TrAct, SigID, OpenMode.ForWrite).AcadObject, BricscadDb.AcadEntity).SetXData(ValType2, ValData2)
                        Next
                    End If

                Catch ex As Exception
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Schreiben der Signatur-Detailinformation wurde abgebrochen (SignaturID: '" & Key & "')", "TORTERIO.HMap.HMapObjects.HMapSigZaun.saveCacheData", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
                    saveCacheData = False
                End Try
            Else    'createRefLines
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Es konnten keine Signaturlinien generiert werden", "TORTERIO.HMap.HMapObjects.HMapSigZaun.saveCacheData", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
                saveCacheData = False
            End If
        End If
    End Function
    '------------------------------------------------------------------------------------------------------------------------------------
    '- Signatur und benötigte Elemente erzeugen (inkl. Transaction)
    '- Objekt HMapSigZaun (HMapSig) returnen
    Public Shared Function createSig(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal CalcType As Integer) As HMapSigZaun
        createSig = Nothing
        'Anwendung initialisieren
        Dim BorderObj As Curve = Nothing
        ' Any exception from picking or saving is logged, and the caller then gets Nothing.
        Try
            'Start zeichnungsübergreifende Deklarationen (Prototypen)
            Dim ModelSpace As BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForRead)

            'Auswahl des Elements (der Zaunlinie)
            BorderObj = selectSingleCurve(TrAct, AcadDoc, vbCr & "Zaunlinie wählen: ", OpenMode.ForRead, False)

            ' Rejects a missing pick and any curve not owned by model space.
            If Not BorderObj Is Nothing AndAlso BorderObj.OwnerId = ModelSpace.ObjectId Then
                Dim NewSig As HMapSigZaun = New HMapSigZaun(BorderObj.ObjectId, CreateSigKey("HMapZaun", Hex(BorderObj.Handle.Value)))
                If Not NewSig Is Nothing AndAlso NewSig.getDefaults Then
                    ' The CalcType passed in overrides the value loaded by getDefaults, without a
                    ' range check.
                    NewSig.CalcType = CalcType
                    ' This must be set before saveCacheData, which skips all work while the ID is
                    ' invalid.
                    NewSig.pBorderObjID1 = BorderObj.ObjectId
                    'CacheDaten
                    If NewSig.saveCacheData(TrAct, AcadDoc) Then
                        ' Returned only when the lines were built and tagged; otherwise the result
                        ' stays Nothing.
                        createSig = NewSig
                    End If
                End If
            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Kein Element gezeigt oder Element nicht im Modellbereich", "TORTERIO.HMap.HMapObjects.HMapSigZaun.createSig", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningDialog, False, Nothing)
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Erzeugen der Signatur wurde abgebrochen", "TORTERIO.HMap.HMapObjects.HMapSigZaun.createSig", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
        End Try
    End Function

  End Class
End Class
