' Parses layer-table and line-table environment files and turns parsed line definitions into
' drawing entities. The line-table loader reads a text file whose first line names the format
' version. It offers each following line index to the nested Item constructor, which consumes a
' header line, a scale line and runs of line and symbol sub-lines, then reports how many lines it
' used so the loader can skip past them. Parsed items are stored by a code-and-scale key, and
' createCadEnt draws one item through its line sub-items and then its symbol sub-items, on a layer
' that createDispRepLayer resolves from the GIS row's LAYER number. A layer-table item holds one
' number/name pair, and LayerTabListConverter offers the names from getLayerNameAsArray as a fixed
' pick list that maps to and from integer IDs.
#Region "Imports"
Imports System.IO
Imports HMapValis2
Imports Bricscad.ApplicationServices
Imports Teigha.Runtime
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.Data.OleDb
Imports ISHETA_TextLine
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.ISHGISConn
Imports TORTERIO.ISHGISConn.ISHGClassTools
Imports System.ComponentModel

#End Region

Partial Public Class ValisEnvironmentContent


    Partial Public Class EnvSettingsFileItem_LAYERTAB
        Inherits ValisEnvironmentContent.EnvSettingFileItem

        'Standardfile= standard.sic

        Friend Shared Function createDispRepLayer(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByRef Row As DataRow) As ObjectId
            ' Resolves the layer for the display entities of a GIS row. A nonzero LAYER number is
            ' turned into a name and a layer built from that name is created, and a LAYER of 0
            ' yields layer "0". Any other outcome (no column, null, empty name, invalid or erased
            ' id) falls back to the database's current layer and logs a message.
            Dim retVal As ObjectId = ObjectId.Null
            ' A missing or null LAYER value skips both creation branches, so the current-layer
            ' fallback below applies.
            If Row.Table.Columns.Contains("LAYER") AndAlso Not Row.IsNull("LAYER") Then
                Dim pLAYERnr As Integer = Convert.ToInt32(Row.Item("LAYER"))
                ' Zero is not looked up as a name; it selects the standard layer "0" instead.
                If pLAYERnr <> 0 Then
                    Dim pLAYERName As String = ValisEnvironmentContent.getLayerName(pLAYERnr)
                    If Not String.IsNullOrEmpty(pLAYERName) Then
                        'Layer erzeugen
                        Dim layerName As String = "VALIS_DispRep" & "_" & pLAYERName & "_" & ""
                        ' Example: LAYER 12 resolving to the name ABC gives the layer
                        ' VALIS_DispRep_ABC_, where the trailing underscore comes from appending
                        ' an empty string; the layer number itself is also passed to
                        ' DwgConnect.createLayer.
                        Dim erg As ObjectId = DwgConnect.createLayer(AcadDocDB, TrAct, layerName, 30, True, pLAYERnr, False)
                        ' A null, invalid or erased id is not accepted, so retVal stays null and
                        ' the fallback below runs.
                        If erg.IsValid AndAlso Not erg.IsErased Then
                            retVal = erg
                        End If

                    End If
                Else
                    'LayerNr=0 ... in diesem Standard wird ROW-"STANDARD" als Layer verwendet
                    retVal = createLayer(TrAct, AcadDocDB, "0", 7, -1, 0, "", True, True, 0)
                End If

            End If
            'Noch immer nicht vorhanden: ... alternative: aktueller Layer -> das ist auch nicht so toll, aber der User kann das Zeichenecht vorhin immer ändern
            If Not (retVal.IsValid AndAlso Not retVal.IsErased) Then
                ' The message reads Row("ID"), so the row is expected to carry an ID column.
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error creating layer (table: '" & Row.Table.TableName &
                                                  " / ID=" & Row("ID").ToString & ") ... using current layer instead")
                ' Clayer is the database's current layer, so entities still get a layer when
                ' resolution failed.
                retVal = AcadDocDB.Clayer
            End If

            Return retVal
        End Function


        ''' <summary>
        ''' One layer-table entry, made of a positive number as key and the layer name it stands
        ''' for. Only the VALIS4.4.1 format is parsed; every other version logs a message and leaves
        ''' the entry invalid.
        ''' </summary>
        Friend Class Item
            Inherits ValisEnvironmentContent.EnvSettingsFileItem_SubItem

            Private pLayerName As String

            Friend Sub New(ByRef TextLines() As String, ByVal StartIndex As Integer, ByVal ValisVersion As String, ByVal CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)

                ' Stays empty for lines that are not parsed, so Layername returns "" for invalid
                ' entries.
                pLayerName = ""

                ' The version is compared upper-cased, so the header's letter case does not
                ' matter.
                Select Case ValisVersion.ToUpper
                    Case "VALIS4.4.1"
                        'Code / Layername ... Key ist der "Code", wird zur LayerID konvertiert, Layername wird extra zugewiesen
                        Dim pLine As String = TextLines(StartIndex)
                        ' Comment lines starting with # are ignored and leave the item invalid.
                        If Not pLine.StartsWith("#") Then
                            Dim pEntr() As String = pLine.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                            ' Exactly two non-empty tab-separated fields are required;
                            ' RemoveEmptyEntries drops the empty fields produced by repeated tabs,
                            ' so alignment tabs are harmless.
                            If pEntr.GetUpperBound(0) = 1 Then
                                If Val(pEntr(0)) > 0 Then
                                    ' CInt rounds a fractional code to the nearest even integer on
                                    ' ties, so 12.6 becomes 13 and 12.5 becomes 12.
                                    Me.Key = CInt(Val(pEntr(0)))
                                    pLayerName = pEntr(1).Trim.Replace("""", "")
                                    Me.DataStringLines.Add(pLine)
                                    ' Validity needs a non-blank name after trimming and quote
                                    ' removal.
                                    pIsValid = Not String.IsNullOrWhiteSpace(pLayerName)
                                End If
                            End If
                        End If
                    Case Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'")
                End Select
            End Sub


            <System.ComponentModel.CategoryAttribute("EnvSettingItem")>
            Public ReadOnly Property LayerID As Integer
                Get
                    ' Returns the key set by the constructor, read back as an integer.
                    Return MyBase.KeyAsInt
                End Get
            End Property

            <System.ComponentModel.CategoryAttribute("EnvSettingItem")>
            Public ReadOnly Property Layername As String
                Get
                    Return pLayerName
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Property-grid converter that displays layer names while the property value is the
        ''' integer layer ID. Exclusive standard values restrict the choice to the list.
        ''' </summary>
        Public Class LayerTabListConverter
            Inherits System.ComponentModel.StringConverter

            ''' <summary>
            ''' Name-to-ID list from getLayerNameAsArray, loaded on first use and then kept for the
            ''' lifetime of this converter instance.
            ''' </summary>
            Private pValues As SortedList(Of String, Integer)
            ''' <summary>
            ''' Parallel to pValuesToShow: index i of both arrays comes from the same SortedList
            ''' entry, so a name and its ID share an index.
            ''' </summary>
            Private pValuesToUse() As Integer
            Private pValuesToShow() As String
            ''' <summary>
            ''' Marks the cached arrays as built; nothing in this class resets these flags, so later
            ''' changes to the layer list are not picked up.
            ''' </summary>
            Private pValuesToUseValid As Boolean = False
            Private pValuesToShowValid As Boolean = False


            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                ' Tells the grid to show a drop-down list built from GetStandardValues.
                Return True
            End Function

            Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                ' True stops the grid from accepting free text that is not in the list.
                Return True
            End Function

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                ' The standard values are the IDs, and ConvertTo turns each one into its displayed
                ' name.
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(getValuesToUse())
            End Function

            ''' <summary>
            ''' Looks the display string up in the name array and returns the ID at the same index.
            ''' Text that matches no name yields 1. Example: names {A, B} mapped to {5, 9} turn "B"
            ''' into 9 and "C" into 1.
            ''' </summary>
            Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object) As Object
                Dim retVal As Integer = 1
                Dim bFound As Boolean = False
                Dim valsList() As String = getValuesToShow()
                ' The bounds come from the ID array but also index the name array, which works
                ' because both arrays are built from one list and have equal length.
                For strCnt As Integer = getValuesToUse.GetLowerBound(0) To getValuesToUse.GetUpperBound(0)
                    If valsList(strCnt) = CStr(value) Then
                        retVal = getValuesToUse(strCnt)
                        bFound = True : Exit For
                    End If
                Next
                ConvertFrom = retVal
            End Function
            ''' <summary>
            ''' Reverse mapping: finds the ID and returns the name at the same index, or "" when the
            ''' ID is absent; the result is a string whatever destinationType asks for.
            ''' </summary>
            Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
                Dim retVal As String = ""
                Dim bFound As Boolean = False
                For intCnt As Integer = getValuesToUse.GetLowerBound(0) To getValuesToUse.GetUpperBound(0)
                    ' Convert.ToInt32 throws for values that cannot be read as numbers.
                    If getValuesToUse(intCnt) = Convert.ToInt32(value) Then
                        retVal = getValuesToShow(intCnt)
                        bFound = True : Exit For
                    End If
                Next
                Return retVal
            End Function

            Private Function getValues() As SortedList(Of String, Integer)
                ' The list is built lazily, on the first conversion or drop-down request rather
                ' than at construction.
                If pValues Is Nothing Then
                    pValues = getLayerNameAsArray()
                End If
                Return pValues
            End Function

            Private Function getValuesToUse() As Integer()
                If Not pValuesToUseValid Then
                    ' The values of a SortedList come ordered by key, so the IDs appear in
                    ' alphabetical order of their names.
                    pValuesToUse = getValues.Values.ToArray
                    pValuesToUseValid = True
                End If
                Return pValuesToUse
            End Function

            Private Function getValuesToShow() As String()
                If Not pValuesToShowValid Then
                    ' The keys come in the same sorted order as the values taken above, which
                    ' keeps both arrays aligned.
                    pValuesToShow = getValues.Keys.ToArray
                    pValuesToShowValid = True
                End If
                Return pValuesToShow
            End Function
        End Class

    End Class


    Partial Public Class EnvSettingsFileItem_LINIENTAB
        Inherits ValisEnvironmentContent.EnvSettingFileItem

        'Filetype=.lin* "Lineattype"

        Private pFileType As String

        Public Sub New(ByVal EnvSettingName As String, ByVal EnvFileNameRelative As String, ByVal EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
            ' Fixed label returned by FileType; it is also passed to each parsed Item for its
            ' messages.
            pFileType = "LINIENTABELLE"
        End Sub

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property

        ''' <summary>
        ''' Loads the line table into pContentItems, keyed by code and scale, unless the table is
        ''' already loaded and refresh is False. Returns True when at least one item is held, and
        ''' False whenever the setting is invalid.
        ''' </summary>
        Public Overrides Function getContentFromFile(ByVal refresh As Boolean) As Boolean
            Dim retVal As Boolean = False
            If isValid Then
                ' Cached content is reused unless a refresh is forced, and a refresh starts from
                ' an empty dictionary.
                If refresh OrElse pContentItems Is Nothing Then
                    pContentItems = New Dictionary(Of String, ValisEnvironmentContent.EnvSettingsFileItem_SubItem)
                    ' Removing CR and then splitting on LF handles both line-ending styles. Empty
                    ' lines are dropped, so a blank line never ends an item's run of sub-lines or
                    ' reaches the parser.
                    Dim pFileCont() As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute).
                                                        Replace(vbCr, "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)

                    'VALIS411
                    'Zeile0: VALIS411
                    'Zeile 1+:
                    '20			0			3	g00
                    '...........0001	1	0	0	CONT
                    '[TAB][Anzahl Vollabschnitte][anzahl Komplexe Abschnitte][TAB][Code]
                    '   Vollabschnitte: Tabacr=Farbe, Wirkungsbreite (rel), EinzelMindestbreite1, EinzelMindestbreite2, Einzel_Ersatzbreite [+ MODUS(VALIS4.2)]
                    '   KomplexeAbschnitte analog.
                    '       je Code.... Scale  ... [TAB][AbschnCode] => kommt mehrmals vor, wobei nur der 1. vvon oben kommt ...


                    If pFileCont.Length > 0 AndAlso pFileCont(0).StartsWith("VALIS") Then
                        ' The trimmed first line is the version passed to every item. Items parse
                        ' only VALIS4.1.1 and VALIS4.2.1, in any letter case, so any other header
                        ' makes each following line log an unsupported-version message.
                        pValisVersion = pFileCont(0).Trim
                        'Use STart of default Linientypes as start of Settings File
                        For pLine As Integer = 1 To pFileCont.GetUpperBound(0)
                            Try
                                ' Every index is tried as a header. A line that is not a header
                                ' produces an invalid item, and the loop then advances by one
                                ' line.
                                Dim pNewItem As EnvSettingsFileItem_LINIENTAB.Item = New EnvSettingsFileItem_LINIENTAB.Item(pFileCont, pLine, pValisVersion, pFileType)
                                If pNewItem IsNot Nothing AndAlso pNewItem.IsValid Then
                                    ' For a duplicate key the first item is kept and the later one
                                    ' is only reported.
                                    If pContentItems.ContainsKey(pNewItem.KeyAsStr) Then
                                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Doppelter Linientyp '" & pNewItem.KeyAsStr & "' in Datei: " & FileNameRelative)
                                    Else
                                        pContentItems.Add(pNewItem.KeyAsStr, pNewItem)
                                    End If
                                    ' Skips the lines the item consumed, and the For increment
                                    ' adds the last one. This also runs for duplicates, so their
                                    ' sub-lines are not retried as headers. Example: an item of
                                    ' header, scale and two sub-lines at index 5 reports 4 lines,
                                    ' pLine becomes 8 and reading continues at 9.
                                    pLine += pNewItem.pLinesRead - 1
                                End If
                            Catch ex As Exception
                                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & Me.FileType & "', Datei: " & FileNameRelative & vbCrLf & FileNameAbsolute & ".", ex)
                                ' An exception stops reading the rest of the file, and the items
                                ' already added remain.
                                Exit For
                            End Try
                        Next
                    Else
                        'can't handle anthing before VALIS => they are part of the envSettingsitem itsef
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Keine gültige Datei vom Typ '" & Me.FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & FileNameRelative & vbCrLf & FileNameAbsolute)
                        ' Marks the setting invalid, so later calls return False without reading
                        ' the file again.
                        isValid = False
                    End If
                End If

                ' When the cached table was reused, the result reflects the items loaded earlier.
                retVal = (pContentItems IsNot Nothing) AndAlso pContentItems.Count > 0
            End If

            Return retVal
        End Function


        ''' <summary>
        ''' Accepts a name ending in .LIN in any letter case, and only when the file exists; a name
        ''' such as x.lin2 is rejected.
        ''' </summary>
        Public Shared Function matchesFiletype(ByVal FullFileName As String) As Boolean
            Dim retVal As Boolean = False
            If FullFileName.ToUpper.EndsWith(".LIN") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    retVal = True
                End If
            End If

            Return retVal
        End Function


        Partial Public Class Item
            Inherits ValisEnvironmentContent.EnvSettingsFileItem_SubItem

            'Key = pCode !!!!!!! damit keine doppelten drin sein können ...

            Private pCode As String = ""
            ''' <summary>
            ''' The counts stay -1 until a header is parsed; a line count of -1 fails the validity
            ''' check.
            ''' </summary>
            Private pLineCount As Integer = -1
            ''' <summary>
            ''' Expected number of symbol sub-lines; validity requires that exactly this many are
            ''' read.
            ''' </summary>
            Private pSymbLineCount As Integer = -1
            ''' <summary>
            ''' The hatch count is stored from the header, but no hatch sub-lines are read.
            ''' </summary>
            Private pHatchLineCount As Integer = -1
            ''' <summary>
            ''' Taken from the line after the header and made part of the key.
            ''' </summary>
            Private pScaleCode As String = ""

            'pCode = Code & vbTab & linientyp wie 20	0	3	g00 @ PLineAnzahl, SymbolPlineAnzahl, Schraffur...... ,Linientyp (grundlinientyp: g00 oder g04...)
            Private pLineTypeSubItems As New List(Of subItemLine)

            ''' <summary>
            ''' Symbol sub-items are read after the line sub-items and drawn after them.
            ''' </summary>
            Private pLineSymbSubItems As New List(Of subItemSymb)

            ''' <summary>
            ''' Parses one line-table entry starting at StartIndex and records in pLinesRead how
            ''' many lines it consumed. The count is 0 when the start line is not a header.
            ''' </summary>
            Friend Sub New(ByRef TextLines() As String, ByVal StartIndex As Integer, ByVal ValisVersion As String, ByVal CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                Dim linesRead As Integer = 0
                Try
                    Select Case ValisVersion.ToUpper
                        Case "VALIS4.1.1", "VALIS4.2.1"

                            'Valis4.1-Datei
                            '.."
                            'Zeile0: VALIS411
                            'Zeile 1+:
                            '20			0			3	g00
                            '...........0001	1	0	0	CONT


                            '..............................................................

                            '   zu v2Dgm 4.2.1: Aufsplitten der Subitems und getrennte Verarbeitung
                            '   v2Dgm 4.1.1: -> alles zusammen. Linien aufsplitten mit vbCrLf
                            'neu: 
                            Dim pLine As String = TextLines(StartIndex)
                            ' A header must be non-blank, must not be a comment or tab-indented,
                            ' and must start with a positive number; tab-indented lines belong to
                            ' a preceding entry.
                            If Not String.IsNullOrWhiteSpace(pLine) AndAlso Not pLine.StartsWith("#") AndAlso Not pLine.StartsWith(vbTab) AndAlso Val(pLine) > 0 Then
                                'nur, wenn am Start nix Wildes rumsteht ( darf gar nicht sein!)
                                'pKey ist CODE! NICHT gesamter String! der kann sich ändern und ist 
                                '   egal -> daher doch bloss der CODE -> unter dem wird gespeichert, damit 
                                'was zurückkommt durch die SubKlassen!

                                Dim pValides As Boolean = True
                                If pValides Then
                                    Dim pEntries() As String = pLine.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                    ' Fewer than four non-empty fields leave the item invalid with
                                    ' nothing consumed.
                                    If pEntries.GetUpperBound(0) < 3 Then
                                        pValides = False
                                    Else
                                        ' Example: the header
                                        ' 20<TAB><TAB><TAB>0<TAB><TAB><TAB>3<TAB>g00 splits into
                                        ' 20, 0, 3 and g00, giving 20 line sub-items, 0 symbol
                                        ' sub-items, 3 hatch lines and code g00.
                                        pLineCount = CInt(Val(pEntries(0))) : pSymbLineCount = CInt(Val(pEntries(1))) : pHatchLineCount = CInt(Val(pEntries(2)))
                                        pCode = pEntries(3).Trim
                                        ' The key starts as the code alone; the scale is appended
                                        ' below.
                                        MyBase.Key = pEntries(3).Trim
                                        Me.DataStringLines.Add(pLine)
                                        linesRead += 1
                                    End If

                                End If


                                '.. für Scale
                                If pValides Then
                                    ' The scale line must follow the header directly and be
                                    ' tab-indented. When the header is the last line, this index
                                    ' lies past the array and the Catch below reports the error.
                                    pLine = TextLines(StartIndex + linesRead)
                                    If Not String.IsNullOrWhiteSpace(pLine) AndAlso Not pLine.StartsWith("#") AndAlso pLine.StartsWith(vbTab) Then
                                        pScaleCode = pLine.Trim 'keine Tabs am Anfang anzeigen, sonst Konkatenatione nicht möglich!
                                        ' Example: code g00 and the scale line <TAB>1:500 give the
                                        ' key g00|1:500. The scale is upper-cased in the key but
                                        ' stored as written in pScaleCode.
                                        MyBase.Key = MyBase.KeyAsStr & "|" & pScaleCode.ToUpper
                                        Me.DataStringLines.Add(pLine)
                                        linesRead += 1
                                    Else
                                        pValides = False
                                    End If

                                End If

                                'ab hier, in 2 Etapen aus den subitems jeweils lesen ...

                                'pLineTypeSubItems
                                If pValides AndAlso pLineCount > 0 Then
                                    ' Reads consecutive sub-lines until the end of the text or the
                                    ' first line that subItemLine rejects. The header count does
                                    ' not limit this loop, so extra lines are consumed and then
                                    ' fail the count check below.
                                    Do
                                        If TextLines.GetUpperBound(0) < StartIndex + linesRead Then
                                            Exit Do
                                        End If
                                        pLine = TextLines(StartIndex + linesRead)
                                        Dim pTypeline As New subItemLine(pLine, ValisVersion)
                                        If pTypeline IsNot Nothing AndAlso pTypeline.pIsValid Then
                                            pLineTypeSubItems.Add(pTypeline)
                                            Me.DataStringLines.Add(pLine)
                                            linesRead += 1
                                        Else
                                            Exit Do
                                        End If
                                    Loop
                                End If


                                'pLineSymbSubItems
                                If pValides AndAlso pSymbLineCount > 0 Then
                                    ' Symbol lines are taken only once the line run has stopped,
                                    ' starting from the line that subItemLine rejected.
                                    Do
                                        If TextLines.GetUpperBound(0) < StartIndex + linesRead Then
                                            Exit Do
                                        End If
                                        pLine = TextLines(StartIndex + linesRead)
                                        Dim pSymbline As New subItemSymb(pLine, ValisVersion, CallingTypeStr)
                                        If pSymbline IsNot Nothing AndAlso pSymbline.pIsValid Then
                                            pLineSymbSubItems.Add(pSymbline)
                                            Me.DataStringLines.Add(pLine)
                                            linesRead += 1
                                        Else
                                            Exit Do
                                        End If
                                    Loop
                                End If

                                'jetzt muß was zu finden sein ...
                                If pValides Then
                                    ' Valid only when the header declares at least one line
                                    ' sub-item, the numbers of sub-lines read match the header
                                    ' exactly, and key and scale are present. A symbol count of 0
                                    ' needs no symbol lines, while a negative count can never
                                    ' match.
                                    pIsValid = (pLineCount > 0 AndAlso pLineTypeSubItems.Count = pLineCount AndAlso
                                                    pLineSymbSubItems.Count = pSymbLineCount AndAlso
                                                    Not String.IsNullOrWhiteSpace(MyBase.KeyAsStr) AndAlso
                                                    Not String.IsNullOrWhiteSpace(pScaleCode))
                                Else
                                    Debug.Print("Fehler bei Auswertung Linientabelle")
                                End If

                            End If
                        ' Because the loader offers every line, an unsupported version logs this
                        ' message once per line.
                        Case Else
                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'")
                    End Select

                Catch ex As Exception
                    ' Any exception is reported with the start index, and the number of lines read
                    ' up to that point is still stored below.
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error importing " & " " & pParentTypeStr & " Line " & StartIndex.ToString)
                End Try

                ' The loader adds pLinesRead - 1 to its index, but only for valid items.
                pLinesRead = linesRead
            End Sub

            <System.ComponentModel.CategoryAttribute("EnvSettingItem")>
            Public ReadOnly Property Code As String
                Get
                    Return pCode
                End Get
            End Property

            <System.ComponentModel.CategoryAttribute("EnvSettingItem")>
            Public ReadOnly Property ScaleCode As String
                Get
                    Return pScaleCode
                End Get
            End Property


            <System.ComponentModel.CategoryAttribute("EnvSettingItem")>
            Public ReadOnly Property LinienAnzahl As Integer
                Get
                    Return pLineCount
                End Get
            End Property

            <System.ComponentModel.CategoryAttribute("EnvSettingItem")>
            Public ReadOnly Property SymbolLinienAnzahl As Integer
                Get
                    Return pSymbLineCount
                End Get
            End Property

            <System.ComponentModel.CategoryAttribute("EnvSettingItem")>
            Public ReadOnly Property SchraffurLinienAnzahl As Integer
                Get
                    Return pHatchLineCount
                End Get
            End Property

            <System.ComponentModel.CategoryAttribute("EnvSettingItem")>
            Public ReadOnly Property LinetypeSubItems As List(Of subItemLine)
                Get
                    Return pLineTypeSubItems
                End Get
            End Property

            <System.ComponentModel.CategoryAttribute("EnvSettingItem")>
            Public ReadOnly Property LineSymbSubItems As List(Of subItemSymb)
                Get
                    Return pLineSymbSubItems
                End Get
            End Property


            ''' <summary>
            ''' Draws this entry along a GIS line. It opens the line's curve, reads the BREITE width
            ''' from the row, resolves the display layer from the same row and returns the created
            ''' ids, or Nothing when nothing was drawn.
            ''' </summary>
            Public Overloads Function createCadEnt(ByRef AcadDocDB As Database, ByRef TrAct As Transaction,
                                        ByRef GisGeomItem As HMapValis_GisLine) As ObjectIdCollection
                Dim retVal As ObjectIdCollection = Nothing
                Dim PLine As Curve = CType(TrAct.GetObject(GisGeomItem.ObjID, OpenMode.ForRead), Curve)
                ' Val accepts only a dot as decimal sign, so a comma is replaced first and "12,5"
                ' becomes 12.5; a null or non-numeric width gives 0.
                Dim pDBBreite As Double = Val(GisGeomItem.GisDbDataRow.Item("BREITE").ToString.Replace(",", ".")) 'pLinesoll
                Dim LayID As ObjectId = EnvSettingsFileItem_LAYERTAB.createDispRepLayer(AcadDocDB, TrAct,
                                                                                GisGeomItem.GisDbDataRow)
                retVal = createCadEnt(AcadDocDB, TrAct, PLine, pDBBreite, LayID)
                If retVal IsNot Nothing Then If retVal.Count = 0 Then retVal.Dispose() : retVal = Nothing
                Return retVal
            End Function
            ''' <summary>
            ''' Works like the overload above, but takes the width from the graphic row and the
            ''' layer from the data row of the vGisLine.
            ''' </summary>
            Public Overloads Function createCadEnt(ByRef AcadDocDB As Database, ByRef TrAct As Transaction,
                                        ByRef GisGeomItem As DwgConnect.vGisLine) As ObjectIdCollection
                Dim retVal As ObjectIdCollection = Nothing
                Dim PLine As Curve = CType(TrAct.GetObject(GisGeomItem.pGeomObjID, OpenMode.ForRead), Curve)
                Dim pDBBreite As Double = Val(GisGeomItem.pRowGraphic.Item("BREITE").ToString.Replace(",", ".")) 'pLinesoll
                Dim LayID As ObjectId = EnvSettingsFileItem_LAYERTAB.createDispRepLayer(AcadDocDB, TrAct,
                                                                                GisGeomItem.pRowData)
                retVal = createCadEnt(AcadDocDB, TrAct, PLine, pDBBreite, LayID)
                If retVal IsNot Nothing Then If retVal.Count = 0 Then retVal.Dispose() : retVal = Nothing
                Return retVal
            End Function

            ''' <summary>
            ''' Core overload: draws the entry's sub-items along the curve into the block that owns
            ''' the curve, so the output lands in the same space as the source line.
            ''' </summary>
            Public Overloads Function createCadEnt(ByRef AcadDocDB As Database, ByRef TrAct As Transaction,
                                                   ByRef PLine As Curve, ByVal DBBreite As Double, ByRef LayID As ObjectId) As ObjectIdCollection
                Dim retVal As New ObjectIdCollection
                ' Opened for write because the sub-items add their entities to this block table
                ' record.
                Dim aBTR As BlockTableRecord = CType(TrAct.GetObject(PLine.BlockId, OpenMode.ForWrite), BlockTableRecord)

                'Linientypen rausuchen und ausprocessieren
                '... jetzt erzeuge ich die Geometrie
                '2 Schritte: 
                'Schritt 1 plotte die durchgehende Linie
                '    durchgehende Linie oder Linie mit Punkten ... pHoldLine=-1 oder Symbol !
                '    -> pPlineStr ist oder ist nicht leer  ("" oder ";")
                'Schritt 2 plotte Unterbrechungen und/oder die Linie ("") überschreiben und/oder das Symbol obendrauf
                '    zu "" hinzufügen UND optionales Symbol hinzufügen!
                If pLineTypeSubItems IsNot Nothing AndAlso pLineTypeSubItems.Count > 0 Then
                    ' Line sub-items are drawn first, so the symbols from the second loop lie over
                    ' them; each line sub-item receives the width and the layer.
                    For Each iVSub As subItemLine In pLineTypeSubItems
                        DwgConnect.addToColl(retVal, iVSub.createCadEnt(AcadDocDB, TrAct, aBTR, PLine, DBBreite, LayID))
                    Next
                End If

                If pLineSymbSubItems IsNot Nothing AndAlso pLineSymbSubItems.Count > 0 Then
                    For Each iVSub As subItemSymb In pLineSymbSubItems
                        ' Symbol sub-items receive the layer but not the width.
                        DwgConnect.addToColl(retVal, iVSub.createCadEnt(AcadDocDB, TrAct, aBTR, PLine, LayID))
                    Next
                End If

                ' An empty collection is disposed and replaced by Nothing, so callers test for
                ' Nothing rather than for a count.
                If retVal IsNot Nothing Then
                    If retVal.Count = 0 Then
                        retVal.Dispose()
                        retVal = Nothing
                    End If
                End If

                Return retVal
            End Function

            Partial Public Class subItemLine
                'X1=subItem0 (da nemlich Line aufgeteilt!)
                Private pColorIndex As Integer = -1 'Integer ... Zahl des vialsfarben.mdb
                Private pWidthRel As Double = 0 '... relative Breite (wird通 Vorschubbreite multiplziert)
                Private pWidthMin1 As Double = 0 'relative Breite, welche interpretiert wird, wenn minimale Breite kleiner Min1 -> keine Linie, da neg. Überlappung!
                Private pWidthMin2 As Double = 0 ' relative Breite, welche interpretiert wird, wenn minimale Breite kleiner Min2 ... Liniebreite = Min2 Breite
                Private pWidthRepl As Double = 0 '... Breite in RE (wird通nicht multiplziert)
                Private pGLCode As String = "" '... String ... "" oder grundlinie G00='s, G01='-'... siehe /HMP1/Strich.txt...
                Private pMode As String = "" 'siehe ???.txt... (nur V4.2(Ehemals Valis 5.0))

                ''' <summary>
                ''' Set by the constructor; the parent Item reads it to decide where a run of line
                ''' sub-lines ends.
                ''' </summary>
                Friend pIsValid As Boolean = False

                ''' <summary>
                ''' Parses one tab-indented sub-line. Example:
                ''' &lt;TAB&gt;1&lt;TAB&gt;0.5&lt;TAB&gt;0.1&lt;TAB&gt;0.2&lt;TAB&gt;0.3&lt;TAB&gt;g00
                ''' under VALIS4.1.1 gives color 1, relative width 0.5, base line code g00 and mode
                ''' CONT, and the sub-line is valid.
                ''' </summary>
                Public Sub New(ByVal LineStr As String, ByVal ValisVersion As String)
                    If Not String.IsNullOrWhiteSpace(LineStr) AndAlso Not LineStr.StartsWith("#") AndAlso
                    LineStr.StartsWith(vbTab) Then
                        Dim Gueltig As Boolean = True
                        Dim pLineEntries() As String = LineStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                        ' Fewer than six fields jump straight to the validity step, leaving the
                        ' remaining fields at their defaults.
                        If pLineEntries.GetUpperBound(0) < 5 Then Gueltig = False : GoTo GoOnUnGueltig '(kein gültiger Sub-Eintrag...)

                        pColorIndex = CInt(Val(pLineEntries(0))) 'Farbe
                        pWidthRel = Val(pLineEntries(1))
                        pWidthMin1 = Val(pLineEntries(2))
                        pWidthMin2 = Val(pLineEntries(3))
                        pWidthRepl = Val(pLineEntries(4))
                        pGLCode = pLineEntries(5).Trim

                        Select Case ValisVersion.ToUpper
                            Case "VALIS4.2.1"
                                ' VALIS4.2.1 requires a seventh field for the mode, so a six-field
                                ' line is rejected in that version.
                                If pLineEntries.GetUpperBound(0) < 6 Then Gueltig = False : GoTo GoOnUnGueltig '(kein gültiger Sub-Eintrag...)
                                pMode = pLineEntries(6).Trim
                            Case Else
                                'Modus nur bei V4.2 vorhanden, bei V411 war es immer CONT
                                pMode = "CONT"
                        End Select

GoOnUnGueltig:
                        ' A color index of 0 or below also rejects the line, even when every field
                        ' is present.
                        pIsValid = Gueltig AndAlso pColorIndex > 0
                    Else
                        'Keine Zeile gefüllt
                    End If
                End Sub


                ''' <summary>
                ''' The category and display-name attributes group and label these read-only values
                ''' in a property grid.
                ''' </summary>
                <System.ComponentModel.CategoryAttribute("ThenEnvSettingItemSub")>
                Public ReadOnly Property ColorIndex As Integer
                    Get
                        Return pColorIndex
                    End Get
                End Property

                <System.ComponentModel.CategoryAttribute("EnvSettingItemSub"),
                    System.ComponentModel.DisplayName("Relativbreite")>
                Public ReadOnly Property WidthRel As Double
                    Get
                        Return pWidthRel
                    End Get
                End Property

                <System.ComponentModel.CategoryAttribute("EnvSettingItemSub"),
                    System.ComponentModel.DisplayName("Mindestbreite")>
                Public ReadOnly Property WidthMin1 As Double
                    Get
                        Return pWidthMin1
                    End Get
                End Property

                <System.ComponentModel.CategoryAttribute("EnvSettingItemSub"),
                    System.ComponentModel.DisplayName("Minimalbreite")>
                Public ReadOnly Property WidthMin2 As Double
                    Get
                        Return pWidthMin2
                    End Get
                End Property

                <System.ComponentModel.CategoryAttribute("EnvSettingItemSub"),
                    System.ComponentModel.DisplayName("Ersatzbreite")>
                Public ReadOnly Property WidthRepl As Double
                    Get
                        Return pWidthRepl
                    End Get
                End Property

                <System.ComponentModel.CategoryAttribute("EnvSettingItemSub")>
                Public ReadOnly Property LineCode As String
                    Get
                        Return pGLCode
                    End Get
                End Property

                <System.ComponentModel.CategoryAttribute("EnvSettingItemSub")>
                Public ReadOnly Property LineMode As String
                    Get
                        Return pMode
                    End Get
                End Property

            End Class


        End Class

    End Class

End Class
