' Parses two environment tables into keyed dictionaries of sub-items, and turns parsed line and
' symbol definitions into CAD entities in a Teigha database. The scale table (.MSZ) holds one row
' per scale; the point symbol table (.PSYM) begins with a VALIS version header and holds records
' that span several lines. For each table, matchesFiletype checks the extension and that the file
' exists. getContentFromFile reads the lines and builds Item objects, advancing by the number of
' lines each one consumed, and caches them in pContentItems until a refresh. The createCadEnt
' methods work inside the caller's transaction and return Nothing rather than an empty id
' collection.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports DwgConnect
Imports System.ComponentModel
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn

Partial Public Class ValisEnvironmentContent


#Region "Filetypes from ValisEnv"
#Region "=====EnvSettingsFileItems für Elementtypen ================================================================"
#Region "=====EnvSettingsFileItems für Elementtypen ================================================================"

    ''' <summary>
    ''' Type representing Maszstabelle
    ''' </summary>
    Public Class EnvSettingsFileItem_MASSSTABTAB
        Inherits EnvSettingFileItem

        ''' <summary>
        ''' Returned by FileType and passed to every Item as its calling type, which then shows up
        ''' in that Item's version error messages.
        ''' </summary>
        Private pFileType As String = "MASZSTABSTABELLE"

#Region "Overrides"

        Public Sub New(ByVal EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property


        ''' <summary>
        ''' Read one datafile, return success as boolean
        ''' </summary>
        ''' <param name="refresh"></param>
        ''' <returns></returns>
        Public Overrides Function getContentFromFile(ByVal refresh As Boolean) As Boolean
            Dim aRet As Boolean = False
            ' While isValid is False nothing is read, and the result is False even if content was
            ' loaded earlier.
            If Me.isValid = True Then
                ' Content is cached: without refresh, an existing dictionary is kept and only its
                ' count decides the result, so callers must pass refresh = True to see an edited
                ' file.
                If refresh = True OrElse Me.pContentItems Is Nothing Then
                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)
                    ' Carriage returns are stripped and the text is split on line feeds with empty
                    ' entries dropped, so CRLF and LF files give the same lines and blank lines
                    ' never reach Item; as a result, TextLines indices do not match file line
                    ' numbers.
                    Dim fileContent As String = My.Computer.FileSystem.ReadAllText(Me.FileNameAbsolute).Replace(ControlChars.Cr, "")
                    Dim TextLines() As String = fileContent.Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)

                    ' Scale tables carry no VALIS header, so this fixed string is handed to every
                    ' Item, whose upper-cased version check accepts only this value.
                    pValisVersion = "VALIS.unknown"

                    Dim tmpLine As Integer = 0
                    ' Each scale Item reads exactly one line, so the index moves on by one per
                    ' pass whether or not the line was valid.
                    While tmpLine <= TextLines.GetUpperBound(0)
                        Try
                            Dim NewItem As New EnvSettingsFileItem_MASSSTABTAB.Item(TextLines, tmpLine, pValisVersion, pFileType)
                            If NewItem IsNot Nothing AndAlso NewItem.IsValid = True Then
                                ' The key is the scale number, so a repeated number makes Add
                                ' throw; the catch below reports it, the first entry stays, and
                                ' parsing goes on with the next line.
                                pContentItems.Add(NewItem.KeyAsStr, NewItem)
                            End If
                        Catch ex As Exception
                            TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & Me.FileType & "'.", ex)
                        End Try

                        tmpLine += 1
                    End While
                End If
                ' True only when at least one valid row was stored; a readable table with only
                ' comments or malformed rows returns False.
                aRet = (Me.pContentItems IsNot Nothing AndAlso Me.pContentItems.Count > 0)
            End If
            Return aRet
        End Function


        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            Dim RetVal As Boolean = False

            ' The extension test is case-insensitive through ToUpper, e.g. plan.msz matches, but a
            ' matching name still gives False when the file does not exist.
            If FullFileName.ToUpper.EndsWith(".MSZ") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    RetVal = True
                End If
            End If
            Return RetVal
        End Function
