' Fills the attribute text of map blocks from configuration lines that hold "<PROP|format>"
' placeholders, and reads single property values back out of text already placed. setAttValues
' sends the tag and text config lines through setAttValues_EvalFromCfgLine, which looks up each
' placeholder through the block's property indexer. It then writes tag, text and visibility to the
' AttributeReference inside the caller's transaction. getPropValue works the other way: it finds
' where a placeholder sits in a config line and cuts the same position out of the current text,
' using the literal separators between placeholders. ISHXData names the XData entries of a block
' reference by position or by their own "name:value" text, and the nested TypeConverters give
' property-grid dropdowns that map fixed German labels to integer mode codes.
Imports Teigha
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Imports BricscadApp
Imports BricscadDb
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIODkmTools
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.HMapVerkDB
Imports HVDB = TORTERIO.HMapVerkDB

Partial Public Class HMapObjects
    Partial Class HMapBlock
        Inherits HMapObjectBase

        Partial Class TORTERIOAttRef

            '''---------------------------------------------------------------------------------------
            ''' <summary>Wert ermitteln </summary>
            ''' <param name="PropName">Property-Name</param>
            ''' <returns>Wert</returns>
            '''---------------------------------------------------------------------------------------
            Public Function getPropValue(ByVal PropName As String) As String
                ' Returns the piece of the current attribute text that stands where the
                ' placeholder for PropName sits in the config line. If the line is only that
                ' placeholder, the whole text is returned. It returns "" when the placeholder is
                ' not found or the piece is the code KGNR or PNUM. All comparisons use upper case,
                ' so PropName is case-insensitive.
                Dim RetStr As String = ""
                '-- 1. Aktuell als Attribut-Wert eingetragenes Kürzel feststellen
                Dim AttTag_Look As String = ("<" & PropName.ToUpper & ">").ToUpper
                Dim AttText_Look As String = ("<" & PropName.ToUpper & "|").ToUpper
                Dim AttCurrPhs_Val As String = ""
                Dim AttCurrPhs_Look As String = ""


                ' The tag config line is used when it holds the placeholder. Otherwise the text
                ' config line and AcadTextString are used. If that line lacks the placeholder too,
                ' nothing below matches and "" is returned.
                If pHMapAtt.TagString.ToUpper.IndexOf(AttTag_Look) >= 0 Then
                    AttCurrPhs_Val = AcadTagString
                    AttCurrPhs_Look = pHMapAtt.TagString.ToUpper
                Else
                    AttCurrPhs_Val = AcadTextString
                    AttCurrPhs_Look = pHMapAtt.TextString.ToUpper
                End If

                ' Exact match means the config line is only this placeholder, so the whole current
                ' value belongs to it. A line such as "<PNR|000>" fails this test but still ends
                ' up with the whole value, through the stripping and splitting below.
                If AttCurrPhs_Look = AttTag_Look Then
                    RetStr = AttCurrPhs_Val
                Else
                    ' The loop copies the config line but drops everything from a "|" up to its
                    ' closing ">", so format parts disappear. For example, "<KGNR>-<PNR|000>"
                    ' becomes "<KGNR>-<PNR>".
                    Dim AttCfgStr As String = AttCurrPhs_Look
                    Dim AttCfgStr_keep As String = ""
                    Dim AttCfgStr_Next As Boolean = False
                    '-- Konfig-Zeile nach Parametern und Adress-Zuordnung analysieren
                    Do While AttCfgStr.Length > 0
                        Dim tmpStr As String = Left(AttCfgStr, 1)
                        Select Case tmpStr
                            Case "|"
                                AttCfgStr_Next = True
                            Case ">"
                                AttCfgStr_Next = False
                                AttCfgStr_keep &= tmpStr
                            Case Else
                                If AttCfgStr_Next = False Then
                                    AttCfgStr_keep &= tmpStr
                                End If
                        End Select
                        AttCfgStr = Mid(AttCfgStr, 2)
                    Loop
                    ' Splitting on ">" leaves each piece as the literal separator text followed by
                    ' "<NAME". A line ending in ">" yields a trailing empty piece. For example,
                    ' "<KGNR>-<PNR>" gives "<KGNR", "-<PNR" and "".
                    Dim AttPhsArr As String() = AttCfgStr_keep.Split(CType(">", Char))
                    For I As Integer = 0 To AttPhsArr.GetUpperBound(0)
                        ' Appending ">" again lets EndsWith match the placeholder whatever
                        ' separator text stands in front of it. The outer loop does not stop after
                        ' a match, so if the placeholder occurs more than once, the last
                        ' occurrence decides the result.
                        If (String.Concat(AttPhsArr(I), ">")).EndsWith(AttTag_Look) Then
                            '-- diese Phrase die gesuchte
                            Dim II As Integer = 0
                            ' Walks the phrases up to the matched one. Each step cuts the current
                            ' value at the separator that opens the next phrase, then drops the
                            ' consumed part plus the separator. Example: config "<KGNR>-<PNR>",
                            ' value "1234-56", PropName "PNR" (I = 1). At II = 0 the separator is
                            ' "-", the part is "1234" and the value becomes "56". At II = 1 the
                            ' next piece is empty, so the rest, "56", is the result.
                            For II = 0 To I
                                Dim PhsTrenner As String = ""
                                If II < AttPhsArr.GetUpperBound(0) Then
                                    '-- Trenner ermitteln durch Suche des Anfangs der nächsten Phrase
                                    PhsTrenner = TORTERIOString.TORTERIO_StringPart(AttPhsArr(II + 1), 0, "<")
                                End If
                                Dim tmpPhs As String = ""
                                ' An empty separator means the remaining value is taken whole.
                                ' This happens for the last phrase or for two placeholders written
                                ' directly next to each other.
                                If PhsTrenner.Length = 0 Then
                                    tmpPhs = AttCurrPhs_Val
                                Else
                                    '-- Teilstring abschneiden
                                    tmpPhs = TORTERIOString.TORTERIO_StringPart(AttCurrPhs_Val, 0, PhsTrenner)
                                End If
                                If II = I Then
                                    RetStr = tmpPhs
                                    Exit For
                                Else
                                    '--auf die nächste Phrase in den Attributwerten positionieren
                                    If tmpPhs.Length + PhsTrenner.Length > AttCurrPhs_Val.Length Then
                                        AttCurrPhs_Val = ""
                                    Else
                                        AttCurrPhs_Val = AttCurrPhs_Val.Substring(tmpPhs.Length + PhsTrenner.Length)
                                    End If
                                    If AttCurrPhs_Val.Length = 0 Then
                                        '--- keine weitere Phrasen zuordenbar, abbrechen
                                        Exit For
                                    End If
                                End If
                            Next
                            ' After an exit at II = I, the remaining value is cut once more at the
                            ' separator of the following piece. This keeps a phrase from carrying
                            ' the text of the phrases after it. If the value was already used up,
                            ' it stays empty.
                            If AttCurrPhs_Val.Length > 0 AndAlso AttPhsArr.GetUpperBound(0) > I Then
                                '-- Trenner ermitteln durch Suche des Anfangs der nächsten Phrase
                                Dim PhsTrenner As String = TORTERIOString.TORTERIO_StringPart(AttPhsArr(II + 1), 0, "<")
                                If PhsTrenner.Length > 0 Then
                                    RetStr = TORTERIOString.TORTERIO_StringPart(AttCurrPhs_Val, 0, PhsTrenner)
                                Else
                                    RetStr = AttCurrPhs_Val
                                End If
                            Else
                                RetStr = AttCurrPhs_Val
                            End If

                            '-- prüfen, ob ein Code für ein leeres Attribut (kgnr,pnum) im Attributwert steht
                            If RetStr = "KGNR" OrElse RetStr = "PNUM" Then
                                RetStr = ""
                            End If
                        End If
                    Next
                End If

                Return RetStr
            End Function

            ''' <summary>
            ''' Attribut-Werte und Visibility im Block als Property setzen
            ''' </summary>
            ''' <param name="Bl">Block mit Konfiguration</param>
            ''' <param name="TrAct">mit OK component</param>
            ''' <returns>2D4D-TEXSPLIT Attirbut</returns>
            Public Function setAttValues(ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef Bl As HMapBlock) As Boolean
                ' Resolves the tag and text config lines into pAttTag and pAttValue and combines
                ' their visibility. It writes to the AttributeReference only when a value changed
                ' or the visibility differs. It returns True only when a changed attribute was
                ' written and its tag starts with TEXTSPLIT in any case.
                Dim Is2D4DTextsplit As Boolean = False

                Dim AttValChanged As Boolean = False
                ' The starting visibility is the attribute's own flag Or the config's enable flag.
                ' Each evaluated config line can then only switch it off, through the And steps
                ' below.
                Dim RemainingAttVisible As Boolean = pAttVisible Or pHMapAtt.AttVisibleEnable
                If pHMapAtt.TagString.IndexOf("<") >= 0 Then
                    Dim NewTagStr As String = ""
                    Dim NewTagAttVis As Boolean = True
                    ' The tag line result serves as both value and tag. A blank result falls back
                    ' to the configured attribute name.
                    setAttValues_EvalFromCfgLine(pHMapAtt.TagString, Bl, NewTagStr, NewTagAttVis)
                    If NewTagStr.Trim.Length = 0 Then NewTagStr = pHMapAtt.AttName
                    If pAttValue <> NewTagStr Then
                        pAttValue = NewTagStr
                        AttValChanged = True
                    End If
                    '-- Visibility bestimmen
                    RemainingAttVisible = RemainingAttVisible And NewTagAttVis

                    ' A tag made only of asterisks and spaces is also replaced by the attribute
                    ' name before it is compared and stored.
                    If NewTagStr.Replace("*", "").Trim.Length = 0 Then NewTagStr = pHMapAtt.AttName
                    '-- das Tag an zweiter Stelle eintragen / Tags unter Umständen ohne spaces
                    If pAttTag <> NewTagStr Then
                        pAttTag = NewTagStr
                        AttValChanged = True
                    End If
                End If
                ' The text line is evaluated after the tag line. When both lines contain
                ' placeholders, the text line result overwrites pAttValue. A whitespace-only
                ' result becomes "" rather than the attribute name.
                If pHMapAtt.TextString.IndexOf("<") >= 0 Then
                    Dim NewTextStr As String = ""
                    Dim NewTextAttVis As Boolean = True
                    setAttValues_EvalFromCfgLine(pHMapAtt.TextString, Bl, NewTextStr, NewTextAttVis)
                    If NewTextStr.Trim.Length = 0 Then NewTextStr = ""
                    If pAttValue <> NewTextStr Then
                        pAttValue = NewTextStr
                        AttValChanged = True
                    End If
                    '-- Visibility bestimmen
                    RemainingAttVisible = RemainingAttVisible And NewTextAttVis
                End If

                ' Any exception while opening or writing is swallowed. The rest of the write is
                ' skipped and the return value stays False.
                If AttValChanged Then
                    Try
                        Dim el As Teigha.DatabaseServices.AttributeReference
                        el = CType(TORTERIOAcTools.getObjectByObjectID(TrAct, pAttObjID, OpenMode.ForWrite), Teigha.DatabaseServices.AttributeReference)
                        el.Tag = pAttTag
                        el.TextString = pAttValue
                        el.Visible = RemainingAttVisible
                        ' Visible is the entity visibility, while Invisible is the attribute's own
                        ' flag. The flag is cleared as well, so that a visible result actually
                        ' shows.
                        If RemainingAttVisible = True AndAlso el.Invisible = True Then
                            el.Invisible = False
                        End If
                        '-- prüfen, ob es sich um ein 2D4D-Textsplit Attribut handelt.
                        If el.Tag.ToUpper Like "TEXTSPLIT*" Then Is2D4DTextsplit = True
                    Catch ex As Exception

                    End Try
                Else
                    ' When the values are unchanged, the attribute is first opened for read and
                    ' reopened for write only if its visibility differs, so no write open happens
                    ' when nothing changes. This read open is outside any Try, so a failure here
                    ' reaches the caller.
                    Dim el As Teigha.DatabaseServices.AttributeReference
                    el = CType(TORTERIOAcTools.getObjectByObjectID(TrAct, pAttObjID, OpenMode.ForRead), Teigha.DatabaseServices.AttributeReference)
                    '-- evtl. nur die Vibisibilität nachziehen
                    If RemainingAttVisible <> el.Visible Then
                        Try
                            With CType(TORTERIOAcTools.getObjectByObjectID(TrAct, pAttObjID, OpenMode.ForWrite), Teigha.DatabaseServices.AttributeReference)
                                .Visible = RemainingAttVisible
                                If RemainingAttVisible = True AndAlso .Invisible = True Then
                                    .Invisible = False
                                End If
                            End With
                        Catch ex As Exception

                        End Try
                    End If
                End If

                Return Is2D4DTextsplit
            End Function


            ''' <summary>
            ''' Attribut-Wert nach Konfigurationszeile gewinnen
            ''' </summary>
            ''' <param name="CfgStr">Konfigurations-Zeile</param>
            ''' <param name="Bl">Block mit Konfiguration</param>
            ''' <param name="RetStr">zurückgegebener AttributWert</param>
            ''' <param name="RetAttVisible">[Out] Visibility des Attributs ggf. zurückstellen</param>
            Private Sub setAttValues_EvalFromCfgLine(ByVal CfgStr As String, ByRef Bl As HMapBlock, ByRef RetStr As String, ByRef RetAttVisible As Boolean)

                ' Replaces each "<NAME|format>" placeholder of CfgStr, from left to right, with
                ' the block property of that name, formatted as the placeholder asks, and returns
                ' the filled line in RetStr. RetAttVisible is written only when a visibility
                ' property is read, so otherwise it keeps the caller's value (True in
                ' setAttValues).
                Dim attValueStr As String = ""

                Dim attEval As String = CfgStr
                ' Each pass pairs the first "<" with the first ">" in the whole string. The line
                ' therefore must not hold a ">" before its first "<". A substituted value that
                ' contains "<" is treated as a placeholder in the next pass.
                Do While attEval.IndexOf("<") >= 0
                    '-- Parameter-Name feststellen
                    Dim ix As Integer = attEval.IndexOf("<")
                    Dim ix2 As Integer = attEval.IndexOf(">")

                    Dim Par_Str As String = attEval.Substring(ix + 1, ix2 - ix - 1)
                    ' Type2BlockProperties splits the text between the brackets into the property
                    ' name, its number format and its type.
                    Dim P As New Type2BlockProperties(Par_Str)
                    Dim tmpPar As String = P.PropName

                    '-- Verankerungs-Code entnehmen
                    Dim PhsStr As String = ""
                    Try
                        ' Reads the property through the block's default indexer, using the
                        ' upper-case name. A failed lookup or a Nothing result gives "", so an
                        ' unknown property becomes empty text.
                        PhsStr = CType(Bl(tmpPar.ToUpper), String)
                    Catch ex As Exception
                        PhsStr = ""
                    Finally

                    End Try
                    If PhsStr Is Nothing Then
                        PhsStr = ""
                    End If

                    '-- bei HMHoehe einen Defaultwert einsetzen, falls noch nicht vorhanden
                    If tmpPar.ToUpper = "HOEHE" AndAlso String.IsNullOrWhiteSpace(P.PropNumberFormat) Then
                        '-- angeforderte Nachkommastellen ermitteln
                        Dim DecPlaces As Integer = -1
                        ' A height with no explicit format uses HOEHE_DecPlaces and HOEHE_Visible
                        ' from the block. If the decimal places cannot be read, the visibility
                        ' read is skipped as well and the value is not rounded.
                        Try
                            DecPlaces = CType(Bl("HOEHE_DecPlaces"), Int16)
                            RetAttVisible = CType(Bl("HOEHE_Visible"), Boolean)
                        Catch ex As Exception
                        End Try
                        '-- formatiert ausgeben
                        If DecPlaces >= 0 Then
                            '-- Wert Format-Konvertierung
                            PhsStr = Format(Val(PhsStr.Replace(",", ".")), "0." & StrDup(DecPlaces, "0"))
                        End If
                        ' Val only reads "." as the decimal point, which is why commas are
                        ' replaced before it. Format then pads or rounds to DecPlaces digits; for
                        ' example, "7,5" with 2 places gives 7.50 in the current culture's
                        ' notation. This line then turns either separator into the configured
                        ' HMapPnt_HeightDecSep, even when no rounding took place.
                        PhsStr = PhsStr.Replace(",", ".").Replace(".", My.Settings.HMapPnt_HeightDecSep)
                    ElseIf tmpPar.ToUpper = "PNR" AndAlso String.IsNullOrWhiteSpace(P.PropNumberFormat) Then
                        Try
                            ' A point number with no explicit format keeps its raw text; only
                            ' PNR_Visible is read.
                            RetAttVisible = CType(Bl("PNR_Visible"), Boolean)
                        Catch ex As Exception
                        End Try

                    Else
                        '-- Parameter original
                        '--- int / dbl / date / str  konvertieren
                        If Not String.IsNullOrWhiteSpace(P.PropNumberFormat) Then
                            ' With an explicit format, the raw text is converted according to the
                            ' placeholder type. If formatting fails, a message is logged and the
                            ' raw text stays. Other types are left unformatted.
                            Select Case P.PropType
                                Case Type2BlockProperties.PropTypeEnum.Int
                                    ' CInt rounds to the nearest integer, with ties going to the
                                    ' even number. So "12,6" formats as 13 and "2,5" as 2.
                                    Dim ValInt As Integer = CInt(Val(PhsStr.Replace(",", ".")))
                                    Try
                                        Dim pstr As String = Format(ValInt, P.PropNumberFormat)
                                        PhsStr = pstr
                                    Catch ex As Exception
                                        TORTERIOMessaging.MessageAdd2("Error in FormatString '" & P.PropNumberFormat & "' for value: '" & PhsStr & "'", ex, TORTERIOMessaging.MsgTypes.Auto, False, Nothing)
                                    End Try
                                Case Type2BlockProperties.PropTypeEnum.Dbl
                                    Dim ValDbl As Double = Val(PhsStr.Replace(",", "."))
                                    Try
                                        Dim pstr As String = Format(ValDbl, P.PropNumberFormat)
                                        PhsStr = pstr
                                    Catch ex As Exception
                                        TORTERIOMessaging.MessageAdd2("Error in FormatString '" & P.PropNumberFormat & "' for value: '" & PhsStr & "'", ex, TORTERIOMessaging.MsgTypes.Auto, False, Nothing)
                                    End Try
                                Case Type2BlockProperties.PropTypeEnum.DateStr
                                    Try
                                        Dim d As Date
                                        ' Text that does not parse as a date in the current
                                        ' culture is kept unchanged and is not reported.
                                        If Date.TryParse(PhsStr, d) = True Then
                                            Dim pstr As String = Format(d, P.PropNumberFormat)
                                            PhsStr = pstr
                                        End If
                                    Catch ex As Exception
                                        TORTERIOMessaging.MessageAdd2("Error in FormatString '" & P.PropNumberFormat & "' for value: '" & PhsStr & "'", ex, TORTERIOMessaging.MsgTypes.Auto, False, Nothing)
                                    End Try
                            End Select

                            If tmpPar.ToUpper = "HOEHE" Then
                                ' For a height with an explicit format, the visibility comes from
                                ' HOEHE_Visible. This read has no Try, so an exception from it
                                ' leaves this method.
                                RetAttVisible = CType(Bl("HOEHE_Visible"), Boolean)
                            End If
                        End If
                    End If


                    ' Splices the value in place of the whole bracket, including any format part.
                    ' For example, "P<PNR>" with PNR "17" becomes "P17".
                    attEval = attEval.Substring(0, ix) & PhsStr & attEval.Substring(ix2 + 1, attEval.Length - ix2 - 1)
                Loop
                RetStr = attEval
            End Sub

        End Class


        Partial Class ISHXData

            ''' <summary>
            ''' Entries named by their position or by their own text are keyed by that name. The
            ''' index as text is used only when the tag is empty.
            ''' </summary>
            Public ReadOnly Property Key() As String
                Get
                    If pXDTag.Length > 0 Then
                        Return pXDTag
                    Else
                        Return pXDIndex.ToString
                    End If
                End Get
            End Property

            Public ReadOnly Property ValueStr() As String
                Get
                    Return pXDValue.Value.ToString
                End Get
            End Property

            ''' <summary>
            ''' Keeps the block reference's id, the entry's position and its value. The position
            ''' decides the entry's name.
            ''' </summary>
            Public Sub New(ByRef BlRef As BlockReference, ByVal XDIndex As Integer, ByVal XData As TypedValue)
                pBlRefObjID = BlRef.ObjectId
                pXDIndex = XDIndex
                pXDValue = XData

                ' Positions 0 to 14 carry fixed names in this order, so Key only matches the
                ' meaning of an entry when the XData follows this layout.
                Select Case pXDIndex
                    Case 0
                        pXDTag = "XDAppString"
                    Case 1
                        pXDTag = "Pnr"
                    Case 2
                        pXDTag = "X"
                    Case 3
                        pXDTag = "Y"
                    Case 4
                        pXDTag = "Z"
                    Case 5
                        pXDTag = "PointDesc"
                    Case 6
                        pXDTag = "Code"
                    Case 7
                        pXDTag = "DbId"
                    Case 8
                        pXDTag = "PointScale"
                    Case 9
                        pXDTag = "HeightVisible"
                    Case 10
                        pXDTag = "HeightDecPlaces"
                    Case 11
                        pXDTag = "PntVisible"
                    Case 12
                        pXDTag = "Kgnr"
                    Case 13
                        pXDTag = "DkmTagString"
                    Case 14
                        pXDTag = "LCode"
                    Case Is >= 15
                        ' From position 15 on, an entry "name:value" is split at the first colon.
                        ' The name becomes the tag, and the rest is stored as a new string value
                        ' with group code 1000, the XData ASCII string. For example, "ABC:12"
                        ' gives the tag "ABC" and the value "12". Mid counts from 1, so starting
                        ' at the name length + 2 skips the colon.
                        If pXDValue.Value.ToString.Contains(":") Then
                            pXDTag = TORTERIOString.TORTERIO_StringPart(pXDValue.Value.ToString, 0, ":")
                            pXDValue = New TypedValue(1000, Mid(pXDValue.Value.ToString, pXDTag.Length + 2))
                        Else
                            ' Without a colon, the whole text becomes the tag and the value
                            ' becomes an empty string.
                            pXDTag = pXDValue.Value.ToString
                            pXDValue = New TypedValue(1000, "")
                        End If
                End Select

            End Sub


        End Class


    End Class


    Partial Class HMapSigBoesch
        Inherits HMapSigBase

        ''' <summary>
        ''' Converter for a property grid. It offers three German labels as dropdown choices and
        ''' stands for the integer codes 0, 1 and 4. The two arrays are paired by position, which
        ''' lets the codes skip values.
        ''' </summary>
        Private Class CalcTypeConverter
            Inherits System.ComponentModel.StringConverter

            Private pID() As Integer = {0, 1, 4}
            Private pArr() As String = {"Senkrecht", "Winkelausgleich", "Abstandsausgleich"}

            ''' <summary>
            ''' True makes the grid show GetStandardValues as a dropdown. Exclusivity is left to the
            ''' base StringConverter, so typed text still goes through ConvertFrom.
            ''' </summary>
            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean

                Return True

            End Function

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection

                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(pArr)

            End Function

            ''' <summary>
            ''' Maps a label back to its code by exact, case-sensitive comparison. Any other text
            ''' gives -1, including Nothing, which CStr turns into "". For example,
            ''' "Abstandsausgleich" gives 4.
            ''' </summary>
            Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
                Dim tmp As Integer = -1
                Dim fnd As Boolean = False

                For iT As Integer = pID.GetLowerBound(0) To pID.GetUpperBound(0)
                    If pArr(iT) = CStr(value) Then
                        tmp = pID(iT)
                        fnd = True
                        Exit For
                    End If
                Next

                Return tmp
            End Function

            ''' <summary>
            ''' Compares the value's string form with each code, so both 4 and "4" give
            ''' "Abstandsausgleich". Unknown values fall back to the base conversion, so 2 becomes
            ''' "2".
            ''' </summary>
            Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

                Dim sRet As String = ""
                Dim fnd As Boolean = False

                For iT As Integer = pID.GetLowerBound(0) To pID.GetUpperBound(0)
                    If pID(iT).ToString = CStr(value) Then
                        sRet = pArr(iT)
                        fnd = True
                        Exit For
                    End If
                Next
                If fnd = False Then
                    sRet = CStr(MyBase.ConvertTo(context, culture, value, destinationType))
                End If
                Return sRet

            End Function
        End Class

        ''' <summary>
        ''' Dropdown converter for limited or unlimited length, with the codes 0 and 1 paired by
        ''' position with the labels. Its lookups follow the same rules as the calculation converter
        ''' above.
        ''' </summary>
        Private Class LenTypeConverter
            Inherits System.ComponentModel.StringConverter

            Private pID() As Integer = {0, 1}
            Private pArr() As String = {"begrenzte Länge", "unbegrenzte Länge"}

            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean

                Return True

            End Function

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection

                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(pArr)

            End Function

            ''' <summary>
            ''' A label not in the list, such as a typed "begrenzt", gives -1. The caller sees that
            ''' -1 and not an exception.
            ''' </summary>
            Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
                Dim tmp As Integer = -1
                Dim fnd As Boolean = False

                For iT As Integer = pID.GetLowerBound(0) To pID.GetUpperBound(0)
                    If pArr(iT) = CStr(value) Then
                        tmp = pID(iT)
                        fnd = True
                        Exit For
                    End If
                Next

                Return tmp
            End Function

            ''' <summary>
            ''' Example: 1 gives "unbegrenzte Länge", while 5 is not a code and goes through the
            ''' base conversion to "5".
            ''' </summary>
            Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

                Dim sRet As String = ""
                Dim fnd As Boolean = False

                For iT As Integer = pID.GetLowerBound(0) To pID.GetUpperBound(0)
                    If pID(iT).ToString = CStr(value) Then
                        sRet = pArr(iT)
                        fnd = True
                        Exit For
                    End If
                Next
                If fnd = False Then
                    sRet = CStr(MyBase.ConvertTo(context, culture, value, destinationType))
                End If
                Return sRet

            End Function
        End Class

    End Class

    Partial Class HMapSigMauer
        Inherits HMapSigBase

        ''' <summary>
        ''' Dropdown converter for three rotation and line variants, with the codes 0 to 2 paired by
        ''' position with the labels.
        ''' </summary>
        Private Class CalcTypeConverter
            Inherits System.ComponentModel.StringConverter

            Private pID() As Integer = {0, 1, 2}
            Private pArr() As String = {"Drehung senkrecht+15 / 4 Linien kurze Abstände", "Drehung senkrecht-15 / 4 Linien kurze Abstände", "Drehung senkrecht / 1 Line"}

            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean

                Return True

            End Function

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection

                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(pArr)

            End Function

            ''' <summary>
            ''' Labels must match exactly, including spaces, "+15", "-15" and the slash. Any
            ''' difference gives -1.
            ''' </summary>
            Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
                Dim tmp As Integer = -1
                Dim fnd As Boolean = False

                For iT As Integer = pID.GetLowerBound(0) To pID.GetUpperBound(0)
                    If pArr(iT) = CStr(value) Then
                        tmp = pID(iT)
                        fnd = True
                        Exit For
                    End If
                Next

                Return tmp
            End Function

            ''' <summary>
            ''' Example: 2 gives "Drehung senkrecht / 1 Line", while -1 from an unmatched label
            ''' comes back from the base conversion as "-1".
            ''' </summary>
            Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

                Dim sRet As String = ""
                Dim fnd As Boolean = False

                For iT As Integer = pID.GetLowerBound(0) To pID.GetUpperBound(0)
                    If pID(iT).ToString = CStr(value) Then
                        sRet = pArr(iT)
                        fnd = True
                        Exit For
                    End If
                Next
                If fnd = False Then
                    sRet = CStr(MyBase.ConvertTo(context, culture, value, destinationType))
                End If
                Return sRet

            End Function
        End Class

    End Class

    Partial Class HMapSigTreppe
        Inherits HMapSigBase

        ''' <summary>
        ''' Dropdown converter for the rotation reference: first edge, second edge or the middle
        ''' between the edges, with the codes 0 to 2.
        ''' </summary>
        Private Class CalcTypeConverter
            Inherits System.ComponentModel.StringConverter

            Private pID() As Integer = {0, 1, 2}
            Private pArr() As String = {"Drehung senkrecht zu erster Kante", "Drehung senkrecht zu zweiter Kante", "Drehung entlang Mitte zwischen Kanten"}

            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean

                Return True

            End Function

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection

                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(pArr)

            End Function

            ''' <summary>
            ''' For example, "Drehung senkrecht zu zweiter Kante" gives 1, and any other text gives
            ''' -1.
            ''' </summary>
            Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
                Dim tmp As Integer = -1
                Dim fnd As Boolean = False

                For iT As Integer = pID.GetLowerBound(0) To pID.GetUpperBound(0)
                    If pArr(iT) = CStr(value) Then
                        tmp = pID(iT)
                        fnd = True
                        Exit For
                    End If
                Next

                Return tmp
            End Function

            ''' <summary>
            ''' For example, 2 gives "Drehung entlang Mitte zwischen Kanten". A code outside 0 to 2
            ''' falls back to the base conversion.
            ''' </summary>
            Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

                Dim sRet As String = ""
                Dim fnd As Boolean = False

                For iT As Integer = pID.GetLowerBound(0) To pID.GetUpperBound(0)
                    If pID(iT).ToString = CStr(value) Then
                        sRet = pArr(iT)
                        fnd = True
                        Exit For
                    End If
                Next
                If fnd = False Then
                    sRet = CStr(MyBase.ConvertTo(context, culture, value, destinationType))
                End If
                Return sRet

            End Function
        End Class

    End Class

    Partial Class HMapSigZaun
        Inherits HMapSigBase

        ''' <summary>
        ''' Dropdown converter for five variants: a stroke on the left, right or both sides, or a V
        ''' on the left or right, with the codes 0 to 4.
        ''' </summary>
        Private Class CalcTypeConverter
            Inherits System.ComponentModel.StringConverter

            Private pID() As Integer = {0, 1, 2, 3, 4}
            Private pArr() As String = {"Strich links", "Strich rechts", "Striche beidseitig", "V links", "V rechts"}

            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean

                Return True

            End Function

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection

                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(pArr)

            End Function

            ''' <summary>
            ''' The comparison is case-sensitive, so "V rechts" gives 4 but "v rechts" gives -1.
            ''' </summary>
            Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
                Dim tmp As Integer = -1
                Dim fnd As Boolean = False

                For iT As Integer = pID.GetLowerBound(0) To pID.GetUpperBound(0)
                    If pArr(iT) = CStr(value) Then
                        tmp = pID(iT)
                        fnd = True
                        Exit For
                    End If
                Next

                Return tmp
            End Function

            ''' <summary>
            ''' Known codes map to their labels, for example 3 to "V links". Unknown numbers such as
            ''' 7 fall back to the base conversion and show as "7".
            ''' </summary>
            Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

                Dim sRet As String = ""
                Dim fnd As Boolean = False

                For iT As Integer = pID.GetLowerBound(0) To pID.GetUpperBound(0)
                    If pID(iT).ToString = CStr(value) Then
                        sRet = pArr(iT)
                        fnd = True
                        Exit For
                    End If
                Next
                If fnd = False Then
                    sRet = CStr(MyBase.ConvertTo(context, culture, value, destinationType))
                End If
                Return sRet

            End Function
        End Class

    End Class
End Class
