' Builds and stores a slope signature between two picked curves: the top edge becomes the first
' border and the bottom edge the second. createSig selects both curves, creates the object with a
' key from CreateSigKey and calls saveCacheData. saveCacheData removes the old lines through
' deleteSigLines, asks createSigLines for new ones, then writes XData onto both borders and every
' line. getCacheData runs the other way: after getAllGeom has gathered the borders and lines by
' key, it decodes the settings from the "HMapSig" record of the first line. The encoding in
' saveCacheData and the decoding in getCacheData must stay in step.
Option Strict Off
Option Explicit On

Imports Teigha.DatabaseServices
Imports System.Windows.Forms
Imports Teigha.Runtime
Imports Teigha.Geometry

Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
#If BCAD_Ende = 2021 Then
Imports TORTERIO.HMap.BricscadDb
Imports TORTERIO.HMap.BricscadApp
Imports TORTERIO.HMap.BricscadEditor
#Else
Imports BricscadDb
Imports BricscadApp
Imports BricscadEditor
#End If

Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn

Imports System.ComponentModel

Partial Public Class HMapObjects

    ''' <summary>
    ''' Böschungssignatur
    ''' </summary>
    Partial Public Class HMapSigBoesch
        Inherits HMapObjects.HMapSigBase

        Public Sub New(ByRef ParentClassType As Type)

            MyBase.new(ParentClassType)

        End Sub

        Public Sub myFinalize()

            MyBase.myFinalize()

        End Sub

#Region "Properties"

        <Browsable(True), _
         DefaultValue(20.0), _
         DisplayName("Länge Signaturlinien lang"), _
         Description("Länge der langen Signaturlinien bei 'begrenzter Länge', " & _
                     "aus Verhältnis lang/kurz wird auch das Verhältnis bei 'unbegrenzter Länge' berechnet"), _
         Category("HMapSig-Böschung")> _
        Public Property SigLenLong() As Double
            Get
                Return Me.pSigLenLong
            End Get
            Set(ByVal value As Double)
                ' Values at or below zero, or below the current short length, are rejected with a
                ' message box and the stored value is kept. Because of this cross-check, raising
                ' both lengths means setting the long one first: with 20/10, setting short to 30
                ' before long to 40 fails because 30 >= 20.
                If value <= 0.0 Then
                    MsgBox("Ungültiger Wert, muss > 0.0 sein", vbOKOnly, "HMap-Hinweis")
                ElseIf value < SigLenShort Then
                    MsgBox("Ungültiger Wert, muss > 'Länge Signaturlinien kurz' sein", vbOKOnly, "HMap-Hinweis")
                Else
                    Me.pSigLenLong = value
                End If
            End Set
        End Property 'SigLenLong

        <Browsable(True), _
         DefaultValue(10.0), _
         DisplayName("Länge Signaturlinien kurz"), _
         Description("Länge der kurzen Signaturlinien bei 'begrenzter Länge', " & _
                     "aus Verhältnis lang/kurz wird auch das Verhältnis bei 'unbegrenzter Länge' berechnet"), _
         Category("HMapSig-Böschung")> _
        Public Property SigLenShort() As Double
            Get
                Return Me.pSigLenShort
            End Get
            Set(ByVal value As Double)
                ' Rejects zero or negative values and any value not strictly below SigLenLong. For
                ' example, with the long length at 20, a short length of 20 is refused while 19.5
                ' is kept.
                If value <= 0.0 Then
                    MsgBox("Ungültiger Wert, muss > 0.0 sein", vbOKOnly, "HMap-Hinweis")
                ElseIf value >= SigLenLong Then
                    MsgBox("Ungültiger Wert, muss < 'Länge Signaturlinien lang' sein", vbOKOnly, "HMap-Hinweis")
                Else
                    Me.pSigLenShort = value
                End If
            End Set
        End Property 'SigLenShort

        <Browsable(True), _
         DefaultValue(0), _
         DisplayName("Abstand SignaturLinien"), _
         Description("Abstand der Signaturlinien (mm am Plot)"), _
         Category("HMapSig-Böschung")> _
        Public Property SigDist() As Double
            Get
                Return Me.pSigDist
            End Get
            Set(ByVal value As Double)
                ' Only positive spacings are accepted; saveCacheData writes the value unchanged as
                ' a 1040 real.
                If value <= 0.0 Then
                    MsgBox("Wert unzulässig, muss > 0.0 sein", vbOKOnly, "HMap-Hinweis")
                Else
                    Me.pSigDist = value
                End If
            End Set
        End Property 'SigDist

        <Browsable(True), _
         DefaultValue(0), _
         DisplayName("Signaturlinien-Freilassungen"), _
         Description("Anzahl der Freilassungen/Abstände zwischen Signaturliniengruppen (0-25)"), _
         Category("HMapSig-Böschung")> _
        Public Property SigStep() As Integer
            Get
                Return Me.pStep
            End Get
            Set(ByVal value As Integer)
                ' With at most 25, the combined type code written by saveCacheData ranges from 0
                ' to 255, with the step held in the digits above the units.
                If value < 0 OrElse value > 25 Then
                    MsgBox("Wert unzulässig, erlaubt: 0-25", vbOKOnly, "HMap-Hinweis")
                Else
                    Me.pStep = value
                End If
            End Set
        End Property 'SigStep

        <Browsable(True), _
         DefaultValue(0), _
         DisplayName("Darstellungstyp"), _
         Description("Darstellungstyp der Böschungslinien"), _
         Category("HMapSig-Böschung")> _
        Public Property CalcType() As Integer
            Get
                Return Me.pCalcType
            End Get
            Set(ByVal value As Integer)
                ' No check here: saveCacheData treats 0 and 1 specially and stores every other
                ' value as subtype 4 or 5, which getCacheData reads back as 4.
                Me.pCalcType = value
            End Set
        End Property 'CalcType

        <Browsable(True), _
         DefaultValue(0), _
         DisplayName("Längentyp"), _
         Description("'begrenzte' oder 'unbegrenzte' Länge der Signaturlinien, " & _
                     "bei 'unbegrenzt' werden die Signaturlinien bis zur Böschungsunterkante " & _
                     "geführt, bei 'begrenzt' wird die Maximallänge von 'Länge Signaturlinien ...' " & _
                     "ermittelt"), _
         Category("HMapSig-Böschung")> _
        Public Property SigLenType() As Integer
            Get
                Return Me.pLenType
            End Get
            Set(ByVal value As Integer)
                ' When writing, only 0 selects the first subtype variant and any other value the
                ' second; getCacheData always restores either 0 or 1.
                Me.pLenType = value
            End Set
        End Property 'SigLenType

#End Region

#Region "Methoden"

        ''' <summary>
        ''' füllt die LokalenVariblen mit Werten auf
        ''' </summary>
        Public Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal ReInit As Boolean) As Boolean

            Dim ret As Boolean = False
            ' getAllGeom returns True only when the first border is valid and at least one
            ' signature line was found, so Item(0) below exists. The settings are read from that
            ' first line alone, since saveCacheData gives every line the same record.
            If Me.getAllGeom(TrAct, AcadDoc, ReInit) = True Then
                Dim xdataSubObj As DBObject = TORTERIOAcTools.getObjectByObjectID(TrAct, Me.pSigLines.Item(0), OpenMode.ForRead)
                If Not xdataSubObj Is Nothing AndAlso Not xdataSubObj.XData Is Nothing Then
                    Dim tvs As TypedValue() = xdataSubObj.XData.AsArray
                    Dim tvsLen As Integer = tvs.GetUpperBound(0)

                    ' Searches for the "HMapSig" application entry; values are taken at fixed
                    ' offsets from it, matching the layout of saveCacheData: +3 type code string,
                    ' +4 spacing, +7 long length, +8 short length.
                    For i As Integer = 0 To tvsLen
                        Dim tv As TypedValue = tvs(i)

                        If tv.TypeCode = 1001 AndAlso tv.Value.ToString = "HMapSig" Then
                            Try
                                ' den Signaturlinientyp ermitteln
                                Dim tmpValue As Integer = CInt(Val(tvs(i + 3).Value))
                                If tmpValue >= 10 Then
                                    Me.pStep = CInt(Int(tmpValue / 10))
                                    tmpValue = tmpValue - Me.pStep * 10
                                End If
                                Select Case tmpValue
                                    Case 0, 2
                                        Me.pCalcType = 0
                                    Case 1, 3
                                        Me.pCalcType = 1
                                    Case Else
                                        Me.pCalcType = 4
                                End Select
                                Select Case tmpValue
                                    Case 0, 1, 4
                                        Me.pLenType = 0
                                    Case Else
                                        Me.pLenType = 1
                                End Select

                                ' die Werte je nach Signaturtyp übernehmen
                                Me.pSigDist = CDbl(tvs(i + 4).Value)
                                ' If the record ends before the length entries, both lengths fall
                                ' back to the application settings.
                                If tvs.GetUpperBound(0) >= (i + 7) Then
                                    Me.pSigLenLong = CDbl(tvs(i + 7).Value)
                                Else
                                    Me.pSigLenLong = My.Settings.HMapSig_BoeschDistLong
                                End If
                                If tvs.GetUpperBound(0) >= (i + 8) Then
                                    pSigLenShort = CDbl(tvs(i + 8).Value)
                                Else
                                    pSigLenShort = My.Settings.HMapSig_BoeschDistShort
                                End If

                                ret = True

                            Catch ex As System.Exception
                                ' A malformed record, such as one too short for offset +4 or
                                ' holding a non-numeric value, is logged and the scan moves on to
                                ' the next entry. Exit For stops the loop after the first record
                                ' that decodes.
                                TORTERIOMessaging.MessageAdd("Daten der Signatur nicht konsistent, Detailinformation Abrufen " & _
                                           "wurde abgebrochen (SignaturID: '" & Me.Key & _
                                           "', Element-Handle: '" & Hex(Me.pSigLines.Item(0).Handle.Value) & "')", _
                                            "TORTERIO.HMap.HMapObjects.HMapSigBoesch.getCacheData", ex)
                                Continue For
                            End Try
                            Exit For
                        End If
                    Next
                End If
            End If
            Return ret

        End Function

        ''' <summary>
        ''' die temporären Linien und Texte für den Verlauf der Signaturlinien schreiben, 
        ''' die dauerhafen Signaturkennungen an den Rahmen und die Teilobjekte der Signatur
        ''' </summary>
        Public Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean

            Dim ret As Boolean = True
            ' Both borders are required; without them nothing is changed and ret stays True.
            ' deleteSigLines first rescans the drawing by key and erases the current lines,
            ' leaving pSigLines as Nothing before createSigLines is called.
            If Me.pBorderObjID1.IsValid AndAlso Me.pBorderObjID2.IsValid Then
                ' Signaturlinien löschen
                Me.deleteSigLines(TrAct, AcadDoc)
                ' neue Signaturelement
                If Me.createSigLines(TrAct, AcadDoc) Then
                    ' Each line gets two records: tvHMapSig1 under the signature key, which
                    ' getAllGeom reads, and tvHMapSig2 under the "HMapSig" application, which
                    ' getCacheData decodes.
                    Dim tvHMapSig1(2) As Short
                    Dim tvHMapSigValues1(2) As Object
                    Dim tvHMapSig2(8) As Short
                    Dim tvHMapSigValues2(8) As Object

                    Try
                        ' The entity type must directly follow the application name, because
                        ' getAllGeom reads entry i + 1 after the key as the SigEntityType. The
                        ' same array is reused for the second border with only that entry changed.
                        tvHMapSig1(0) = 1001    'EED-Key
                        tvHMapSigValues1(0) = Me.Key
                        tvHMapSig1(1) = 1071    ' Anfang Objektkennung
                        tvHMapSigValues1(1) = SigEntityType.Border1
                        tvHMapSig1(2) = 1070    ' Signaturkenung, Typennummer !!NOTE: Typennummer doof
                        tvHMapSigValues1(2) = 1

                        ' Rahmen
                        CType(TORTERIOAcTools.getObjectByObjectID(TrAct, Me.pBorderObjID1, OpenMode.ForWrite).AcadObject, BricscadDb.AcadEntity).SetXData(tvHMapSig1, tvHMapSigValues1)

                        If Me.pBorderObjID2.IsValid Then
                            tvHMapSig1(1) = 1071    ' Anfang Objektkennung
                            tvHMapSigValues1(1) = SigEntityType.Border2
                            ' Erweiterungsdaten speichern
                            CType(TORTERIOAcTools.getObjectByObjectID(TrAct, Me.pBorderObjID2, OpenMode.ForWrite).AcadObject, BricscadDb.AcadEntity).SetXData(tvHMapSig1, tvHMapSigValues1)
                        End If
                        ' Signaturlinien
                        If Not pSigLines Is Nothing AndAlso pSigLines.Count > 0 Then

                            ' All three entries are set again because the array still holds the
                            ' border values; sub-entities get type SubEnt and the integer 2.
                            tvHMapSig1(0) = 1001    'EED-Key
                            tvHMapSigValues1(0) = Me.Key
                            tvHMapSig1(1) = 1071    ' Anfang Objektkennung
                            tvHMapSigValues1(1) = SigEntityType.SubEnt
                            tvHMapSig1(2) = 1070    ' HMapStatus, Typennummer
                            tvHMapSigValues1(2) = 2

                            tvHMapSig2(0) = 1001 'EED-Key
                            tvHMapSigValues2(0) = "HMapSig"
                            tvHMapSig2(1) = 1000    ' Key, Wert
                            tvHMapSigValues2(1) = Me.Key 'SigPrefix
                            tvHMapSig2(2) = 1000    ' Printname, Wert
                            tvHMapSigValues2(2) = "HMapBoesch"
                            tvHMapSig2(3) = 1000    ' Typ/ Untertyp !!NOTE: String
                            ' Type code = pStep * 10 + subtype, where the subtype (0 to 5) comes
                            ' from CalcType and LenType. For example, pStep 3, CalcType 1 and
                            ' LenType 1 give "33", which getCacheData decodes back to 3, 1 and 1.
                            If pCalcType = 0 Then
                                If pLenType = 0 Then
                                    tvHMapSigValues2(3) = (pStep * 10).ToString
                                Else
                                    tvHMapSigValues2(3) = (pStep * 10 + 2).ToString
                                End If
                            ElseIf pCalcType = 1 Then
                                If pLenType = 0 Then
                                    tvHMapSigValues2(3) = (pStep * 10 + 1).ToString
                                Else
                                    tvHMapSigValues2(3) = (pStep * 10 + 3).ToString
                                End If
                            Else
                                If pLenType = 0 Then
                                    tvHMapSigValues2(3) = (pStep * 10 + 4).ToString ' Typ/ Untertyp 'String
                                Else
                                    tvHMapSigValues2(3) = (pStep * 10 + 5).ToString ' Typ/ Untertyp 'String
                                End If
                            End If
                            tvHMapSig2(4) = 1040 ' Abstand SignaturLinien
                            tvHMapSigValues2(4) = pSigDist
                            ' The two fixed integers at offsets +5 and +6 are written here but
                            ' skipped by getCacheData.
                            tvHMapSig2(5) = 1070 ' Umkehr der Signaturlinienzeichnung !!NOTE: verdreht 
                            tvHMapSigValues2(5) = 0
                            tvHMapSig2(6) = 1070
                            tvHMapSigValues2(6) = 4
                            tvHMapSig2(7) = 1040 ' Länge Linie 1
                            tvHMapSigValues2(7) = pSigLenLong
                            tvHMapSig2(8) = 1040 ' Länge Linie 2
                            tvHMapSigValues2(8) = pSigLenShort

                            ' The two SetXData calls use different application names, the
                            ' signature key and "HMapSig", so each line ends up carrying both
                            ' records.
                            For Each elm As ObjectId In Me.pSigLines
                                ' Erweiterungsdaten speichern 
                                CType(TORTERIOAcTools.getObjectByObjectID(TrAct, elm, OpenMode.ForWrite).AcadObject, BricscadDb.AcadEntity).SetXData(tvHMapSig1, tvHMapSigValues1)
                                CType(TORTERIOAcTools.getObjectByObjectID(TrAct, elm, OpenMode.ForWrite).AcadObject, BricscadDb.AcadEntity).SetXData(tvHMapSig2, tvHMapSigValues2)
                            Next

                        End If

                    Catch ex As System.Exception
                        ' Fehler Schreiben
                        TORTERIOMessaging.MessageAdd("Schreiben der Signatur-Detailinformation " & _
                                   "wurde abgebrochen (SignaturID: '" & _
                                    Me.Key & "')", _
                                    "TORTERIO.HMap.HMapObjects.HMapSigBoesch.saveCacheData", ex)
                        ' A write failure is logged and turns the result into False.
                        ret = False
                    End Try
                Else
                    ' No signature lines could be created, so False is returned.
                    ret = False
                    TORTERIOMessaging.MessageAdd("Es konnten keine Signaturlinien generiert werden", "TORTERIO.HMap.HMapObjects.HMapSigBoesch.saveCacheData")
                End If
            End If
            Return ret

        End Function

        ''' <summary>
        ''' die Signatur einlesen/erstellen
        ''' </summary>
        Public Shared Function createSig(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As HMapObjects.HMapSigBoesch

            Dim ret As HMapObjects.HMapSigBoesch = Nothing
            Try
                ' The top edge is picked first and becomes the first border; its handle, in hex,
                ' becomes part of the key. If no curve comes back, nothing is created and Nothing
                ' is returned.
                Dim tmpCurveOK As Curve = TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, vbCr & "Böschungsoberkante wählen: ", OpenMode.ForRead, False)
                If Not tmpCurveOK Is Nothing Then
                    ' no to check oder kurve tmpCurve muss vorhanden sein
                    Dim tmpCurveUK As Curve = TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, vbCr & "Böschungsunterkante wählen: ", OpenMode.ForRead, False)
                    If Not tmpCurveUK Is Nothing Then
                        ' Both picks may hit the same entity; comparing handle values catches
                        ' this, and Exit Try skips the rest so Nothing is returned.
                        If tmpCurveUK.Handle.Value = tmpCurveOK.Handle.Value Then
                            TORTERIOMessaging.MessageAdd("Böschungsunter- und -oberkante dürfen nicht das gleiche Element sein", _
                                       "TORTERIO.HMap.HMapObjects.HMapSigBoesch.CreateSig")
                            Exit Try
                        End If

                        ' Key example: a top edge with handle value 42 gives "HMapBoesch$2A$"
                        ' followed by the current time as yyyyMMddHHmmssffff. Two signatures on
                        ' the same curve therefore still get different keys.
                        Dim newHMapSigBoesch As New HMapObjects.HMapSigBoesch(tmpCurveOK.ObjectId, CreateSigKey("HMapBoesch", Hex(tmpCurveOK.Handle.Value)))

                        ' The object is returned only when getDefaults succeeds and saveCacheData
                        ' returns True; otherwise ret stays Nothing even though both curves were
                        ' picked.
                        If Not newHMapSigBoesch Is Nothing AndAlso newHMapSigBoesch.getDefaults = True Then
                            ' Signaturkennung an Erste Arbeitslinie weitergeben und speichern
                            newHMapSigBoesch.pBorderObjID1 = tmpCurveOK.ObjectId
                            ' Both IDs must be assigned before saveCacheData, which writes nothing
                            ' unless both are valid.
                            newHMapSigBoesch.pBorderObjID2 = tmpCurveUK.ObjectId
                            ' CAD QAsave und Signaturlinieneinesen
                            If newHMapSigBoesch.saveCacheData(TrAct, AcadDoc) Then
                                ' Übergabe Referenz an Objekt
                                ret = newHMapSigBoesch
                            End If
                        End If
                    End If

                End If

            Catch ex As System.Exception
                ' Any exception from selection or saving is logged here, and Nothing is returned.
                TORTERIOMessaging.MessageAdd("Erstellen der Signatur wurde abgebrochen", _
                           "TORTERIO.HMap.HMapObjects.HMapSigBoesch.CreateSig", ex)
            End Try

            Return ret

        End Function

#End Region

    End Class

End Class
