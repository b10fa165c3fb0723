' The maker's drawing helpers (TORTERIO.TORTERIOAcadConn.TORTERIOAcTools), written from the
' plug-in's calls: objects by id or handle, spaces, layers, block definitions and references with
' their attributes, draw order and highlighting. Selections and prompts are in
' TORTERIOAcTools.Select.vb, geometry in TORTERIOAcTools.Geometry.vb.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports MsgTypes = TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes

Namespace TORTERIO.TORTERIOAcadConn

    Partial Public Module TORTERIOAcTools

        ''' <summary>
        ''' Every message of the module goes through this wrapper. Without a type it is reported as
        ''' an error; callers below pass Debug for failures expected in normal use and Warning for
        ''' missing names.
        ''' </summary>
        Private Sub Msg(Text As String, ex As Exception, Optional MsgType As MsgTypes = MsgTypes.Err)
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2(Text, ex, MsgType)
        End Sub

#Region "Objects"
        ''' <summary>Opens an object in the transaction; Nothing for a null, erased or foreign id.</summary>
        Public Function getObjectByObjectID(TrAct As Transaction, ObjID As ObjectId, Optional Mode As OpenMode = OpenMode.ForRead) As DBObject
            ' These checks answer the common cases without an exception: a null id, an id not
            ' bound to a database, and an erased object all give Nothing. Any other failure of
            ' GetObject is caught and logged only at Debug level, so callers just test the result
            ' for Nothing.
            If ObjID.IsNull OrElse Not ObjID.IsValid OrElse ObjID.IsErased Then Return Nothing
            Try
                ' The third argument False keeps erased objects closed, which matches the IsErased
                ' test above.
                Return TrAct.GetObject(ObjID, Mode, False)
            Catch ex As Exception
                Msg("Objekt nicht lesbar (" & ObjID.ToString & ")", ex, MsgTypes.Debug)
                Return Nothing
            End Try
        End Function

        Public Function getEntityByObjectID(TrAct As Transaction, ObjID As ObjectId, Optional Mode As OpenMode = OpenMode.ForRead) As Entity
            ' An id of a non-entity object, such as a layer record, yields Nothing here just as a
            ' missing object does.
            Return TryCast(getObjectByObjectID(TrAct, ObjID, Mode), Entity)
        End Function

        ''' <summary>Handle as hex string or as number.</summary>
        Private Function toHandle(HandleValue As Object) As Handle
            ' A string is read as hexadecimal, the form handles are shown in, so "1A" gives handle
            ' 26. Surrounding blanks are trimmed first.
            If TypeOf HandleValue Is String Then
                Return New Handle(Convert.ToInt64(CStr(HandleValue).Trim, 16))
            End If
            ' Any other value is taken as the handle's number itself, so the integer 26 and the
            ' string "1A" name the same object.
            Return New Handle(Convert.ToInt64(HandleValue))
        End Function

        Public Function getObjectIDByHandle(Db As Database, HandleValue As Object) As ObjectId
            Try
                ' With createIfNotFound False, an unknown handle throws, and so does a badly
                ' formed string. Both end here as ObjectId.Null, which getObjectByObjectID then
                ' turns into Nothing.
                Return Db.GetObjectId(False, toHandle(HandleValue), 0)
            Catch ex As Exception
                Return ObjectId.Null
            End Try
        End Function

        Public Function getObjectByHandle(TrAct As Transaction, Db As Database, HandleValue As Object, Optional Mode As OpenMode = OpenMode.ForRead) As DBObject
            Return getObjectByObjectID(TrAct, getObjectIDByHandle(Db, HandleValue), Mode)
        End Function
#End Region

#Region "Spaces, tables"
        Public Function getModelSpaceID(Db As Database) As ObjectId
            ' Opens and commits its own transaction, so it can be called without one; the id stays
            ' valid after the transaction ends.
            Using tr As Transaction = Db.TransactionManager.StartTransaction()
                Dim bt As BlockTable = CType(tr.GetObject(Db.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim id As ObjectId = bt(BlockTableRecord.ModelSpace)
                tr.Commit()
                Return id
            End Using
        End Function

        Public Function getModelSpace(TrAct As Transaction, Db As Database, Optional Mode As OpenMode = OpenMode.ForRead) As BlockTableRecord
            ' The block table is only read. Mode applies to the model space record alone, so
            ' callers that append entities ask for ForWrite.
            Dim bt As BlockTable = CType(TrAct.GetObject(Db.BlockTableId, OpenMode.ForRead), BlockTable)
            Return CType(TrAct.GetObject(bt(BlockTableRecord.ModelSpace), Mode), BlockTableRecord)
        End Function

        ''' <summary>The not erased record of a symbol table by name (any case); Null if none.</summary>
        Private Function findRecordId(TrAct As Transaction, TableId As ObjectId, Name As String) As ObjectId
            ' An empty or Nothing name gives Null without opening the table.
            If String.IsNullOrEmpty(Name) Then Return ObjectId.Null
            Dim tbl As SymbolTable = CType(TrAct.GetObject(TableId, OpenMode.ForRead), SymbolTable)
            ' A linear scan is used instead of the table's indexer so that the name compares in
            ' any case and erased records, which can still sit in the table, are passed over. The
            ' first live match wins.
            For Each id As ObjectId In tbl
                If id.IsErased Then Continue For
                Dim rec As SymbolTableRecord = CType(TrAct.GetObject(id, OpenMode.ForRead), SymbolTableRecord)
                If String.Equals(rec.Name, Name, StringComparison.OrdinalIgnoreCase) Then Return id
            Next
            Return ObjectId.Null
        End Function

        Public Function getBlockDef(TrAct As Transaction, Db As Database, BlockName As String, Optional Mode As OpenMode = OpenMode.ForRead) As BlockTableRecord
            Dim id As ObjectId = findRecordId(TrAct, Db.BlockTableId, BlockName)
            ' A missing block gives Nothing rather than an exception.
            If id.IsNull Then Return Nothing
            Return CType(TrAct.GetObject(id, Mode), BlockTableRecord)
        End Function

        Public Function BlockExistsInDocument(TrAct As Transaction, Doc As Document, BlockName As String) As Boolean
            ' The name is reduced first, so "C:\Symbols\Pump.dwg", "Pump.dwg" and "pump" all test
            ' for the same block.
            Return Not findRecordId(TrAct, Doc.Database.BlockTableId, DWGNameToBlockName(BlockName)).IsNull
        End Function

        Public Function getLayerDef(TrAct As Transaction, Db As Database, LayerName As String, Optional Mode As OpenMode = OpenMode.ForRead) As LayerTableRecord
            Dim id As ObjectId = findRecordId(TrAct, Db.LayerTableId, LayerName)
            If id.IsNull Then Return Nothing
            Return CType(TrAct.GetObject(id, Mode), LayerTableRecord)
        End Function

        ''' <summary>Sorted names of the drawing's layers that match Filter (wildcards; Nothing = all).</summary>
        Public Function getLayerNameList(Filter As String, Db As Database) As Collection
            ' A Nothing database skips the scan and returns an empty collection.
            Dim names As New List(Of String)
            If Db IsNot Nothing Then
                Using tr As Transaction = Db.TransactionManager.StartTransaction()
                    Dim lt As LayerTable = CType(tr.GetObject(Db.LayerTableId, OpenMode.ForRead), LayerTable)
                    For Each id As ObjectId In lt
                        If id.IsErased Then Continue For
                        Dim ltr As LayerTableRecord = CType(tr.GetObject(id, OpenMode.ForRead), LayerTableRecord)
                        ' An empty filter takes every layer; otherwise WildMatch decides for each
                        ' name.
                        If String.IsNullOrEmpty(Filter) OrElse WildMatch(ltr.Name, Filter) Then names.Add(ltr.Name)
                    Next
                    tr.Commit()
                End Using
            End If
            ' The names are sorted in any case once the transaction is closed. The result is a VB
            ' Collection, so its items are numbered from 1.
            names.Sort(StringComparer.OrdinalIgnoreCase)
            Dim res As New Collection
            For Each n As String In names
                res.Add(n)
            Next
            Return res
        End Function

        ''' <summary>
        ''' Case-insensitive match against a comma separated list of patterns (* ? #, as the host's
        ''' selection filters); a leading ~ negates a pattern.
        ''' </summary>
        Friend Function WildMatch(Value As String, Patterns As String) As Boolean
            ' Nothing means no filter and matches anything. An empty string, by contrast, holds no
            ' patterns and gives False.
            If Patterns Is Nothing Then Return True
            ' Patterns are alternatives, and the first one that accepts the value ends with True.
            ' A negated pattern accepts every value it does not match, so "A*,~B*" accepts "A1"
            ' and "C1" but not "B1".
            For Each pat As String In Patterns.Split(","c)
                Dim p As String = pat.Trim
                If p.Length = 0 Then Continue For
                Dim neg As Boolean = p.StartsWith("~")
                If neg Then p = p.Substring(1)
                ' Both sides are upper-cased so that VB's Like matches in any case, whatever
                ' Option Compare is set to. A Nothing value is tested as "". Like also understands
                ' [..] character lists.
                Dim m As Boolean = (If(Value, "").ToUpperInvariant Like p.ToUpperInvariant)
                If m Xor neg Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Finds the layer or creates it with colour (ACI), lineweight (hundredths of mm, -1 =
        ''' default), transparency (percent), linetype ("" = continuous), plot flag and on/off
        ''' state. An existing layer keeps its settings unless UpdateExisting is not 0.
        ''' </summary>
        Public Function createLayer(TrAct As Transaction, Db As Database, LayerName As String, ColorIndex As Short,
                                    Optional LineWeightValue As Integer = -1, Optional TransparencyPercent As Double = 0,
                                    Optional LineTypeName As String = "", Optional Plottable As Boolean = True,
                                    Optional LayerOn As Boolean = True, Optional UpdateExisting As Short = 0) As ObjectId
            Try
                ' A blank name gives Null before anything is opened. Outer blanks are trimmed for
                ' both the lookup and the new record's name.
                If String.IsNullOrWhiteSpace(LayerName) Then Return ObjectId.Null
                Dim id As ObjectId = findRecordId(TrAct, Db.LayerTableId, LayerName.Trim)
                Dim ltr As LayerTableRecord
                If id.IsNull Then
                    ' The layer table is opened for write only when a new record is needed. The
                    ' record is added to the table and registered with the transaction before its
                    ' properties are set below.
                    Dim lt As LayerTable = CType(TrAct.GetObject(Db.LayerTableId, OpenMode.ForWrite), LayerTable)
                    ltr = New LayerTableRecord
                    ltr.Name = LayerName.Trim
                    id = lt.Add(ltr)
                    TrAct.AddNewlyCreatedDBObject(ltr, True)
                ElseIf UpdateExisting <> 0 Then
                    ltr = CType(TrAct.GetObject(id, OpenMode.ForWrite), LayerTableRecord)
                Else
                    ' An existing layer is returned untouched when UpdateExisting is 0, so by
                    ' default the other arguments only reach new layers.
                    Return id
                End If
                ' From here on ltr is either the new record or the existing one opened for write.
                ' The colour is always set; the other values only where the argument asks for a
                ' change.
                ltr.Color = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByAci, ColorIndex)
                ' The value is cast straight to the LineWeight enumeration, whose members are in
                ' hundredths of a millimetre, so 25 gives 0.25 mm. Any negative value keeps what
                ' the record has.
                If LineWeightValue >= 0 Then ltr.LineWeight = CType(LineWeightValue, LineWeight)
                If TransparencyPercent > 0 Then
                    ' The percentage becomes an alpha in which 255 is opaque, capped at 90 %. For
                    ' 50 %, 255 * 0.5 = 127.5 rounds to 128; 95 % is cut to 90 %, giving 25.5,
                    ' which rounds to 26. Zero or less leaves the transparency as it is.
                    ltr.Transparency = New Teigha.Colors.Transparency(CByte(Math.Round(255 * (1 - Math.Min(TransparencyPercent, 90) / 100.0))))
                End If
                If Not String.IsNullOrWhiteSpace(LineTypeName) Then
                    Dim ltId As ObjectId = findRecordId(TrAct, Db.LinetypeTableId, LineTypeName.Trim)
                    ' A linetype not loaded in the drawing only brings a warning. The layer keeps
                    ' its current linetype and is still returned.
                    If ltId.IsNull Then
                        Msg("Linientyp '" & LineTypeName & "' in der Zeichnung nicht vorhanden, Layer '" & LayerName & "' erhält Continuous", Nothing, MsgTypes.Warning)
                    Else
                        ltr.LinetypeObjectId = ltId
                    End If
                End If
                ltr.IsPlottable = Plottable
                ' The plot flag and on/off state are always written, so updating an existing layer
                ' also switches it on unless LayerOn is False.
                ltr.IsOff = Not LayerOn
                Return id
            Catch ex As Exception
                ' Any failure is reported as an error and gives Null; the transaction stays with
                ' the caller.
                Msg("Layer '" & LayerName & "' konnte nicht erstellt werden", ex)
                Return ObjectId.Null
            End Try
        End Function