#End Region

        ''' <summary>
        ''' One scale row: a positive scale number that becomes the dictionary key, plus an optional
        ''' alias value; both stay -1 until a row is parsed.
        ''' </summary>
        Friend Class Item
            Inherits EnvSettingsFileItem_SubItem

            Private pMassstabsZahl As Integer = -1

            ''' <summary>
            ''' Second value of the same row; it stays -1 when the row has only the scale number.
            ''' </summary>
            Private pMassstabsZahlAlias As Integer = -1
            '11;4000

            Friend Sub New(ByRef TextLines() As String, ByVal StartIndex As Integer, ByVal ValisVersion As String, ByVal CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)

                ' Only the fixed version string set by the reader is accepted; any other value is
                ' reported and the row is left unparsed.
                Select Case ValisVersion.ToUpper
                    Case "VALIS.UNKNOWN"

                    Case Else
                        TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'")
                        Exit Sub
                End Select

                '---------------------------
                'HauptzeilenStrList lesen
                Dim LineStr As String = TextLines(StartIndex)
                ' Lines starting with # are comments; for them no key is set and the row is not
                ' marked valid here.
                If LineStr.StartsWith("#") = False Then
                    Dim tmpArr() As String = LineStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    ' Fields are tab-separated with empty ones dropped: one or two fields are
                    ' accepted and the first must evaluate above zero. For example, 1000<TAB>500
                    ' gives scale 1000 and alias 500, while three fields or a leading 0 leave the
                    ' row invalid.
                    If tmpArr.GetUpperBound(0) <= 1 AndAlso Val(tmpArr(0)) > 0 Then
                        ' Val reads the leading number as a Double, and assigning it to the
                        ' Integer field rounds any fraction.
                        pMassstabsZahl = Val(tmpArr(0))
                        If tmpArr.GetUpperBound(0) = 1 Then
                            pMassstabsZahlAlias = Val(tmpArr(1))
                        End If
                        Me.Key = pMassstabsZahl
                        Me.DataStringLines.Add(LineStr)
                        ' Validity rests only on the scale number; the alias is never checked.
                        pIsValid = pMassstabsZahl > 0
                    End If
                End If
            End Sub

            <Category("EnvSettingItem")>
            Public ReadOnly Property MassstabsZahl As Integer
                Get
                    Return pMassstabsZahl
                End Get
            End Property

            <Category("EnvSettingItem")>
            Public ReadOnly Property MassstabsZahlAlias As Integer
                Get
                    Return pMassstabsZahlAlias
                End Get
            End Property


        End Class

    End Class 'EnvSettingsFileItem_MASSSTABTAB
#End Region

#Region "Type PUNKTSYMBOLTABELLE"

    ''' <summary>
    ''' Type representing PUNKTSYMBOLTABELLE
    ''' </summary>
    Partial Public Class EnvSettingsFileItem_PUNKTSYMBOLTAB
        Inherits EnvSettingFileItem

        ''' <summary>
        ''' Returned by FileType and passed to every Item as its calling type for messages.
        ''' </summary>
        Private pFileType As String = "PUNKTSYMBOLTABELLE"

#Region "Overrides"

        Public Sub New(ByVal EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property


        ''' <summary>
        ''' Read one datafile, return success as boolean
        ''' </summary>
        ''' <param name="refresh"></param>
        ''' <returns></returns>
        Public Overrides Function getContentFromFile(ByVal refresh As Boolean) As Boolean
            Dim aRet As Boolean = False
            If Me.isValid = True Then
                ' Same caching rule as the scale table: only refresh = True or missing content
                ' causes a reread.
                If refresh = True OrElse Me.pContentItems Is Nothing Then
                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)
                    Dim fileContent As String = My.Computer.FileSystem.ReadAllText(Me.FileNameAbsolute).Replace(ControlChars.Cr, "")
                    Dim TextLines() As String = fileContent.Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    ' Leading comment lines are skipped. The first other line must start with
                    ' VALIS, and its trimmed text (e.g. VALIS4.1.1, the only version Item parses)
                    ' is passed to every record.
                    Dim i As Integer = 0
                    While i < TextLines.Count AndAlso TextLines(i).StartsWith("#")
                        i += 1
                    End While
                    If i < TextLines.Count AndAlso TextLines(i).StartsWith("VALIS") Then
                        pValisVersion = TextLines(i).Trim
                        i += 1
                        While i < TextLines.Count
                            Try
                                ' Item reads as many lines as its record needs, starting at i, and
                                ' reports how many it consumed in pLinesRead.
                                Dim NewItem As New EnvSettingsFileItem_PUNKTSYMBOLTAB.Item(TextLines, i, pValisVersion, pFileType)
                                If NewItem IsNot Nothing AndAlso NewItem.IsValid = True Then
                                    ' The key combines code and scale code, so the same code may
                                    ' appear once per scale; a true duplicate is reported and the
                                    ' first record kept.
                                    If pContentItems.ContainsKey(NewItem.KeyAsStr) Then
                                        TORTERIOMessaging.MessageAdd2("Doppelter Code '" & NewItem.KeyAsStr & "' in Typ: '" & Me.FileType & "' in Datei:  " & Me.FileNameRelative)
                                    Else
                                        pContentItems.Add(NewItem.KeyAsStr, NewItem)
                                    End If

                                    ' A valid record is skipped as a whole. After an invalid one
                                    ' only a single line is skipped, so any tab-indented lines
                                    ' that follow are each tried as a record start, rejected, and
                                    ' passed over one by one.
                                    i += NewItem.pLinesRead
                                Else
                                    i += 1
                                End If
                            Catch ex As Exception
                                TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & Me.FileType & "', Datei: " & Me.FileNameRelative & ControlChars.NewLine & Me.FileNameAbsolute & ".", ex)
                                ' Any exception escaping Item stops parsing; records read before
                                ' it stay in the dictionary.
                                Exit While
                            End Try
                        End While
                    Else
                        TORTERIOMessaging.MessageAdd2("Keine gültige Datei vom Typ '" & Me.FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & Me.FileNameRelative & ControlChars.NewLine & Me.FileNameAbsolute)
                        ' Marks the whole table invalid, so later calls return False at once
                        ' without rereading, even with refresh.
                        Me.isValid = False
                    End If
                End If
                aRet = (Me.pContentItems IsNot Nothing AndAlso Me.pContentItems.Count > 0)
            End If
            Return aRet
        End Function


        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            Dim RetVal As Boolean = False

            ' Case-insensitive extension check plus existence check, as for the scale table.
            If FullFileName.ToUpper.EndsWith(".PSYM") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    RetVal = True
                End If
            End If
            Return RetVal
        End Function
