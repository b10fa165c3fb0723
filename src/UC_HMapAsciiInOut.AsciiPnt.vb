' AsciiPnt holds one survey point, read either from a fixed-column line of an ASCII file, using
' 1-based column ranges typed into the owning control's text boxes, or from a drawing point
' entity. The constructors fill the shared p-fields and IsOK; callers should check IsOK, then call
' AddPntToDWG inside an open transaction to insert a symbol block and copy the values into its
' properties. getFieldOrder turns the same column settings into the left-to-right order of the
' configured fields. getAsPnt3D and getAsPnt2D return the parsed coordinates.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.Colors
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports Teigha.Geometry
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOFileNDir
Imports TORTERIO.TORTERIOTools.TORTERIOString
Imports TORTERIO.TORTERIOTools.TORTERIOEnumeration
Imports TORTERIO.TORTERIOTools.TORTERIO_RegUpdate
Imports TORTERIO.HMap.HMapVerkDB.DataObjects
Imports TORTERIO.HMap.HMapVerkDB.DataManagement
Imports TORTERIO.HMap.HMapVerkDB.HMapConstants
Imports TORTERIO.HMap.HMapVerkDB.HMapHistory
Imports TORTERIO.HMap.HMapObjects
Imports TORTERIO.HMap.HMapVerkDB2.VerkDB


Partial Public Class UC_HMapAsciiInOut
    Inherits System.Windows.Forms.UserControl