#End Region

#Region "Block definitions"
        ''' <summary>Block name of a symbol file name: without folder and .dwg.</summary>
        Friend Function DWGNameToBlockName(FullName As String) As String
            ' Nothing becomes "", so the result is never Nothing.
            Dim res As String = If(FullName, "").Trim
            ' Both separators are accepted, so "sym/Valve.DXF" and "sym\Valve.DXF" both reduce to
            ' "Valve"; the four characters removed are the dot and extension.
            Dim cut As Integer = Math.Max(res.LastIndexOf("\"c), res.LastIndexOf("/"c))
            If cut >= 0 Then res = res.Substring(cut + 1)
            ' Only the three drawing extensions are stripped; "Valve.txt" stays as it is.
            If isDrawingFileName(res) Then res = res.Substring(0, res.Length - 4)
            Return res
        End Function

        ''' <summary>True for a drawing, template or DXF file name (.dwg, .dwt, .dxf).</summary>
        Private Function isDrawingFileName(Name As String) As Boolean
            Dim ext As String = Name.ToUpperInvariant
            Return ext.EndsWith(".DWG") OrElse ext.EndsWith(".DWT") OrElse ext.EndsWith(".DXF")
        End Function

        ''' <summary>The existing file whose name equals FileName in Folder or its subfolders, compared in any case.</summary>
        Private Function findFileInFolder(Folder As String, FileName As String) As String
            If String.IsNullOrWhiteSpace(Folder) Then Return Nothing
            Try
                Dim dir As String = Folder.Trim
                ' A missing folder gives Nothing quietly. Only an exception, such as a folder that
                ' can't be listed, is logged at Debug level.
                If Not IO.Directory.Exists(dir) Then Return Nothing
                Dim direct As String = IO.Path.Combine(dir, FileName)
                ' The direct path is tried first, then every subfolder is listed. The first name
                ' equal in any case wins, in the order the file system returns the entries.
                If IO.File.Exists(direct) Then Return direct
                For Each f As String In IO.Directory.GetFiles(dir, "*", IO.SearchOption.AllDirectories)
                    If String.Equals(IO.Path.GetFileName(f), FileName, StringComparison.OrdinalIgnoreCase) Then Return f
                Next
            Catch ex As Exception
                Msg("Ordner '" & Folder & "' nicht lesbar", ex, MsgTypes.Debug)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Resolves a block name to what BlockRefInsert takes: the symbol file (name.dwg) found in
        ''' the first of the folders that holds it, else the name itself when the drawing already
        ''' has the block, else "" (reported when ReportMissing).
        ''' </summary>
        Public Function BlockNameToFullName(TrAct As Transaction, Doc As Document, BlockName As String, SearchPaths As String(), Optional ReportMissing As Boolean = False) As String
            If String.IsNullOrWhiteSpace(BlockName) Then Return ""
            Dim name As String = BlockName.Trim
            ' A name with a path that exists is passed through unchanged, before any folder
            ' search.
            If (name.Contains("\") OrElse name.Contains("/")) AndAlso IO.File.Exists(name) Then Return name
            Dim bkName As String = DWGNameToBlockName(name)
            If SearchPaths IsNot Nothing Then
                For Each folder As String In SearchPaths
                    ' Folders are tried in the given order, and the first one that holds name.dwg
                    ' (any case, subfolders included) decides. A symbol file thus wins over a
                    ' block of the same name already in the drawing.
                    Dim f As String = findFileInFolder(folder, bkName & ".dwg")
                    If f IsNot Nothing Then Return f
                Next
            End If
            ' The drawing is asked only when no file was found. The bare name is returned so that
            ' BlockRefInsert uses the definition in place: "Pump", found in no folder but defined
            ' in the drawing, gives "Pump".
            If Doc IsNot Nothing AndAlso BlockExistsInDocument(TrAct, Doc, bkName) Then Return bkName
            If ReportMissing Then
                Msg("Block '" & bkName & "' weder in der Zeichnung noch in den Symbolordnern (" & If(SearchPaths Is Nothing, "", String.Join("; ", SearchPaths)) & ") gefunden", Nothing, MsgTypes.Warning)
            End If
            Return ""
        End Function

        ''' <summary>
        ''' The existing file whose path equals FileName in any letter case ("\" read as the system's
        ''' separator), as the host's file system (Windows) finds it; else FileName as given.
        ''' </summary>
        Private Function fileAnyCase(FileName As String) As String
            ' An exact path needs no search, so the common case costs one test.
            If IO.File.Exists(FileName) Then Return FileName
            Dim sep As Char = IO.Path.DirectorySeparatorChar
            Dim cur As String = Nothing
            Try
                ' The full path is split at separators. The first part is the root ("C:" on
                ' Windows, "" for a path starting with "/"), and the separator is added back to
                ' it.
                For Each part As String In IO.Path.GetFullPath(FileName.Replace("\"c, sep)).Split(sep)
                    If cur Is Nothing Then cur = part & sep : Continue For
                    ' Empty parts from doubled or trailing separators are skipped.
                    If part.Length = 0 Then Continue For
                    Dim nxt As String = IO.Path.Combine(cur, part)
                    If Not IO.File.Exists(nxt) AndAlso Not IO.Directory.Exists(nxt) Then
                        ' When the exact name is missing, the entries of the current folder are
                        ' listed and the first equal in any case is taken. This way
                        ' "c:\SYM\pump.dwg" can resolve to "C:\Sym\Pump.DWG" step by step.
                        nxt = IO.Directory.EnumerateFileSystemEntries(cur).FirstOrDefault(Function(e) String.Equals(IO.Path.GetFileName(e), part, StringComparison.OrdinalIgnoreCase))
                    End If
                    ' A part with no match at any level ends the walk, and the caller gets the
                    ' name back unchanged; an exception does the same.
                    If nxt Is Nothing Then Return FileName
                    cur = nxt
                Next
            Catch ex As Exception
                Return FileName
            End Try
            ' The walk can end on a folder, so the result is checked once more as a file.
            Return If(IO.File.Exists(cur), cur, FileName)
        End Function

        ''' <summary>The block definition for FullName, loaded from its symbol file when the drawing lacks it or FullName is a drawing file.</summary>
        Private Function getOrLoadBlockDef(TrAct As Transaction, Db As Database, FullName As String, MsgType As MsgTypes) As ObjectId
            Dim bkName As String = DWGNameToBlockName(FullName)
            Dim id As ObjectId = findRecordId(TrAct, Db.BlockTableId, bkName)
            ' An existing definition is reused unless FullName names a drawing file that exists.
            ' Such a path always reads the file again, so a symbol file found by
            ' BlockNameToFullName takes effect even when the block is already in the drawing.
            If Not id.IsNull AndAlso Not (isDrawingFileName(FullName.Trim) AndAlso IO.File.Exists(fileAnyCase(FullName.Trim))) Then Return id
            Dim file As String = FullName.Trim
            ' A bare block name is tried as name.dwg, which resolves against the current directory
            ' when it carries no path.
            If Not isDrawingFileName(file) Then file &= ".dwg"
            file = fileAnyCase(file)
            If Not IO.File.Exists(file) Then
                ' The missing file is reported with the caller's MsgType, so callers can make this
                ' a warning rather than an error.
                Msg("Block '" & bkName & "' nicht in der Zeichnung und Symboldatei '" & file & "' nicht gefunden", Nothing, MsgType)
                Return ObjectId.Null
            End If
            ' The source drawing is read into a database without a document of its own.
            ' CloseInput(True) finishes the reading before the Using disposes the database.
            Using srcDb As New Database(False, True)
                srcDb.ReadDwgFile(file, FileOpenMode.OpenForReadAndAllShare, True, "")
                srcDb.CloseInput(True)
                ' The whole source drawing becomes a block definition named bkName in Db, and that
                ' id is what BlockRefInsert uses.
                Return Db.Insert(bkName, srcDb, True)
            End Using
        End Function

        ''' <summary>
        ''' Inserts a block reference into Space. The definition comes from the drawing or, if it
        ''' isn't there yet, from the symbol file FullName. LayerId is a layer, or an entity whose
        ''' layer is taken. With WithAttributes the references get the attributes of the
        ''' definition. Returns the new id or Null (reported with MsgType).
        ''' </summary>
        Public Function BlockRefInsert(TrAct As Transaction, Space As BlockTableRecord, FullName As String, InsPoint As Point3d, LayerId As ObjectId,
                                       Scale As Scale3d, Optional Rotation As Double = 0, Optional WithAttributes As Boolean = True, Optional MsgType As MsgTypes = MsgTypes.Err) As ObjectId
            Try
                ' The target database is taken from Space, so Space must already belong to a
                ' drawing.
                Dim db As Database = Space.Database
                Dim btrId As ObjectId = getOrLoadBlockDef(TrAct, db, FullName, MsgType)
                If btrId.IsNull Then Return ObjectId.Null
                Dim btr As BlockTableRecord = CType(TrAct.GetObject(btrId, OpenMode.ForRead), BlockTableRecord)

                ' SetDatabaseDefaults gives the reference the drawing's current layer, colour and
                ' similar settings; scale, rotation and the chosen layer then override them.
                Dim br As New BlockReference(InsPoint, btrId)
                br.SetDatabaseDefaults(db)
                br.ScaleFactors = Scale
                br.Rotation = Rotation
                Dim layId As ObjectId = layerOf(TrAct, LayerId)
                ' When layerOf finds no layer, the reference stays on the current layer.
                If Not layId.IsNull Then br.LayerId = layId
                ' Space may come in opened for read, so it is upgraded here only when needed.
                If Not Space.IsWriteEnabled Then Space.UpgradeOpen()
                Dim newId As ObjectId = Space.AppendEntity(br)
                TrAct.AddNewlyCreatedDBObject(br, True)

                ' Attributes are built after the reference has its scale and rotation and sits in
                ' the space, because BlockTransform carries those values into each attribute's
                ' placement.
                If WithAttributes AndAlso btr.HasAttributeDefinitions Then
                    For Each entId As ObjectId In btr
                        Dim ad As AttributeDefinition = TryCast(TrAct.GetObject(entId, OpenMode.ForRead), AttributeDefinition)
                        ' Constant definitions are skipped: they show from the definition and get
                        ' no reference of their own.
                        If ad Is Nothing OrElse ad.Constant Then Continue For
                        Dim ar As New AttributeReference
                        ar.SetAttributeFromBlock(ad, br.BlockTransform)
                        ' The definition's default text is copied as the starting value.
                        ar.TextString = ad.TextString
                        ' Definitions drawn on layer 0 follow the reference onto the chosen layer;
                        ' those on any other layer keep it.
                        If Not layId.IsNull AndAlso ad.LayerId = db.LayerZero Then ar.LayerId = layId
                        br.AttributeCollection.AppendAttribute(ar)
                        TrAct.AddNewlyCreatedDBObject(ar, True)
                    Next
                End If
                Return newId
            Catch ex As Exception
                ' Any failure, including a symbol file that can't be read, is reported with
                ' MsgType and gives Null.
                Msg("Block '" & FullName & "' konnte nicht eingefügt werden", ex, MsgType)
                Return ObjectId.Null
            End Try
        End Function

        Public Function BlockRefInsert(TrAct As Transaction, Space As BlockTableRecord, FullName As String, InsPoint As Point3d, LayerId As ObjectId,
                                       Scale As Double, Optional Rotation As Double = 0, Optional WithAttributes As Boolean = True, Optional MsgType As MsgTypes = MsgTypes.Err) As ObjectId
            ' A single number becomes a uniform scale, 2 giving (2, 2, 2).
            Return BlockRefInsert(TrAct, Space, FullName, InsPoint, LayerId, New Scale3d(Scale), Rotation, WithAttributes, MsgType)
        End Function

        Public Function BlockRefInsert(TrAct As Transaction, Doc As Document, Space As BlockTableRecord, FullName As String, InsPoint As Point3d, LayerId As ObjectId,
                                       Scale As Scale3d, Rotation As Double, Optional WithAttributes As Boolean = True, Optional MsgType As MsgTypes = MsgTypes.Err) As ObjectId
            ' With no space given, the model space is opened for write in the same transaction; a
            ' given Space is used as it comes.
            If Space Is Nothing Then Space = getModelSpace(TrAct, Doc.Database, OpenMode.ForWrite)
            Return BlockRefInsert(TrAct, Space, FullName, InsPoint, LayerId, Scale, Rotation, WithAttributes, MsgType)
        End Function

        Public Function BlockRefInsert(TrAct As Transaction, Doc As Document, Space As BlockTableRecord, FullName As String, InsPoint As Point3d, LayerId As ObjectId,
                                       Scale As Double, Optional Rotation As Double = 0, Optional WithAttributes As Boolean = True, Optional MsgType As MsgTypes = MsgTypes.Err) As ObjectId
            Return BlockRefInsert(TrAct, Doc, Space, FullName, InsPoint, LayerId, New Scale3d(Scale), Rotation, WithAttributes, MsgType)
        End Function

        ''' <summary>The layer for LayerId: the layer itself, or the layer of an entity (also an erased one).</summary>
        Private Function layerOf(TrAct As Transaction, LayerId As ObjectId) As ObjectId
            ' An id not bound to a database gives Null without opening anything.
            If LayerId.IsNull OrElse Not LayerId.IsValid Then Return ObjectId.Null
            ' Erased objects are opened too, so the layer of an entity that was already erased can
            ' still serve as the model.
            Dim obj As DBObject = TrAct.GetObject(LayerId, OpenMode.ForRead, True)
            If TypeOf obj Is LayerTableRecord Then Return LayerId
            If TypeOf obj Is Entity Then Return CType(obj, Entity).LayerId
            ' Any other object type gives Null, and the reference then stays on the current layer.
            Return ObjectId.Null
        End Function
#End Region

#Region "Block references"
        ''' <summary>The block's name; EffectiveName gives the dynamic block's own name for its anonymous copies.</summary>
        Public Function getBlockName(TrAct As Transaction, BlRef As BlockReference, Optional EffectiveName As Boolean = True) As String
            If BlRef Is Nothing Then Return ""
            ' Without EffectiveName, or for a plain block, the name is that of the definition the
            ' reference points at.
            Dim id As ObjectId = BlRef.BlockTableRecord
            If EffectiveName AndAlso BlRef.IsDynamicBlock Then id = BlRef.DynamicBlockTableRecord
            Return CType(TrAct.GetObject(id, OpenMode.ForRead), BlockTableRecord).Name
        End Function

        Private Sub ensureWrite(obj As DBObject)
            ' Callers can hand in objects opened either way; the upgrade happens only for those
            ' opened for read.
            If Not obj.IsWriteEnabled Then obj.UpgradeOpen()
        End Sub

        ''' <summary>Moves the reference (and its attributes) so that its insertion point is NewPos.</summary>
        Public Sub BlockRefMove(TrAct As Transaction, BlRef As BlockReference, NewPos As Point3d)
            ensureWrite(BlRef)
            ' The displacement is the vector from the current insertion point, so moving from
            ' (10,0,0) to (15,5,0) shifts everything by (5,5,0).
            BlRef.TransformBy(Matrix3d.Displacement(BlRef.Position.GetVectorTo(NewPos)))
        End Sub

        ''' <summary>Sets the insertion point and shifts each attribute by the same vector, without a transformation.</summary>
        Public Sub BlockRefMove_noMatrix(TrAct As Transaction, BlRef As BlockReference, NewPos As Point3d)
            ensureWrite(BlRef)
            Dim v As Vector3d = BlRef.Position.GetVectorTo(NewPos)
            ' Setting Position alone moves only the reference, so each attribute is shifted by the
            ' same vector below.
            BlRef.Position = NewPos
            For Each attId As ObjectId In BlRef.AttributeCollection
                ' Erased attributes are skipped, as opening them here would fail.
                If attId.IsErased Then Continue For
                Dim ar As AttributeReference = CType(TrAct.GetObject(attId, OpenMode.ForWrite), AttributeReference)
                Dim isLeft As Boolean = isBaseLeft(ar)
                ar.Position = ar.Position + v
                ' Left-base attributes are placed by Position alone. All others are placed by
                ' their alignment point, which must move with them.
                If Not isLeft Then ar.AlignmentPoint = ar.AlignmentPoint + v
            Next
        End Sub

        ''' <summary>Turns the reference (with its attributes) about its insertion point to the angle Rotation.</summary>
        Public Sub BlockRefRotation(TrAct As Transaction, BlRef As BlockReference, Rotation As Double)
            ensureWrite(BlRef)
            Dim normal As Vector3d = BlRef.Normal
            ' The angle is absolute. The reference turns by the difference to its current angle,
            ' in radians, about its insertion point and around its own normal, so going from 0.5
            ' to 1.5 turns it by 1.0.
            BlRef.TransformBy(Matrix3d.Rotation(Rotation - BlRef.Rotation, normal, BlRef.Position))
        End Sub

        ''' <summary>Scales the reference (with its attributes) about its insertion point to the uniform factor Scale.</summary>
        Public Function BlockRefScale(TrAct As Transaction, BlRef As BlockReference, Scale As Double) As Boolean
            Try
                ' Only the X factor is read and the result is taken as the uniform target. Y and Z
                ' are multiplied by the same factor, so a non-uniform reference keeps its ratios.
                Dim cur As Double = BlRef.ScaleFactors.X
                ' A target of zero or less, or a zero X factor, gives False without any change.
                If Scale <= 0 OrElse cur = 0 Then Return False
                ensureWrite(BlRef)
                ' Dividing by the absolute X lets a mirrored reference keep its sign: X = -2 and
                ' Scale 5 give a factor of 2.5, and X becomes -5.
                BlRef.TransformBy(Matrix3d.Scaling(Scale / Math.Abs(cur), BlRef.Position))
                Return True
            Catch ex As Exception
                ' A failed transform is reported and gives False rather than throwing.
                Msg("Block konnte nicht skaliert werden", ex)
                Return False
            End Try
        End Function

        ''' <summary>Sets a dynamic block property (by name, any case) of the reference.</summary>
        Public Sub BlockRefSetDynamicPropValue(BlRef As BlockReference, PropName As String, Value As Double, Optional ReportMissing As Boolean = True)
            If BlRef.IsDynamicBlock Then
                ' The first writable property with the name, in any case, takes the value.
                ' Read-only ones are passed over, so a name that exists only as read-only ends as
                ' missing.
                For Each prop As DynamicBlockReferenceProperty In BlRef.DynamicBlockReferencePropertyCollection
                    If String.Equals(prop.PropertyName, PropName, StringComparison.OrdinalIgnoreCase) AndAlso Not prop.ReadOnly Then
                        prop.Value = Value
                        Return
                    End If
                Next
            End If
            ' Reached for a non-dynamic reference or when no writable property matched; the
            ' warning is optional so callers can probe.
            If ReportMissing Then Msg("Dynamische Eigenschaft '" & PropName & "' am Block nicht vorhanden", Nothing, MsgTypes.Warning)
        End Sub
#End Region

#Region "Attributes"
        Private Function attRefs(TrAct As Transaction, AttColl As AttributeCollection, Mode As OpenMode) As IEnumerable(Of AttributeReference)
            ' The list is filled at once, so callers can walk it more than once and change the
            ' attributes while walking.
            Dim res As New List(Of AttributeReference)
            If AttColl Is Nothing Then Return res
            For Each id As ObjectId In AttColl
                ' Erased ids are skipped, so positions count live attributes only.
                If id.IsErased Then Continue For
                res.Add(CType(TrAct.GetObject(id, Mode), AttributeReference))
            Next
            Return res
        End Function

        ''' <summary>An attribute of the reference by tag (any case) or by its position (0-based).</summary>
        Public Function BlockRefGetAttRef(TrAct As Transaction, BlRefId As ObjectId, TagOrIndex As Object, Optional Mode As OpenMode = OpenMode.ForRead) As AttributeReference
            ' The reference is opened only for read; Mode concerns the attributes returned.
            Dim br As BlockReference = TryCast(getObjectByObjectID(TrAct, BlRefId, OpenMode.ForRead), BlockReference)
            If br Is Nothing OrElse TagOrIndex Is Nothing Then Return Nothing
            Dim list As List(Of AttributeReference) = attRefs(TrAct, br.AttributeCollection, Mode).ToList
            ' A string is always a tag, even "1". Any other value is converted to an index, so 1
            ' gives the second live attribute in collection order.
            If TypeOf TagOrIndex Is String Then
                Return list.FirstOrDefault(Function(a) String.Equals(a.Tag, CStr(TagOrIndex), StringComparison.OrdinalIgnoreCase))
            End If
            Dim idx As Integer = CInt(TagOrIndex)
            ' An index out of range gives Nothing rather than an exception.
            If idx < 0 OrElse idx >= list.Count Then Return Nothing
            Return list(idx)
        End Function

        ''' <summary>The first attribute whose tag matches the pattern (wildcards, any case).</summary>
        Public Function BlockRefGetAttRefLike(TrAct As Transaction, AttColl As AttributeCollection, TagPattern As String, Optional Mode As OpenMode = OpenMode.ForRead) As AttributeReference
            ' The pattern is a VB Like pattern and both sides are upper-cased, so "POS*" finds a
            ' tag "pos_nr". The first match in collection order is returned.
            Return attRefs(TrAct, AttColl, Mode).FirstOrDefault(Function(a) a.Tag.ToUpperInvariant Like TagPattern.ToUpperInvariant)
        End Function

        ''' <summary>Text of the attribute with the tag (any case); "" when there is none.</summary>
        Public Function BlockRefGetAttValue(TrAct As Transaction, AttColl As AttributeCollection, Tag As String) As String
            ' When several attributes share a tag, the first one in the collection gives the
            ' value.
            Dim ar As AttributeReference = attRefs(TrAct, AttColl, OpenMode.ForRead).FirstOrDefault(Function(a) String.Equals(a.Tag, Tag, StringComparison.OrdinalIgnoreCase))
            If ar Is Nothing Then Return ""
            Return ar.TextString
        End Function

        ''' <summary>
        ''' Sets the text of the attribute with the tag (with UseLike: of every attribute whose tag
        ''' matches the pattern). True when one was set; a missing tag is reported with ReportMissing.
        ''' </summary>
        Public Function BlockRefSetAttValue(TrAct As Transaction, AttColl As AttributeCollection, Tag As String, Value As String,
                                            Optional UseLike As Boolean = False, Optional ReportMissing As Boolean = False) As Boolean
            Dim done As Boolean = False
            ' Attributes are opened for read, and only those that match are upgraded for writing.
            For Each ar As AttributeReference In attRefs(TrAct, AttColl, OpenMode.ForRead)
                Dim hit As Boolean = If(UseLike, ar.Tag.ToUpperInvariant Like Tag.ToUpperInvariant, String.Equals(ar.Tag, Tag, StringComparison.OrdinalIgnoreCase))
                If Not hit Then Continue For
                ensureWrite(ar)
                ' Nothing is written as an empty text.
                ar.TextString = If(Value, "")
                ' A single-line attribute not placed by Position alone needs AdjustAlignment after
                ' a new text, so its Position follows the alignment point again. Multi-line
                ' attributes are left out.
                If Not ar.IsMTextAttribute AndAlso Not isBaseLeft(ar) Then ar.AdjustAlignment(ar.Database)
                done = True
                ' Without UseLike the first match ends the loop; with it, every matching tag is
                ' set.
                If Not UseLike Then Exit For
            Next
            If Not done AndAlso ReportMissing Then Msg("Attribut '" & Tag & "' nicht vorhanden", Nothing, MsgTypes.Warning)
            Return done
        End Function

        ''' <summary>The attribute definition with the tag in the definition of the reference BlRefId.</summary>
        Public Function BlockRefGetAttDef(TrAct As Transaction, BlRefId As ObjectId, Tag As String, Optional Mode As OpenMode = OpenMode.ForRead) As AttributeDefinition
            Dim br As BlockReference = TryCast(getObjectByObjectID(TrAct, BlRefId, OpenMode.ForRead), BlockReference)
            If br Is Nothing Then Return Nothing
            ' The definition is that of the dynamic block itself, not of its anonymous copy, so
            ' the tag is looked up where the attribute definitions were drawn.
            Dim defId As ObjectId = If(br.IsDynamicBlock, br.DynamicBlockTableRecord, br.BlockTableRecord)
            Dim btr As BlockTableRecord = CType(TrAct.GetObject(defId, OpenMode.ForRead), BlockTableRecord)
            For Each id As ObjectId In btr
                Dim ad As AttributeDefinition = TryCast(TrAct.GetObject(id, OpenMode.ForRead), AttributeDefinition)
                If ad IsNot Nothing AndAlso String.Equals(ad.Tag, Tag, StringComparison.OrdinalIgnoreCase) Then
                    ' ForWrite upgrades the definition after it was found for read. Changing it
                    ' alters the definition, not the attributes already in references.
                    If Mode = OpenMode.ForWrite Then ad.UpgradeOpen()
                    Return ad
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>True for a text aligned left on its base line (placed by Position alone).</summary>
        Private Function isBaseLeft(Txt As DBText) As Boolean
            ' Only left alignment on the base line counts; any other horizontal or vertical mode
            ' places the text by AlignmentPoint.
            Return Txt.HorizontalMode = TextHorizontalMode.TextLeft AndAlso Txt.VerticalMode = TextVerticalMode.TextBase
        End Function

        ''' <summary>The point that places a text: the insertion point when left aligned, else the alignment point.</summary>
        Public Function getTextPositionPoint2(Txt As DBText) As Point3d
            If isBaseLeft(Txt) Then Return Txt.Position
            Return Txt.AlignmentPoint
        End Function

        Public Function getTextPositionPoint(AttRef As AttributeReference) As Point3d
            ' AttributeReference derives from DBText, so the same rule applies.
            Return getTextPositionPoint2(AttRef)
        End Function

        ''' <summary>Places a text or attribute at Pnt, by the point its alignment uses.</summary>
        Public Sub setPositionPoint(Txt As DBText, Pnt As Point3d)
            ensureWrite(Txt)
            If isBaseLeft(Txt) Then
                Txt.Position = Pnt
            Else
                Txt.AlignmentPoint = Pnt
                ' AdjustAlignment recomputes Position from the new alignment point. It needs the
                ' database, so a text not yet in a drawing keeps its old Position here.
                If Txt.Database IsNot Nothing Then Txt.AdjustAlignment(Txt.Database)
            End If
        End Sub

        Public Function getTextStyleID(AttRef As AttributeReference) As ObjectId
            Return AttRef.TextStyleId
        End Function
#End Region

#Region "Display"
        ''' <summary>Highlights the entity (HighlightParameters = False takes the highlight away).</summary>
        Public Sub setObjectHighlight(Ent As Entity, Optional HighlightParameters As Boolean = True)
            If Ent Is Nothing Then Return
            ' Highlighting only changes the display, not the object's data.
            If HighlightParameters Then Ent.Highlight() Else Ent.Unhighlight()
        End Sub

        Public Sub setObjectHighlight(TrAct As Transaction, ObjID As ObjectId, Optional HighlightParameters As Boolean = True)
            ' An id that is not an entity, or that can't be opened, ends quietly in the Nothing
            ' test of the other overload.
            setObjectHighlight(getEntityByObjectID(TrAct, ObjID, OpenMode.ForRead), HighlightParameters)
        End Sub

        ''' <summary>Moves one entity to the top (MoveToTop) or the bottom of its space's draw order.</summary>
        Public Sub setObjectDrawOrder(Doc As Document, EntityId As ObjectId, MoveToTop As Boolean, Optional LockDocument As Boolean = True, Optional MoveToBottom As Boolean = False)
            Dim ids As New ObjectIdCollection From {EntityId}
            Using tr As Transaction = Doc.Database.TransactionManager.StartTransaction()
                ' A short transaction only reads the owner, which is the space whose draw order is
                ' changed.
                Dim ent As Entity = CType(tr.GetObject(EntityId, OpenMode.ForRead), Entity)
                Dim ownerId As ObjectId = ent.OwnerId
                tr.Commit()
                ' The flags are arranged so that MoveToTop alone decides. True sends the entity to
                ' the top, because the other overload checks MoveToTop first; False sends it to
                ' the bottom whatever MoveToBottom says.
                setObjectDrawOrder(Doc, ownerId, ids, MoveToBottom OrElse Not MoveToTop, MoveToTop, LockDocument)
            End Using
        End Sub

        ''' <summary>Moves entities of the space SpaceId to the top (MoveToTop) or else the bottom (MoveToBottom) of its
        ''' draw order; the caller that makes symbols visible ("Sichtbarkeit herstellen") passes (False, True).</summary>
        Public Sub setObjectDrawOrder(Doc As Document, SpaceId As ObjectId, EntityIds As ObjectIdCollection, MoveToBottom As Boolean, MoveToTop As Boolean, Optional LockDocument As Boolean = True)
            ' An empty list, or neither flag set, returns before the document is locked.
            If EntityIds Is Nothing OrElse EntityIds.Count = 0 OrElse Not (MoveToTop OrElse MoveToBottom) Then Return
            ' By default a lock is taken for callers outside a command; callers that already hold
            ' one pass False.
            Dim lck As DocumentLock = If(LockDocument, Doc.LockDocument(), Nothing)
            Try
                Using tr As Transaction = Doc.Database.TransactionManager.StartTransaction()
                    Dim space As BlockTableRecord = CType(tr.GetObject(SpaceId, OpenMode.ForRead), BlockTableRecord)
                    Dim dot As DrawOrderTable = CType(tr.GetObject(space.DrawOrderTableId, OpenMode.ForWrite), DrawOrderTable)
                    ' MoveToTop wins when both flags are set.
                    If MoveToTop Then dot.MoveToTop(EntityIds) Else dot.MoveToBottom(EntityIds)
                    tr.Commit()
                End Using
            Finally
                ' The lock is released in Finally, so an exception in the transaction never leaves
                ' the drawing locked.
                If lck IsNot Nothing Then lck.Dispose()
            End Try
        End Sub
#End Region

#Region "Diverse"
        ''' <summary>Lets the user pick an entity and lists its extended data on the command line.</summary>
        Public Sub TORTERIO_XDList(Doc As Document)
            Dim ed As Editor = Doc.Editor
            Dim res As PromptEntityResult = ed.GetEntity(vbLf & "Objekt für XData-Liste wählen: ")
            ' A cancelled or failed pick ends without output.
            If res.Status <> PromptStatus.OK Then Return
            Using tr As Transaction = Doc.Database.TransactionManager.StartTransaction()
                Dim obj As DBObject = tr.GetObject(res.ObjectId, OpenMode.ForRead)
                ed.WriteMessage(vbLf & obj.GetType.Name & " Handle " & obj.Handle.ToString)
                ' XData returns the extended data of all applications on the object; Nothing means
                ' there is none.
                Dim rb As ResultBuffer = obj.XData
                If rb Is Nothing Then
                    ed.WriteMessage(vbLf & "  keine XData")
                Else
                    For Each tv As TypedValue In rb
                        ' Each value is printed as a pair of group code and value, such as "(1000
                        ' . text)"; a Nothing value prints as empty.
                        ed.WriteMessage(vbLf & "  (" & tv.TypeCode.ToString & " . " & If(tv.Value, "").ToString & ")")
                    Next
                End If
                ' Commit only ends the read transaction; nothing was changed.
                tr.Commit()
            End Using
            ed.WriteMessage(vbLf)
        End Sub

#End Region

    End Module

End Namespace