#End Region

        Partial Public Class Item
            Inherits EnvSettingsFileItem_SubItem

            'MTABLK1 4	M622K-----		

            Private pCode As String = ""
            ''' <summary>
            ''' Scale code from the record's second line with quotes removed; it is also appended
            ''' upper-cased to the key, so one code can have separate records per scale.
            ''' </summary>
            Private pScaleCode As String = ""
            ''' <summary>
            ''' Number from the record's third line, read with Val; it is stored but takes no part
            ''' in the key.
            ''' </summary>
            Private pLineNumber As Integer = 0
            ''' <summary>
            ''' Symbol parts parsed from the remaining indented lines; a record needs at least one
            ''' of them to be valid.
            ''' </summary>
            Private pLines As New List(Of ValisLine)

            Friend Sub New(ByRef TextLines() As String, ByVal StartIndex As Integer, ByVal ValisVersion As String, ByVal CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)

                ' tmp counts the lines consumed from StartIndex and ends up in pLinesRead, which
                ' the reader uses to jump to the next record.
                Dim tmp As Integer = 0
                Try
                    ' Only VALIS4.1.1 is parsed; any other version is reported and no lines are
                    ' consumed.
                    Select Case ValisVersion.ToUpper
                        Case "VALIS4.1.1"
                            ' Starts valid, and each failed step below clears the flag; the final
                            ' check still requires parts and a key.
                            pIsValid = True
                            '---------------------------
                            'HauptzeilenStrList lesen
                            Dim LineStr As String = TextLines(StartIndex)
                            ' A record must begin at a non-blank, non-comment line without a
                            ' leading tab; otherwise nothing is read and the final check fails for
                            ' lack of parts.
                            If String.IsNullOrWhiteSpace(LineStr) = False AndAlso LineStr.StartsWith("#") = False AndAlso LineStr.StartsWith(ControlChars.Tab) = False Then

                                Dim MainLineOK As Boolean = True

                                If MainLineOK = True Then
                                    ' LineStr "A101"
                                    Dim tmpArr() As String = LineStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                    If tmpArr.GetUpperBound(0) >= 0 Then
                                        Dim tmpVal As String = tmpArr(0).Trim
                                        ' A trailing ^ is dropped from the code, so A101^ becomes
                                        ' A101.
                                        If tmpVal.EndsWith("^") = True Then
                                            tmpVal = Left(tmpVal, tmpVal.Length - 1)
                                        End If
                                        pCode = tmpVal 'Constant code/key, no further parameters here
                                        Key = pCode
                                        Me.DataStringLines.Add(LineStr)
                                    Else
                                        MainLineOK = False
                                        Me.pIsValid = False
                                    End If
                                    tmp += 1
                                End If

                                'MainLine 2: Skale
                                If MainLineOK = True Then
                                    ' LineStr "  "0.03""
                                    Dim LineStr2 As String = TextLines(StartIndex + tmp)

                                    ' The scale line must be tab-indented with exactly one field.
                                    ' Quotes are removed, and the key becomes code|SCALE, e.g.
                                    ' A101|0.03 for code A101 and scale "0.03", given that
                                    ' KeyAsStr returns the code just set.
                                    If String.IsNullOrWhiteSpace(LineStr2) = False AndAlso LineStr2.StartsWith("#") = False AndAlso LineStr2.StartsWith(ControlChars.Tab) = True Then
                                        Dim tmpArr() As String = LineStr2.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        If tmpArr.GetUpperBound(0) = 0 Then
                                            pScaleCode = tmpArr(0).Replace("""", "")
                                            Key = KeyAsStr & "|" & pScaleCode.ToUpper
                                            Me.DataStringLines.Add(LineStr2)
                                        Else
                                            MainLineOK = False
                                            Me.pIsValid = False
                                        End If
                                    Else
                                        MainLineOK = False
                                        Me.pIsValid = False
                                    End If
                                    ' The counter moves on even when this line failed its check,
                                    ' so pLinesRead includes the rejected line.
                                    tmp += 1
                                End If

                                'MainLine 3: 

                                If MainLineOK = True Then
                                    'LuineStr3:    "   0  "
                                    Dim LineStr3 As String = TextLines(StartIndex + tmp)

                                    If String.IsNullOrWhiteSpace(LineStr3) = False AndAlso LineStr3.StartsWith("#") = False AndAlso LineStr3.StartsWith(ControlChars.Tab) = True Then
                                        Dim tmpArr() As String = LineStr3.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        If tmpArr.GetUpperBound(0) = 0 Then
                                            ' Val gives a Double that is rounded to Integer on
                                            ' assignment; non-numeric text gives 0 and still
                                            ' passes.
                                            pLineNumber = Val(tmpArr(0))
                                            Me.DataStringLines.Add(LineStr3)
                                        Else
                                            MainLineOK = False
                                            Me.pIsValid = False
                                        End If
                                    Else
                                        MainLineOK = False
                                        Me.pIsValid = False
                                    End If
                                    tmp += 1
                                End If


                                'Subelements, 
                                If MainLineOK = True Then
                                    '   A111	0.07				
                                    '   A111	Pkt.Sym.Ausr.positiv	5.00
                                    '	A111	ERSTE%INT1%ZAHLER%INT2%	3.00	2
                                    'Parse subelements

                                    While TextLines.GetUpperBound(0) > StartIndex + tmp
                                        ' Parts continue while lines are tab-indented. The first
                                        ' blank, comment or unindented line ends the record
                                        ' without being counted, so the reader starts the next
                                        ' record exactly there.
                                        Dim tmpLine As String = TextLines(StartIndex + tmp)
                                        If String.IsNullOrWhiteSpace(tmpLine) = False AndAlso tmpLine.StartsWith("#") = False AndAlso tmpLine.StartsWith(ControlChars.Tab) = True Then
                                            ' A ValisLine may span several lines and reports how
                                            ' many it used; invalid parts are dropped, but their
                                            ' lines are still counted so parsing does not stall.
                                            Dim tmpItem As New ValisLine(TextLines, StartIndex + tmp, ValisVersion)
                                            If tmpItem IsNot Nothing Then
                                                If tmpItem.pIsValid = True Then
                                                    pLines.Add(tmpItem)
                                                End If
                                                tmp += tmpItem.pLinesRead
                                            Else
                                                Exit While
                                            End If
                                        Else
                                            'ignore
                                            Exit While
                                        End If
                                        ' Only each part's first line is kept for display, and
                                        ' [...] marks any further lines it consumed.
                                        Me.DataStringLines.Add(tmpLine & " [...]")
                                    End While
                                End If



                            End If

                            ' Final rule: the record is valid only if no step failed, at least one
                            ' part was parsed and the key is not blank.
                            pIsValid = pIsValid AndAlso pLines IsNot Nothing AndAlso pLines.Count > 0 AndAlso Not String.IsNullOrWhiteSpace(Me.KeyAsStr)

                        Case Else
                            TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'")
                    End Select
                Catch ex As Exception
                    ' Any exception, including reading past the end of TextLines when a record is
                    ' cut short, invalidates only this record; the lines counted so far are still
                    ' reported.
                    TORTERIOMessaging.MessageAdd2("Error importing  " & pParentTypeStr & " Line " & StartIndex.ToString)
                    pIsValid = False
                End Try
                ' The reader advances by this count only for valid records; an invalid one moves
                ' it by a single line.
                pLinesRead = tmp
            End Sub

            <Category("EnvSettingItem")>
            Public ReadOnly Property Code As String
                Get
                    Return pCode
                End Get
            End Property
            <Category("EnvSettingItem")>
            Public ReadOnly Property ScaleCode As String
                Get
                    Return pScaleCode
                End Get
            End Property


            ''' <summary>
            ''' Places this record's symbol as a block reference at a GIS point. The block
            ''' definition is fetched for the requested scale, then inserted at the point's position
            ''' and rotation on the database's current layer, scaled from ScaleCodeStr. The result
            ''' holds the new reference id, or is Nothing when the definition or the insertion
            ''' fails.
            ''' </summary>
            Public Function createCadEnt(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByRef GisGeomItem As vGisPoint, ByVal ScaleCodeStr As String) As ObjectIdCollection
                Dim Ret As New ObjectIdCollection

                Dim blockID As ObjectId = getSymbAsBlockDef(AcadDocDB, TrAct, ScaleCodeStr)

                If blockID.IsValid = True AndAlso blockID.IsErased = False Then
                    Dim bName As String = getBlockName(KeyAsStr)
                    ' The current layer of the database is used, not a layer from the symbol
                    ' definition.
                    Dim LayID As ObjectId = AcadDocDB.Clayer
                    Dim InsPt As BlockReference = GisGeomItem.getGisBaseEnt(TrAct, OpenMode.ForRead)
                    ' BlockId of the point's reference is its owning block table record, so the
                    ' symbol goes into the same space as the point; it is opened ForWrite so the
                    ' new reference can be appended.
                    Dim Ziel As BlockTableRecord = TrAct.GetObject(InsPt.BlockId, OpenMode.ForWrite)
                    Dim tmpScale As Scale3d = getScaleFromScaleCodeStr(ScaleCodeStr)

                    Dim insid As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, Ziel, bName, InsPt.Position, LayID, tmpScale, InsPt.Rotation, True)
                    If insid.IsValid = True AndAlso insid.IsErased = False Then
                        Ret.Add(insid)
                    Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error inserting block '" & bName & "' for Point Code '" & pCode & "'.")
                    End If
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error: Blockdefinition could not be created for Key '" & KeyAsStr & "'")
                End If
                ' An empty collection is disposed and Nothing returned, so callers must test for
                ' Nothing rather than for Count = 0.
                If Ret IsNot Nothing AndAlso Ret.Count = 0 Then Ret.Dispose() : Ret = Nothing
                Return Ret
            End Function

        End Class

    End Class 'EnvSettingsFileItem_PUNKTSYMBOLTAB
#End Region


#End Region

#End Region

Partial Public Class EnvSettingsFileItem_LINIENTAB
    Inherits EnvSettingFileItem

    Partial Public Class Item
        Inherits EnvSettingsFileItem_SubItem

        Partial Public Class subItemLine

            ''' <summary>
            ''' Draws one line part along BaseGeom and returns the ids of the curves made, or
            ''' Nothing; only mode CONT is handled, in two variants chosen by the base line code.
            ''' </summary>
            Public Function createCadEnt(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByRef Space As BlockTableRecord, ByRef BaseGeom As Curve, ByVal DBBreite As Double, ByVal LayID As ObjectId) As ObjectIdCollection
                Dim Ret As New ObjectIdCollection

                ' A second minimum width is only reported and has no effect on the geometry.
                If pWidthMin2 > 0 Then
                    TORTERIOMessaging.MessageAdd2("Values currently not supported:  WidthMin2")
                End If


                'Casevariablen
                Select Case pMode.ToUpper
                    Case "CONT"
                        '1 Process GrundLinie,Create nested Element, copy
                        Dim GLDef As EnvSettingsFileItem_GRUNDLINIENTAB.Item = getGRUNDLINIENDEF(pGLCode)
                        ' When pGLCode names a valid base line definition, that definition draws
                        ' its own curves along BaseGeom and each one is offset and coloured here;
                        ' only when no valid definition exists is DURCH tried.
                        If GLDef IsNot Nothing AndAlso GLDef.IsValid = True Then
                            Dim DefReturn As ObjectIdCollection = GLDef.createCadEnt(AcadDocDB, TrAct, Space, BaseGeom, LayID)
                            If DefReturn IsNot Nothing Then
                                For Each id As ObjectId In DefReturn
                                    Dim tmpID As ObjectId = CType(id, ObjectId)
                                    ' Opened ForWrite because it may be swapped, erased or
                                    ' recoloured below.
                                    Dim tmpCurve As Curve = TrAct.GetObject(tmpID, OpenMode.ForWrite)

                                    'Offset Curve first
                                    If DBBreite <> 0 Then
                                        Debug.Print("X")
                                        ' The offset starts at DBBreite, is capped at pWidthMin1
                                        ' when that is smaller, and is replaced by pWidthRel when
                                        ' that is non-zero. For example, DBBreite 2.0 with
                                        ' pWidthMin1 0.5 gives 0.5, and pWidthRel 1.2 gives 1.2 in
                                        ' either case.
                                        Dim OffsetDist As Double = DBBreite
                                        If pWidthMin1 < OffsetDist Then OffsetDist = pWidthMin1 'If there is no second offset, it will enlarge the DirectedBuildingWidth in DGMLisp
                                        If pWidthRel <> 0 Then OffsetDist = pWidthRel

                                        ' The curve is flattened onto a default-constructed Plane
                                        ' before offsetting, and the temporary projection is
                                        ' disposed once its offset exists.
                                        Dim ProjCurve As Curve = tmpCurve.GetOrthoProjectedCurve(New Plane)
                                        Dim OffsetCol As DBObjectCollection = ProjCurve.GetOffsetCurves(OffsetDist)
                                        ProjCurve.Dispose()
                                        ' Exactly one offset curve is accepted; zero or several
                                        ' results are disposed and reported, and the unoffset
                                        ' curve is still coloured and returned.
                                        If OffsetCol IsNot Nothing AndAlso OffsetCol.Count >= 1 AndAlso OffsetCol.Count <= 1 Then
                                            Dim newcurve As Curve = CType(OffsetCol(0), Curve)
                                            If LayID.IsValid = True Then
                                                newcurve.LayerId = LayID
                                            End If
                                            Dim tmpid2 As ObjectId = Space.AppendEntity(newcurve)
                                            TrAct.AddNewlyCreatedDBObject(newcurve, True)

                                            ' SwapIdWith gives the new curve the original's
                                            ' ObjectId, swapping xdata and extension dictionary
                                            ' too, so tmpID added to the result now refers to the
                                            ' offset curve; the old object, holding the new id, is
                                            ' then erased.
                                            tmpCurve.SwapIdWith(tmpid2, True, True)
                                            tmpCurve.Erase()
                                            tmpCurve.Dispose()

                                            tmpCurve = Nothing
                                            tmpCurve = newcurve
                                        Else
                                            If OffsetCol IsNot Nothing Then
                                                For Each obj As DBObject In OffsetCol
                                                    obj.Dispose()
                                                Next
                                            End If
                                            TORTERIOMessaging.MessageAdd2("Offset Polyline failed, returned 0 or more than 1 item, not supported yet")
                                        End If
                                    End If


                                    ' A negative index leaves the colour as created; otherwise it
                                    ' is looked up in the colour table, and an unknown index is
                                    ' only reported.
                                    If pColorIndex >= 0 Then
                                        Dim col As EnvSettingsFileItem_FARBENTAB.Item = getFARBE(pColorIndex)
                                        If col IsNot Nothing Then
                                            tmpCurve.Color = col.getAsCadColor
                                        Else
                                            TORTERIOMessaging.MessageAdd2("Colorvalue not found in definitions '" & pColorIndex & "'.")
                                        End If
                                    End If
                                    Ret.Add(tmpID)
                                Next
                            End If
                        ElseIf pGLCode.ToUpper = "DURCH" Then
                            'Implicit
                            Dim RetCurve As Curve = Nothing
                            ' This variant offsets only for a positive DBBreite, unlike the
                            ' non-zero test above, and it offsets BaseGeom directly without
                            ' flattening it first.
                            If DBBreite > 0 Then
                                Dim OffsetDist As Double = DBBreite
                                If pWidthMin1 < OffsetDist Then OffsetDist = pWidthMin1 'If there is no second offset, it will enlarge the DirectedBuildingWidth in DGMLisp
                                If pWidthRel <> 0 Then OffsetDist = pWidthRel
                                Dim OffsetCol As DBObjectCollection = Nothing
                                If OffsetDist <> 0 Then
                                    OffsetCol = BaseGeom.GetOffsetCurves(OffsetDist)
                                Else
                                    ' A zero offset distance falls back to a clone of BaseGeom
                                    ' passed through clearGisBaseEED, handled like a single offset
                                    ' result.
                                    OffsetCol = New DBObjectCollection
                                    Dim tmpClone As Curve = CType(BaseGeom.Clone, Curve)
                                    HMapValis2.HMapValis_GisObjBase.clearGisBaseEED(TrAct, tmpClone)
                                    OffsetCol.Add(tmpClone)
                                End If
                                If OffsetCol IsNot Nothing AndAlso OffsetCol.Count >= 1 AndAlso OffsetCol.Count <= 1 Then
                                    Dim newcurve As Curve = CType(OffsetCol(0), Curve)
                                    If LayID.IsValid = True Then
                                        newcurve.LayerId = LayID
                                    End If
                                    Space.AppendEntity(newcurve)
                                    TrAct.AddNewlyCreatedDBObject(newcurve, True)
                                    RetCurve = newcurve
                                Else
                                    TORTERIOMessaging.MessageAdd2("Offset Polyline failed, returned 0 or more than 1 item, not supported yet")
                                End If

                            Else
                                ' Without a width, BaseGeom is cloned rather than reused, so the
                                ' source curve stays untouched and the copy gets its own id when
                                ' appended.
                                Dim tmp As Curve = CType(BaseGeom.Clone, Curve)
                                HMapValis2.HMapValis_GisObjBase.clearGisBaseEED(TrAct, tmp)

                                If LayID.IsValid = True Then
                                    tmp.LayerId = LayID
                                End If
                                Space.AppendEntity(tmp)
                                TrAct.AddNewlyCreatedDBObject(tmp, True)
                                RetCurve = tmp
                            End If

                            If RetCurve IsNot Nothing Then

                                If pColorIndex >= 0 Then
                                    Dim col As EnvSettingsFileItem_FARBENTAB.Item = getFARBE(pColorIndex)
                                    If col IsNot Nothing Then
                                        RetCurve.Color = col.getAsCadColor
                                    Else
                                        TORTERIOMessaging.MessageAdd2("Colorvalue not found in definitions '" & pColorIndex & "'.")
                                    End If
                                End If

                                ' The id is read after appending, so it belongs to the new curve
                                ' in Space.
                                Ret.Add(RetCurve.ObjectId)
                            Else
                                TORTERIOMessaging.MessageAdd2("ResultCurve invalid (after offset).")
                            End If

                        Else
                            TORTERIOMessaging.MessageAdd2("Grundliniencode not found/not supported: '" & pGLCode & "'")
                        End If

                    Case Else
                        TORTERIOMessaging.MessageAdd2("Mode not supported: '" & pMode & "'")
                End Select
                ' An empty result becomes Nothing, as in the other createCadEnt methods.
                If Ret IsNot Nothing AndAlso Ret.Count = 0 Then Ret.Dispose() : Ret = Nothing
                Return Ret
            End Function
        End Class

        ''' <summary>
        ''' One symbol part of a line definition: a reference number, the code of a symbol line to
        ''' draw, and the PLineGen mode passed on to that symbol line.
        ''' </summary>
        Public Class subItemSymb

            Private pLineRef As Integer = 0

            Private pCodeSymbLine As String = ""

            ''' <summary>
            ''' Stays SEP for VALIS4.1.1 lines, which have no third field.
            ''' </summary>
            Private pPlineGen As String = "SEP" 'SEP / CONT
            Friend pIsValid As Boolean = False

            ''' <summary>
            ''' Accepts only non-blank, non-comment, tab-indented lines; anything else, or a wrong
            ''' field count, leaves pIsValid False without any message.
            ''' </summary>
            Public Sub New(ByVal LineStr As String, ByVal ValisVersion As String, ByVal CallingTypeStr As String)

                If String.IsNullOrWhiteSpace(LineStr) = False AndAlso LineStr.StartsWith("#") = False AndAlso LineStr.StartsWith(ControlChars.Tab) = True Then

                    '   A111	0.07				,.x..x.,.x..x.,.x..x.,.x..x.,
                    Dim MainLineOK As Boolean = True

                    Dim tmpArr() As String = LineStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries) 'TabCharacter

                    ' The version is compared exactly as given, without upper-casing, so it must
                    ' match the header text character for character.
                    Select Case ValisVersion
                        Case "VALIS4.1.1"
                            ' VALIS4.1.1 expects exactly two tab fields, e.g. 6<TAB>A111.
                            If tmpArr.GetUpperBound(0) = 1 Then
                                'Reference
                                pLineRef = CInt(Val(tmpArr(0))) 'kann auch als TEXT im GB kommen: "6.5"
                                pCodeSymbLine = tmpArr(1).Trim
                                pIsValid = MainLineOK AndAlso Not String.IsNullOrEmpty(pCodeSymbLine)
                            Else
                                'error

                            End If
                        Case "VALIS4.2.1"
                            ' VALIS4.2.1 adds a third field, the PLineGen mode, e.g.
                            ' 6<TAB>A111<TAB>CONT.
                            If tmpArr.GetUpperBound(0) = 2 Then
                                'Reference
                                pLineRef = CInt(Val(tmpArr(0))) 'kann auch als TEXT im GB kommen: "6.5"
                                pCodeSymbLine = tmpArr(1).Trim
                                pPlineGen = tmpArr(2).Trim
                                pIsValid = MainLineOK AndAlso Not String.IsNullOrEmpty(pCodeSymbLine)
                            Else
                                'error

                            End If
                        Case Else
                            TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'")
                    End Select
                End If
            End Sub
            <Category("EnvSettingItemSub"), Description("Linie auf die sich die Symbollinie bezieht")>
            Public ReadOnly Property LineRef() As Integer
                Get
                    Return pLineRef
                End Get
            End Property

            <Category("EnvSettingItemSub"), Description("Code der Symbollinie")>
            Public ReadOnly Property CodeSymbLine As String
                Get
                    Return pCodeSymbLine
                End Get
            End Property

            <Category("EnvSettingItemSub"), Description("Stützpunkt ignorieren oder berücksichtigen bei Aufteilung (CONT oder SEP)")>
            Public ReadOnly Property PLineGen As String
                Get
                    Return pPlineGen
                End Get
            End Property

            ''' <summary>
            ''' Looks up the symbol line definition by code and lets it place symbols along BaseGeom
            ''' using this part's PLineGen; the result is Nothing when the code is unknown or
            ''' nothing was drawn.
            ''' </summary>
            Public Function createCadEnt(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord, ByRef BaseGeom As Curve, ByVal LayID As ObjectId) As ObjectIdCollection
                Dim Ret As New ObjectIdCollection
                Dim SymblinDef As EnvSettingsFileItem_SYMBLINIENTAB.Item = getSYMBOLLINIEN(pCodeSymbLine)
                If SymblinDef IsNot Nothing Then
                    Ret = SymblinDef.createCadEnt(AcadDocDB, TrAct, BaseGeom, pPlineGen, LayID)
                Else
                    TORTERIOMessaging.MessageAdd2("Liniensymbol-Code not found: '" & pCodeSymbLine & "'")
                End If

                If Ret IsNot Nothing AndAlso Ret.Count = 0 Then Ret.Dispose() : Ret = Nothing
                Return Ret
            End Function

        End Class

    End Class

    ''' <summary>
    ''' Property grid converter that offers line type names as a fixed drop-down list.
    ''' </summary>
    Public Class LinienTypenStrListConverter
        Inherits StringConverter
        Friend Shared pTypes As Collection = Nothing

        ''' <summary>
        ''' Returning True restricts the property to the listed names, so free text typed in the
        ''' grid is not accepted.
        ''' </summary>
        Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
            Return New StandardValuesCollection(getValueCollection)
        End Function

        ''' <summary>
        ''' Names are fetched from getLinientypNames on every request, so changes in what it returns
        ''' show up the next time the list opens.
        ''' </summary>
        Private Function getValueCollection() As List(Of String)
            Return getLinientypNames()
        End Function


    End Class

End Class

End Class