#Region "Classes"

    Partial Friend Class AsciiPnt

        ''' <summary> liest eine Punktzeile der Ascii-Datei ein 
        ''' </summary>
        ''' <param name="UC"></param>
        ''' <param name="AsciiLine"></param>
        ''' <remarks></remarks>
        Friend Sub New(ByRef UC As UC_HMapAsciiInOut, ByVal AsciiLine As String)
            ' Any exception while parsing sets IsOK to False instead of propagating, so the caller
            ' always gets an object back and must check IsOK before using it.
            Try
                ' Empty lines and lines starting with "#" or "'" count as comment lines: no field
                ' is read and IsOK becomes False.
                If Not AsciiLine Is Nothing AndAlso AsciiLine.Length > 0 AndAlso Not AsciiLine.StartsWith("#") AndAlso Not AsciiLine.StartsWith("'") Then
                    ' Each field uses its own From/To column boxes; mySubString returns "" when
                    ' the range is not set, so unset fields stay empty.
                    pPNr = mySubString(AsciiLine, UC.TXT_PNrFrom.Text, UC.TXT_PNrTo.Text, False)
                    ' Characters listed in the removable-chars box are stripped from the front of
                    ' the point number, but at least one character is always kept. For example,
                    ' with "0" listed, "0012" becomes "12" and "000" becomes "0".
                    If pPNr.Length > 1 AndAlso UC.TXT_AsciiInOut_RemovableLeadingChars.Text.Trim.Length > 0 Then
                        Dim AlleZeichen As String = UC.TXT_AsciiInOut_RemovableLeadingChars.Text
                        While pPNr.Length > 1
                            If AlleZeichen.IndexOf(pPNr.Chars(0)) >= 0 Then
                                pPNr = Mid(pPNr, 2)
                            Else
                                ' Stops at the first character that is not in the list, so only a
                                ' leading run is removed and inner characters are kept.
                                Exit While
                            End If
                        End While
                    End If

                    '2016_10_12
                    pX = Val(Replace(mySubString(AsciiLine, UC.TXT_XFrom.Text, UC.TXT_XTo.Text, True), UC.TXT_AsciiInOut_DecSepX.Text.Trim, "."))
                    ' Each coordinate has its own decimal-separator box, which is replaced by "."
                    ' because Val only reads a point and stops at the first character it cannot
                    ' read. Unreadable text gives 0. Example: with separator ",", "1234,56"
                    ' becomes "1234.56", which gives 1234.56.
                    pY = Val(Replace(mySubString(AsciiLine, UC.TXT_YFrom.Text, UC.TXT_YTo.Text, True), UC.TXT_AsciiInOut_DecSepY.Text.Trim, "."))
                    pZ = Val(Replace(mySubString(AsciiLine, UC.TXT_ZFrom.Text, UC.TXT_ZTo.Text, True), UC.TXT_AsciiInOut_DecSepZ.Text.Trim, "."))
                    ' A multiplier is applied only when its value differs from 1, and a comma is
                    ' accepted as its decimal separator. Example: X 1234 with multiplier "0,001"
                    ' gives 1.234.
                    If Val(UC.TXT_AsciiInOut_MultiplikatorX.Text.Replace(",", ".")) <> 1.0 Then
                        pX *= Val(UC.TXT_AsciiInOut_MultiplikatorX.Text.Replace(",", "."))
                    End If
                    If Val(UC.TXT_AsciiInOut_MultiplikatorY.Text.Replace(",", ".")) <> 1.0 Then
                        pY *= Val(UC.TXT_AsciiInOut_MultiplikatorY.Text.Replace(",", "."))
                    End If
                    If Val(UC.TXT_AsciiInOut_MultiplikatorZ.Text.Replace(",", ".")) <> 1.0 Then
                        pZ *= Val(UC.TXT_AsciiInOut_MultiplikatorZ.Text.Replace(",", "."))
                    End If

                    ' Text fields are read with IsNumeric False, so the whole trimmed column
                    ' content is kept, including any inner spaces.
                    pDesc = mySubString(AsciiLine, UC.TXT_DescFrom.Text, UC.TXT_DescTo.Text, False)
                    pCode = mySubString(AsciiLine, UC.TXT_CodeFrom.Text, UC.TXT_CodeTo.Text, False)
                    pKGNr = mySubString(AsciiLine, UC.TXT_KGNrFrom.Text, UC.TXT_KGNrTo.Text, False)
                    pVHW = mySubString(AsciiLine, UC.TXT_VHWFrom.Text, UC.TXT_VHWTo.Text, False)
                    pLCode = mySubString(AsciiLine, UC.TXT_LCodeFrom.Text, UC.TXT_LCodeTo.Text, False)
                    pInd = mySubString(AsciiLine, UC.TXT_IndFrom.Text, UC.TXT_IndTo.Text, False)
                    ' The layer column is only used later when AddPntToDWG gets LayerSourceType 2.
                    pLayer = mySubString(AsciiLine, UC.TXT_AsciiPntLayerNameFrom.Text, UC.TXT_AsciiPntLayerNameTo.Text, False)
                    pDatum = mySubString(AsciiLine, UC.TXT_AsciiPntDatumFrom.Text, UC.TXT_AsciiPntDatumTo.Text, False)

                    ' A line counts as OK even when some columns are missing. Those fields are
                    ' then "" and the coordinates are 0.
                    pIsOK = True
                Else
                    pIsOK = False
                End If
            Catch ex As Exception
                pIsOK = False
            End Try
        End Sub

        ''' <summary>
        ''' Takes only the position of a drawing point. No text field is assigned here, and a
        ''' Nothing argument gives IsOK False.
        ''' </summary>
        Friend Sub New(ByRef UC As UC_HMapAsciiInOut, ByRef AcadPnt As DBPoint)
            If Not AcadPnt Is Nothing Then
                pX = AcadPnt.Position.X
                pY = AcadPnt.Position.Y
                pZ = AcadPnt.Position.Z

                pIsOK = True
            Else
                pIsOK = False
            End If
        End Sub

        ''' <summary> schneidet eine Teilpassage aus einer Ascii-Zeile aus
        ''' </summary>
        ''' <param name="AsciiLine"></param>
        ''' <param name="FromPosStr"></param>
        ''' <param name="ToPosStr"></param>
        ''' <param name="IsNumeric"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function mySubString(ByVal AsciiLine As String, ByVal FromPosStr As String, ByVal ToPosStr As String, ByVal IsNumeric As Boolean) As String
            ' The result is "" when the line is empty, when the range is invalid (From is 0 or
            ' less, or To is before From) or when the line is shorter than From.
            Dim RueckText As String = ""
            If Not AsciiLine Is Nothing AndAlso AsciiLine.Length > 0 Then
                ' A blank or non-numeric box gives Val 0, which switches the field off. CInt
                ' rounds fractional input.
                Dim FromPos As Integer = CInt(Val(FromPosStr))
                Dim ToPos As Integer = CInt(Val(ToPosStr))
                ' Worked example: From 5 and To 12 on a 20-character line gives Substring(4, 8),
                ' which is columns 5 to 12. On a 9-character line, only columns 5 to 9 are
                ' returned, so a short last column still gets read.
                If FromPos > 0 AndAlso ToPos >= FromPos Then
                    If AsciiLine.Length >= ToPos Then
                        RueckText = AsciiLine.Substring(FromPos - 1, ToPos - FromPos + 1).Trim
                    ElseIf AsciiLine.Length >= FromPos Then
                        RueckText = AsciiLine.Substring(FromPos - 1).Trim
                    End If
                End If
                ' For numeric fields, only part 0 of the space-separated text is passed on.
                ' Trailing text in the same column range therefore never reaches Val.
                If IsNumeric AndAlso RueckText.Length > 0 Then
                    RueckText = TORTERIO_StringPart(RueckText, 0, " ")
                End If
            End If
            Return RueckText
        End Function

        ''' <summary>
        ''' liefert die Reihenfolge der benötigten Angaben in der Ascii-Zeile
        ''' </summary>
        ''' <param name="UC"></param>
        ''' <returns>= Nothing .. wenn Fehler aufgetreten</returns>
        ''' <remarks>Reihenfolge, aber nur für die Angaben, die benötigt und ausgelesen werden!</remarks>
        Friend Shared Function getFieldOrder(ByRef UC As UC_HMapAsciiInOut) As SortedList(Of Integer, String)
            ' Maps each configured field's From column to its name. Because SortedList sorts by
            ' key, the result lists the fields in the order they appear in a line. Example: PNr
            ' From 1, X From 12, Y From 25 gives 1, 12, 25 with FieldNames(0), FieldNames(1) and
            ' FieldNames(2).
            Dim Rueck As New SortedList(Of Integer, String)
            ' Declared outside the Try so that the Catch can report the From value whose Add
            ' failed.
            Dim FieldValue As Integer = -1
            Try
                ' Calls the private TextBox overload, which returns -1 for fields that are not
                ' configured; those fields are skipped.
                FieldValue = getFieldOrder(UC.TXT_PNrFrom, UC.TXT_PNrTo)
                If FieldValue >= 0 Then
                    Rueck.Add(FieldValue, FieldNames(0))
                End If
                FieldValue = getFieldOrder(UC.TXT_XFrom, UC.TXT_XTo)
                If FieldValue >= 0 Then
                    Rueck.Add(FieldValue, FieldNames(1))
                End If
                FieldValue = getFieldOrder(UC.TXT_YFrom, UC.TXT_YTo)
                If FieldValue >= 0 Then
                    Rueck.Add(FieldValue, FieldNames(2))
                End If
                FieldValue = getFieldOrder(UC.TXT_ZFrom, UC.TXT_ZTo)
                If FieldValue >= 0 Then
                    Rueck.Add(FieldValue, FieldNames(3))
                End If
                FieldValue = getFieldOrder(UC.TXT_DescFrom, UC.TXT_DescTo)
                If FieldValue >= 0 Then
                    Rueck.Add(FieldValue, FieldNames(4))
                End If
                FieldValue = getFieldOrder(UC.TXT_CodeFrom, UC.TXT_CodeTo)
                If FieldValue >= 0 Then
                    Rueck.Add(FieldValue, FieldNames(5))
                End If
                FieldValue = getFieldOrder(UC.TXT_KGNrFrom, UC.TXT_KGNrTo)
                If FieldValue >= 0 Then
                    Rueck.Add(FieldValue, FieldNames(6))
                End If
                FieldValue = getFieldOrder(UC.TXT_VHWFrom, UC.TXT_VHWTo)
                If FieldValue >= 0 Then
                    Rueck.Add(FieldValue, FieldNames(7))
                End If
                ' Ind is added before LCode here, but the order of the Add calls does not matter,
                ' because the SortedList orders the entries by column.
                FieldValue = getFieldOrder(UC.TXT_IndFrom, UC.TXT_IndTo)
                If FieldValue >= 0 Then
                    Rueck.Add(FieldValue, FieldNames(8))
                End If
                FieldValue = getFieldOrder(UC.TXT_LCodeFrom, UC.TXT_LCodeTo)
                If FieldValue >= 0 Then
                    Rueck.Add(FieldValue, FieldNames(9))
                End If
                FieldValue = getFieldOrder(UC.TXT_AsciiPntLayerNameFrom, UC.TXT_AsciiPntLayerNameTo)
                If FieldValue >= 0 Then
                    Rueck.Add(FieldValue, FieldNames(10))
                End If
                FieldValue = getFieldOrder(UC.TXT_AsciiPntDatumFrom, UC.TXT_AsciiPntDatumTo)
                If FieldValue >= 0 Then
                    Rueck.Add(FieldValue, FieldNames(11))
                End If
            Catch ex As Exception
                ' A second field with the same From value makes SortedList.Add throw. The whole
                ' order is then discarded and Nothing is returned, so callers must handle Nothing.
                TORTERIOMessaging.MessageAdd("Fehler bei Ascii-Dateiformat ... bei CSV Import darf es keine gleichen 'von'-Einträge geben (ausser von 0 bis 0)" & vbCrLf & FieldValue.ToString & " kommt zumindest 2-fach vor.", "UC_HMapAsciiInOut.AsciiPnt.getFieldOrder")
                Rueck = Nothing
            End Try
            Return Rueck
        End Function

        ''' <summary>
        ''' liefert eine Teilinfo aus der Ascii-Kopfzeile
        ''' </summary>
        ''' <param name="FieldFrom"></param>
        ''' <param name="FieldTo"></param>
        ''' <returns>>=0 .. alles ok, &lt;0 Fehler (bis zu wenig Angaben)</returns>
        ''' <remarks>benötigte Angaben, aber nicht geliefert</remarks>
        Private Shared Function getFieldOrder(ByVal FieldFrom As TextBox, ByVal FieldTo As TextBox) As Integer
            ' Returns the From column when the From box is not blank and To is not 0, otherwise
            ' -1. Example: From "3", To "0" gives -1. From "0", To "5" gives 0, which still counts
            ' as configured.
            Dim RueckVal As Integer = -1
            If FieldFrom.Text.Trim.Length > 0 Then
                Dim tmpFrom As Integer = CInt(Val(FieldFrom.Text.Trim))
                Dim tmpTo As Integer = CInt(Val(FieldTo.Text.Trim))
                ' An empty To box also gives Val 0, so it behaves like an explicit 0.
                If tmpTo = 0 Then
                    'mindest. ein Punkt muss sein (x/y/z)- wird auch immer hier getestet
                Else
                    RueckVal = tmpFrom
                End If
            End If
            Return RueckVal
        End Function

        ''' <summary>
        ''' Set only by the constructors; False for comment lines, empty lines, parse exceptions and
        ''' a Nothing point.
        ''' </summary>
        Friend ReadOnly Property IsOK() As Boolean
            Get
                Return pIsOK
            End Get
        End Property

        ''' <summary>
        ''' True only when the point number is not Nothing and is not blank after trimming.
        ''' </summary>
        Friend ReadOnly Property PnrExists() As Boolean
            Get
                Return Not pPNr Is Nothing AndAlso pPNr.Trim.Length > 0
            End Get
        End Property

        ''' <summary>Blockinformation zeichnen (+ Attributsfüllung)
        ''' </summary>
        ''' <param name="AcadDoc"></param>
        ''' <param name="ModSp"></param>
        ''' <param name="LayerSourceType">0... 0 = aktueller Layer, 1 = Default-Layername, 2 = Layername od. Default-Layername in Quell-Info</param>
        ''' <param name="FieldName">Feldname für zusätzlich Angaben als Sonderzeichen (bis jetzt z.B. für Descriptor)</param>
        ''' <param name="CodeListColl">Referenz auf Sortedlist &lt;Code, HMap..Item></param>
        ''' <returns>>0= ok</returns>
        ''' <remarks></remarks>
        Friend Function AddPntToDWG(ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef ModSp As BlockTableRecord, ByVal LayerSourceType As Integer, ByVal FieldName As String, Optional ByRef CodeListColl As SortedList(Of String, HMapCodeTypeItemBase) = Nothing) As Integer
            ' Returns 1 only when the block was inserted and its data was saved. Otherwise it
            ' returns 0, including when a point without a number is skipped. Errors are reported
            ' through TORTERIOMessaging, not thrown.
            Dim ReturnVal As Integer = 0
            ' Runs before the Try, so a failure in this lookup reaches the caller. A code with no
            ' match leaves CodeListItem Nothing, and the default symbol is used.
            Dim CodeListItem As HMapCodeTypeItemBase = HMapCodeTypeItemBase.getCodeItem(CodeListColl, pCode, "EQUALS")
            Dim BlockItem As Type2Block = Nothing
            Dim LayerName As String = ""
            Dim Layer_ID As ObjectId
            Dim AddLayerLater As Boolean = True
            Try
                ' Points without a point number are imported only when the ImportIncludeNoPNR
                ' setting is on.
                If My.MySettings.Default.HMapAsciiInOut_ImportIncludeNoPNR OrElse PnrExists Then
                    ' The block key is "TORTERIOKey_" plus the code's symbol name, trimmed and
                    ' upper-cased. If there is no code item or no such key, the default symbol
                    ' from the settings is used.
                    If Not CodeListItem Is Nothing AndAlso HMapBlockInfos.Contains("TORTERIOKey_" & CodeListItem.pSYMBNAME.Trim.ToUpper) Then
                        BlockItem = HMapBlockInfos.Item("TORTERIOKey_" & CodeListItem.pSYMBNAME.Trim.ToUpper)
                    Else
                        BlockItem = HMapBlockInfos.Item("TORTERIOKey_" & My.MySettings.Default.AppForm_AsciiInOut_DefaultSymbolName.Trim.ToUpper)
                    End If
                    If Not BlockItem Is Nothing Then

                        Dim FieldTextContent = ""
                        Dim PntPos As Teigha.Geometry.Point3d
                        Dim KompScale As Double
                        Dim KompScale3d As Teigha.Geometry.Scale3d
                        Dim OriBlockRef_ID As ObjectId

                        ' FieldName picks which point value is later appended to the layer name in
                        ' combined-layer mode. A name not listed here leaves the text empty.
                        If Not FieldName Is Nothing AndAlso FieldName.Trim.Length > 0 Then
                            Try
                                Select Case FieldName.Trim.ToUpper
                                    Case "PNR"
                                        FieldTextContent = pPNr
                                    Case "CODE"
                                        FieldTextContent = pCode
                                    Case "DESC"
                                        FieldTextContent = pDesc
                                    Case "KGNR"
                                        FieldTextContent = pKGNr
                                    Case "DKM_VHW"
                                        FieldTextContent = pVHW
                                    Case "LCODE"
                                        FieldTextContent = pLCode
                                    Case "DKM_IND"
                                        FieldTextContent = pInd
                                    Case "DATUM"
                                        FieldTextContent = pDatum
                                End Select
                            Catch ex As Exception
                                FieldTextContent = ""
                            End Try
                        End If

                        ' 0 uses the current layer, 1 the default layer from the settings, and 2
                        ' the layer column of the file. Any other value leaves the name empty, so
                        ' no layer is created.
                        Select Case LayerSourceType
                            Case 1
                                LayerName = My.MySettings.Default.AppForm_AsciiInOut_DefaultLayerName
                            Case 2
                                LayerName = pLayer
                            Case 0
                                LayerName = CType(TrAct.GetObject(AcadDoc.Database.Clayer, OpenMode.ForRead), LayerTableRecord).Name
                        End Select
                        ' Combined layer example: layer "PNT" with FieldName "CODE" and code "12"
                        ' gives "PNT12". If both parts are empty, the name stays empty.
                        If My.MySettings.Default.AppForm_AsciiInOut_ToCombinedLayer Then  '2019_04_07
                            LayerName = (LayerName & FieldTextContent).Trim
                        End If
                        ' With an empty name no layer is created, and Nothing is passed as the
                        ' layer to BlockRefInsert.
                        If LayerName.Length <= 0 Then
                            AddLayerLater = False
                        End If
                        ' The block is inserted at the origin. Its real position is set afterwards
                        ' through PntX and PntY on the HMapBlock wrapper.
                        PntPos = New Point3d(0.0, 0.0, 0.0)
                        If AddLayerLater Then
                            Layer_ID = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, LayerName, 7, -1, 0.0, "", True, True, 0)
                        End If

                        ' Blocks flagged with ScaleToPlanscale 1 are scaled by HMapDWGMassstab /
                        ' 1000, for example 500 gives 0.5. All other blocks keep scale 1.
                        KompScale = IIf(BlockItem.ScaleToPlanscale = 1.0, HMapDWGMassstab / 1000.0, 1.0)
                        KompScale3d = New Scale3d(KompScale, KompScale, KompScale)
                        OriBlockRef_ID = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ModSp, BlockItem.BlockFullName, PntPos, IIf(AddLayerLater, Layer_ID, Nothing), KompScale3d, 0.0, True)

                        ' An invalid id means the insert failed, and nothing else is written.
                        If OriBlockRef_ID.IsValid Then
                            Dim KompFV_Item As New HMapBlock(OriBlockRef_ID)
                            ' getCacheData must succeed before any property is set. The values
                            ' written below are only kept once saveCacheData succeeds at the end.
                            If Not KompFV_Item Is Nothing AndAlso KompFV_Item.getCacheData(TrAct) Then
                                KompFV_Item.PntX = pX
                                KompFV_Item.PntY = pY
                                ' The height is always written, even when it is 0. Text values are
                                ' written only when they are not empty, so the block keeps its own
                                ' values for fields missing from the file.
                                KompFV_Item("HOEHE") = pZ   '2016_10_12
                                If pPNr <> "" Then KompFV_Item("PNR") = pPNr
                                If pCode <> "" Then KompFV_Item("CODE") = pCode
                                If pDesc <> "" Then KompFV_Item("DESC") = pDesc
                                If pKGNr <> "" Then KompFV_Item("KGNR") = pKGNr
                                If pVHW <> "" Then KompFV_Item("DKM_VHW") = pVHW
                                If pLCode <> "" Then KompFV_Item("LCODE") = pLCode
                                If pInd <> "" Then KompFV_Item("DKM_IND") = pInd
                                If pDatum <> "" Then KompFV_Item("DATUM") = pDatum

                                ' Only HMapCodeType00Item code items carry a CodeResult with extra
                                ' attribute values; other code types add nothing.
                                Dim AttrFuellung As String = ""
                                If Not CodeListItem Is Nothing Then
                                    If CodeListItem.GetType.Equals(GetType(HMapCodeType00Item)) Then
                                        AttrFuellung = CType(CodeListItem, HMapCodeType00Item).CodeResult
                                    End If
                                End If
                                If Not AttrFuellung Is Nothing AndAlso AttrFuellung.Length > 0 Then
                                    ' CodeResult is read as ";"-separated entries. Only entries
                                    ' whose part before ":" is HMAPATT are used, as name and value
                                    ' around "=". For example, "HMAPATT:ART=X" sets property ART
                                    ' to X. Entries with an empty value are skipped.
                                    Dim AlleInfos() = Split(AttrFuellung, ";")
                                    For i = 0 To AlleInfos.GetUpperBound(0)
                                        Select Case TORTERIO_StringPart(AlleInfos(i), 0, ":").ToUpper
                                            Case "HMAPATT"
                                                Dim tmpFieldName As String = TORTERIO_StringPart2(AlleInfos(i), 0, ":", "=", False)
                                                Dim tmpFieldInhalt As String = TORTERIO_StringPart(AlleInfos(i), -1, "=").Trim
                                                If tmpFieldInhalt.Length > 0 Then
                                                    Try
                                                        ' A property name the block does not have throws
                                                        ' here. It is caught for this one entry, so the
                                                        ' remaining entries are still applied.
                                                        KompFV_Item(tmpFieldName) = tmpFieldInhalt
                                                    Catch ex As Exception
                                                        TORTERIOMessaging.MessageAdd("Fehler bei Attributsfüllung, Property '" & tmpFieldName & "' existiert nicht in Block '" & CodeListItem.pSYMBNAME, "TORTERIO.UC_HMapAsciiInOut.AsciiPnt.AddPntToDWG")
                                                    End Try
                                                End If
                                        End Select
                                    Next
                                End If

                                ' The False argument is passed on as given. Only a successful save
                                ' makes the function return 1.
                                If KompFV_Item.saveCacheData(TrAct, False) Then
                                    ReturnVal = 1
                                Else
                                    TORTERIOMessaging.MessageAdd("Fehler beim Speichern der Blockinformationen", "TORTERIO.UC_HMapAsciiInOut.AsciiPnt.AddPntToDWG")
                                End If
                            Else
                                TORTERIOMessaging.MessageAdd("Fehler beim Bearbeiten der Blockinformationen", "TORTERIO.UC_HMapAsciiInOut.AsciiPnt.AddPntToDWG")
                            End If
                        Else
                            TORTERIOMessaging.MessageAdd("Fehler bei Block einsetzten (2)", "TORTERIO.UC_HMapAsciiInOut.AsciiPnt.AddPntToDWG")
                        End If
                    Else
                        TORTERIOMessaging.MessageAdd("Fehler bei Block einsetzten", "TORTERIO.UC_HMapAsciiInOut.AsciiPnt.AddPntToDWG")
                    End If
                End If
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd("Fehler bei Block einsetzten", "TORTERIO.UC_HMapAsciiInOut.AsciiPnt.AddPntToDWG", ex)
            End Try
            Return ReturnVal
        End Function

        ''' <summary>
        ''' Looks up the trimmed, upper-cased code in the collection, splits its text on ";" and
        ''' joins everything after the first element, each with a trailing ";". Example: "SYM;A;B"
        ''' gives "A;B;". An entry without ";" gives "".
        ''' </summary>
        Private Function getBlockOptions(ByRef CodeListColl As Microsoft.VisualBasic.Collection) As String
            Dim Rueck As String = ""
            If pCode.Trim.Length > 0 Then
                If Not CodeListColl Is Nothing Then
                    If CodeListColl.Contains(pCode.Trim.ToUpper) Then
                        Dim AllValues() = Split(CodeListColl.Item(pCode.Trim.ToUpper).ToString, ";")
                        If AllValues.GetUpperBound(0) > 0 Then
                            For i = 1 To AllValues.GetUpperBound(0)
                                Rueck &= AllValues(i) & ";"
                            Next
                        End If
                    End If
                End If
            End If

            Return Rueck
        End Function

        ''' <summary>
        ''' The coordinates already include any multipliers from the text boxes, so this is the
        ''' final point position.
        ''' </summary>
        Friend Function getAsPnt3D() As Teigha.Geometry.Point3d
            Dim Rueck = New Teigha.Geometry.Point3d(pX, pY, pZ)
            Return Rueck
        End Function

        ''' <summary>
        ''' Drops Z and keeps only X and Y, with their multipliers applied.
        ''' </summary>
        Friend Function getAsPnt2D() As Teigha.Geometry.Point2d
            Dim Rueck = New Teigha.Geometry.Point2d(pX, pY)
            Return Rueck
        End Function

    End Class

#End Region

End Class
