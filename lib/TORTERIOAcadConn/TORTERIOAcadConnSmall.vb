' The maker's smaller drawing helpers of TORTERIO.TORTERIOAcadConn, written from the plug-in's
' calls: curve segmentation, the drawing query, layouts, block definition update, Lisp calls,
' readable texts, selection by area, previews, polyline offset, the rectangle jig and the raster
' terrain model settings.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports MsgTypes = TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes

Namespace TORTERIO.TORTERIOAcadConn

    ''' <summary>Curves as point lists, arcs divided into short chords.</summary>
    Public Class TORTERIOCurveSegmented

        ''' <summary>
        ''' Hands the database curve to the shared helper unchanged. The 2D overload below divides
        ''' boundary geometry by the same scheme.
        ''' </summary>
        Public Shared Function CurveToPoints_SegArcsOnly(Crv As Curve, SegDist As Double, Optional Tolerance As Double = 0) As Point3dCollection
            Return TORTERIOAcTools.CurveToPoints_SegArcsOnly(Crv, SegDist, Tolerance)
        End Function

        ''' <summary>A 2D boundary curve (hatch loops) as points: line segments by their ends, other curves divided.</summary>
        Public Shared Function CurveToPoints_SegArcsOnly(Crv As Curve2d, SegDist As Double, Optional Tolerance As Double = 0) As Point3dCollection
            Dim res As New Point3dCollection
            ' A straight segment needs no dividing, so only its two end points are returned,
            ' lifted to Z = 0.
            If TypeOf Crv Is LineSegment2d Then
                Dim ls As LineSegment2d = CType(Crv, LineSegment2d)
                res.Add(New Point3d(ls.StartPoint.X, ls.StartPoint.Y, 0))
                res.Add(New Point3d(ls.EndPoint.X, ls.EndPoint.Y, 0))
                Return res
            End If
            ' The whole parameter interval of the curve is used, so the first and the last point
            ' are the curve's own ends.
            Dim iv As Interval = Crv.GetInterval
            Dim lo As Double = iv.LowerBound, hi As Double = iv.UpperBound
            Dim len As Double = Crv.GetLength(lo, hi)
            Dim p0 As Point2d = Crv.EvaluatePoint(lo), pm As Point2d = Crv.EvaluatePoint((lo + hi) / 2), p1 As Point2d = Crv.EvaluatePoint(hi)
            ' The shared helper picks the segment count from the length, the wanted chord length,
            ' the tolerance and the start, middle and end points lifted to Z = 0. This way 2D
            ' boundary curves follow the same dividing rule as drawing curves.
            Dim n As Integer = TORTERIOAcTools.segmentCount(len, SegDist, Tolerance, New Point3d(p0.X, p0.Y, 0), New Point3d(pm.X, pm.Y, 0), New Point3d(p1.X, p1.Y, 0))
            ' Gives n + 1 points at evenly spaced parameters, both ends included. For example, n =
            ' 4 on the interval 0..π gives the parameters 0, π/4, π/2, 3π/4 and π.
            For k As Integer = 0 To n
                Dim p As Point2d = Crv.EvaluatePoint(lo + (hi - lo) * k / n)
                res.Add(New Point3d(p.X, p.Y, 0))
            Next
            Return res
        End Function

        ''' <summary>
        ''' Thin pass-through to the shared helper. ByDistance decides whether Value is read as a
        ''' distance by the helper.
        ''' </summary>
        Public Shared Function CurveToPoints(TrAct As Transaction, CurveId As ObjectId, Value As Double, Optional ByDistance As Boolean = False) As Point3dCollection
            Return TORTERIOAcTools.CurveToPoints(TrAct, CurveId, Value, ByDistance, False)
        End Function

    End Class

    ''' <summary>
    ''' Drawing query: lists the selected (or all) objects by type and layer on the command line
    ''' and returns how many were queried.
    ''' </summary>
    Public Class TORTERIODwgQuery

        ''' <summary>
        ''' Number of entities counted by the last showDialog call. It is reset at the start of each
        ''' call and by myFinalize.
        ''' </summary>
        Private pLastCount As Integer

        Public Function showDialog(Doc As Document, LayerFilter As String, ObjectTypes As String, SelectManually As Boolean,
                                   ListHandles As Boolean, ListXData As Boolean, ModelSpaceOnly As Boolean) As Integer
            Dim ed As Editor = Doc.Editor
            ' The helper builds the selection from the type list, the layer filter and the
            ' model-space flag. It either asks the user or takes the matching objects directly.
            Dim sel As SelectionSet = TORTERIOAcTools.getSelectionSet_ByObjectType(ed, ObjectTypes, LayerFilter, ModelSpaceOnly, SelectManually, vbLf & "Objekte für Abfrage wählen: ")
            ' The count is reset before the Nothing check, so a call that gets no selection set
            ' reports 0 rather than the previous count.
            pLastCount = 0
            If sel Is Nothing Then Return 0
            ' Groups are keyed "TypeName / Layer" and compared without regard to case, so layers
            ' that differ only in case share one line. The SortedDictionary prints the groups in
            ' alphabetical order.
            Dim groups As New SortedDictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            Using tr As Transaction = Doc.Database.TransactionManager.StartTransaction()
                For Each id As ObjectId In sel.GetObjectIds
                    ' Ids that open as non-entity objects are skipped and are neither grouped nor
                    ' counted.
                    Dim ent As Entity = TryCast(tr.GetObject(id, OpenMode.ForRead), Entity)
                    If ent Is Nothing Then Continue For
                    ' The key uses the .NET class name. For example, a line on layer 0 gives the
                    ' key "Line / 0".
                    Dim key As String = ent.GetType.Name & " / " & ent.Layer
                    ' The first occurrence of a key starts from 0, so it is stored as 1.
                    groups(key) = If(groups.ContainsKey(key), groups(key), 0) + 1
                    ' Handle lines are written while iterating, so they appear before the summary
                    ' block.
                    If ListHandles Then ed.WriteMessage(vbLf & "  " & ent.Handle.ToString & "  " & key)
                    If ListXData AndAlso ent.XData IsNot Nothing Then
                        For Each tv As TypedValue In ent.XData
                            ' Each XData item is written as (code . value). A null value is
                            ' written as empty text.
                            ed.WriteMessage(vbLf & "    (" & tv.TypeCode.ToString & " . " & If(tv.Value, "").ToString & ")")
                        Next
                    End If
                    pLastCount += 1
                Next
                tr.Commit()
            End Using
            ' The summary is written after the transaction is closed. Each count is right-aligned
            ' to six characters, e.g. "    12  Line / 0".
            For Each kv In groups
                ed.WriteMessage(vbLf & kv.Value.ToString.PadLeft(6) & "  " & kv.Key)
            Next
            Return pLastCount
        End Function

        ''' <summary>
        ''' Clears the stored count, which is the only state this class keeps.
        ''' </summary>
        Public Sub myFinalize()
            pLastCount = 0
        End Sub

    End Class

    ''' <summary>Paper space layouts.</summary>
    Public Class TORTERIOAcLayout

        ''' <summary>
        ''' LayoutManager.Current works on the host's working database, so Db is swapped in while
        ''' Action runs. The previous database is put back in Finally, even when Action throws.
        ''' </summary>
        Private Shared Function withWorkingDb(Of T)(Db As Database, Action As Func(Of T)) As T
            Dim old As Database = HostApplicationServices.WorkingDatabase
            HostApplicationServices.WorkingDatabase = Db
            Try
                Return Action()
            Finally
                HostApplicationServices.WorkingDatabase = old
            End Try
        End Function

        ''' <summary>
        ''' Creates a layout with the plotter configuration and paper. An existing layout of that
        ''' name is returned when ReturnExisting, else reported (Null).
        ''' </summary>
        Public Shared Function createLayout(Db As Database, LayoutName As String, PlotterConfig As String, PaperName As String,
                                            MakeCurrent As Boolean, ReturnExisting As Boolean) As ObjectId
            ' An existing layout returned through ReturnExisting keeps its plot settings
            ' untouched. Only a newly created layout gets the plotter configuration.
            Return withWorkingDb(Db, Function()
                                         Dim lm As LayoutManager = LayoutManager.Current
                                         Dim id As ObjectId = lm.GetLayoutId(LayoutName)
                                         If id.IsValid Then
                                             If Not ReturnExisting Then
                                                 ' This is only a warning. The caller gets
                                                 ' ObjectId.Null and has to test for it.
                                                 TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Layout '" & LayoutName & "' besteht bereits", Nothing, MsgTypes.Warning)
                                                 Return ObjectId.Null
                                             End If
                                         Else
                                             ' CreateLayout relies on the working database set by
                                             ' withWorkingDb. The plot configuration is then set
                                             ' inside a transaction while the layout is open for
                                             ' write.
                                             id = lm.CreateLayout(LayoutName)
                                             Using tr As Transaction = Db.TransactionManager.StartTransaction()
                                                 Dim lay As Layout = CType(tr.GetObject(id, OpenMode.ForWrite), Layout)
                                                 ' Without a plotter configuration the new layout
                                                 ' keeps its defaults, and PaperName is not used.
                                                 If Not String.IsNullOrEmpty(PlotterConfig) Then
                                                     PlotSettingsValidator.Current.SetPlotConfigurationName(lay, PlotterConfig, PaperName)
                                                 End If
                                                 tr.Commit()
                                             End Using
                                         End If
                                         ' Making the layout current also applies to an existing
                                         ' layout that was returned through ReturnExisting.
                                         If MakeCurrent Then lm.CurrentLayout = LayoutName
                                         Return id
                                     End Function)
        End Function

        ''' <summary>
        ''' Imports the layout SourceLayout of the drawing TemplateFile as NewLayoutName: its plot
        ''' settings (CopyPlotSettings) and its paper space objects (CopyObjects).
        ''' </summary>
        Public Shared Sub createLayoutFromTemplate(Doc As Document, TemplateFile As String, SourceLayout As String, NewLayoutName As String,
                                                   MakeCurrent As Boolean, ReplaceExisting As Boolean, CopyObjects As Boolean,
                                                   CopyPlotSettings As Boolean, ZoomExtents As Boolean)
            Dim db As Database = Doc.Database
            ' The document stays locked for the whole import, because layouts are created in its
            ' database and objects are cloned into it.
            Using lck As DocumentLock = Doc.LockDocument()
                ' The side database is built without a default drawing and belongs to no open
                ' document. It is disposed at End Using, after cloning is done.
                Using srcDb As New Database(False, True)
                    ' The template is opened for reading with read sharing. CloseInput(True) then
                    ' loads everything, so the file itself is no longer needed while cloning.
                    srcDb.ReadDwgFile(TemplateFile, FileOpenMode.OpenForReadAndReadShare, True, "")
                    srcDb.CloseInput(True)
                    withWorkingDb(db, Function()
                                          Dim lm As LayoutManager = LayoutManager.Current
                                          ' Layout names must be unique, so a layout being
                                          ' replaced is deleted before the new one is made.
                                          ' Without ReplaceExisting the call throws before the
                                          ' drawing is changed.
                                          If lm.GetLayoutId(NewLayoutName).IsValid Then
                                              If Not ReplaceExisting Then Throw New InvalidOperationException("Layout '" & NewLayoutName & "' besteht bereits")
                                              lm.DeleteLayout(NewLayoutName)
                                          End If
                                          Dim newId As ObjectId = lm.CreateLayout(NewLayoutName)
                                          Using trSrc As Transaction = srcDb.TransactionManager.StartTransaction()
                                              Dim dict As DBDictionary = CType(trSrc.GetObject(srcDb.LayoutDictionaryId, OpenMode.ForRead), DBDictionary)
                                              ' The source layout is looked up by name in the
                                              ' template's layout dictionary.
                                              If Not dict.Contains(SourceLayout) Then Throw New ArgumentException("Layout '" & SourceLayout & "' nicht in '" & TemplateFile & "'")
                                              Dim srcLay As Layout = CType(trSrc.GetObject(dict.GetAt(SourceLayout), OpenMode.ForRead), Layout)
                                              Using tr As Transaction = db.TransactionManager.StartTransaction()
                                                  Dim newLay As Layout = CType(tr.GetObject(newId, OpenMode.ForWrite), Layout)
                                                  ' CopyFrom gives the new layout the plot settings of
                                                  ' the source layout.
                                                  If CopyPlotSettings Then newLay.CopyFrom(srcLay)
                                                  ' All entities of the source paper space block are
                                                  ' gathered and cloned across databases into the new
                                                  ' layout's block. DuplicateRecordCloning.Ignore
                                                  ' keeps same-named layers, styles and other records
                                                  ' already in the drawing instead of overwriting
                                                  ' them.
                                                  If CopyObjects Then
                                                      Dim ids As New ObjectIdCollection
                                                      Dim srcBtr As BlockTableRecord = CType(trSrc.GetObject(srcLay.BlockTableRecordId, OpenMode.ForRead), BlockTableRecord)
                                                      For Each entId As ObjectId In srcBtr
                                                          ids.Add(entId)
                                                      Next
                                                      ' The clone step is skipped for an empty paper
                                                      ' space, so WblockCloneObjects is never called with
                                                      ' an empty id list.
                                                      If ids.Count > 0 Then srcDb.WblockCloneObjects(ids, newLay.BlockTableRecordId, New IdMapping, DuplicateRecordCloning.Ignore, False)
                                                  End If
                                                  tr.Commit()
                                              End Using
                                              trSrc.Commit()
                                          End Using
                                          ' The layout is made current while the working database
                                          ' still points at the document.
                                          If MakeCurrent Then lm.CurrentLayout = NewLayoutName
                                          Return newId
                                      End Function)
                End Using
            End Using
            ' The zoom command is sent only after the lock and the side database have been
            ' released.
            If ZoomExtents Then TORTERIOAcConn.AcSendCommand("_ZOOM _EXTENTS ")
        End Sub

    End Class

    ''' <summary>Block definitions updated from symbol files.</summary>
    Public Class TORTERIOAcadTools_BlockTools

        ''' <summary>
        ''' Redefines every block of the drawing for which SourceDir (and with SubDirs its
        ''' sub-folders) holds a file name.dwg; with SyncAttributes the references get the
        ''' attributes of the new definition (values of equal tags kept).
        ''' </summary>
        Public Shared Sub BlockDefUpdate(Db As Database, SourceDir As String, SubDirs As Boolean, SyncAttributes As Boolean)
            ' A missing folder is reported and nothing in the drawing is touched.
            If Not IO.Directory.Exists(SourceDir) Then
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Symbolordner '" & SourceDir & "' nicht gefunden", Nothing, MsgTypes.Attention)
                Return
            End If
            ' Maps each block name to a file path, without regard to case. When the same name is
            ' found in several folders, the first path that GetFiles yields is kept.
            Dim files As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each f As String In IO.Directory.GetFiles(SourceDir, "*", If(SubDirs, IO.SearchOption.AllDirectories, IO.SearchOption.TopDirectoryOnly))
                ' Files are filtered by the .dwg extension in any case. The key is the file name
                ' without its extension.
                If f.ToUpperInvariant.EndsWith(".DWG") AndAlso Not files.ContainsKey(IO.Path.GetFileNameWithoutExtension(f)) Then files.Add(IO.Path.GetFileNameWithoutExtension(f), f)
            Next
            ' Names are collected in a read-only pass first. The redefinitions follow outside that
            ' transaction, each with its own side database.
            Dim names As New List(Of String)
            Using tr As Transaction = Db.TransactionManager.StartTransaction()
                Dim bt As BlockTable = CType(tr.GetObject(Db.BlockTableId, OpenMode.ForRead), BlockTable)
                For Each id As ObjectId In bt
                    Dim btr As BlockTableRecord = CType(tr.GetObject(id, OpenMode.ForRead), BlockTableRecord)
                    ' Layout blocks and anonymous blocks are never redefined. Blocks are matched
                    ' to files by name only.
                    If Not btr.IsLayout AndAlso Not btr.IsAnonymous AndAlso files.ContainsKey(btr.Name) Then names.Add(btr.Name)
                Next
                tr.Commit()
            End Using
            For Each name As String In names
                ' Each block has its own Try, so a file that cannot be read or inserted only skips
                ' that block, with a message, and the loop goes on.
                Try
                    Using srcDb As New Database(False, True)
                        srcDb.ReadDwgFile(files(name), FileOpenMode.OpenForReadAndAllShare, True, "")
                        srcDb.CloseInput(True)
                        ' Database.Insert with a block name brings the whole source drawing in as
                        ' the definition of that name. It returns the definition's id, which
                        ' syncAtts then works on.
                        Dim btrId As ObjectId = Db.Insert(name, srcDb, True)
                        ' The attribute references of existing inserts are only brought in line
                        ' with the new definition here.
                        If SyncAttributes Then syncAtts(Db, btrId)
                    End Using
                Catch ex As Exception
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Block '" & name & "' nicht aktualisierbar", ex, MsgTypes.Attention)
                End Try
            Next
        End Sub

        ''' <summary>Gives every reference of the block the attributes of its definition, keeping the values of equal tags.</summary>
        Private Shared Sub syncAtts(Db As Database, BtrId As ObjectId)
            Using tr As Transaction = Db.TransactionManager.StartTransaction()
                Dim btr As BlockTableRecord = CType(tr.GetObject(BtrId, OpenMode.ForRead), BlockTableRecord)
                ' Constant attribute definitions are left out, because their value lives in the
                ' definition and no attribute references are made for them.
                Dim defs As New List(Of AttributeDefinition)
                For Each id As ObjectId In btr
                    Dim ad As AttributeDefinition = TryCast(tr.GetObject(id, OpenMode.ForRead), AttributeDefinition)
                    If ad IsNot Nothing AndAlso Not ad.Constant Then defs.Add(ad)
                Next
                ' Takes the references that insert this block directly. Each one is opened for
                ' write, since its attributes are replaced.
                For Each brId As ObjectId In btr.GetBlockReferenceIds(True, False)
                    Dim br As BlockReference = CType(tr.GetObject(brId, OpenMode.ForWrite), BlockReference)
                    ' Old values are stored by tag without regard to case. If a reference has two
                    ' attributes with the same tag, the later value wins.
                    Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    For Each arId As ObjectId In br.AttributeCollection
                        Dim ar As AttributeReference = CType(tr.GetObject(arId, OpenMode.ForWrite), AttributeReference)
                        values(ar.Tag) = ar.TextString
                        ' Every existing attribute is erased, including tags the new definition no
                        ' longer has, so their values are lost.
                        ar.Erase()
                    Next
                    ' Example: a reference with NR=12 and OLD=x, and a new definition with NR and
                    ' TYP. The result is NR=12, TYP with its definition default, and OLD gone.
                    For Each ad As AttributeDefinition In defs
                        Dim ar As New AttributeReference
                        ' BlockTransform places, rotates and scales each new attribute the way the
                        ' reference is placed.
                        ar.SetAttributeFromBlock(ad, br.BlockTransform)
                        ar.TextString = If(values.ContainsKey(ad.Tag), values(ad.Tag), ad.TextString)
                        br.AttributeCollection.AppendAttribute(ar)
                        ' The attribute is appended to the reference first and then registered
                        ' with the transaction, so it is committed with the reference.
                        tr.AddNewlyCreatedDBObject(ar, True)
                    Next
                Next
                tr.Commit()
            End Using
        End Sub

    End Class

    ''' <summary>Lisp expressions handed to the host.</summary>
    Public Class TORTERIOAcadLisp2

        ''' <summary>Evaluates the expression in the current document at once (the automation
        ''' document's SendCommand); with ResultVar the result is kept in that Lisp variable.</summary>
        Public Shared Sub LispEval(Expression As String, ResultVar As String)
            Dim expr As String = Expression
            ' Example: Expression "(+ 1 2)" with ResultVar " r " sends "(setq r (+ 1 2))". A blank
            ' ResultVar sends the expression unchanged.
            If Not String.IsNullOrWhiteSpace(ResultVar) Then expr = "(setq " & ResultVar.Trim & " " & Expression & ")"
            ' The trailing space acts as Enter on the command line and ends the input.
            CType(TORTERIOAcConn.AcadDocument_Current.AcadDocument, BricscadApp.AcadDocument).SendCommand(expr & " ")
        End Sub

    End Class

    ''' <summary>
    ''' Turns texts and attributes into readable direction: a text that would be read upside down
    ''' (direction between 90 and 270 degrees) is turned by 180 degrees about its middle.
    ''' </summary>
    Public Class TORTERIOAcadTextLesbar

        ''' <summary>
        ''' ConfigFile lines "BLOCKNAME;0" (wildcards) keep the attributes of those blocks as they
        ''' are ("1" or no line: turn them). SelectManually lets the user pick, else the whole
        ''' model space is done. ReportCount writes the number of turned texts.
        ''' </summary>
        Public Shared Sub TextLesbar(ConfigFile As String, SelectManually As Boolean, ReportCount As Boolean)
            ' Holds the block name patterns whose attributes stay as they are.
            Dim keep As New List(Of String)
            If Not String.IsNullOrWhiteSpace(ConfigFile) AndAlso IO.File.Exists(ConfigFile) Then
                For Each ln As String In IO.File.ReadAllLines(ConfigFile)
                    Dim parts As String() = ln.Split(";"c)
                    ' Lines starting with an apostrophe (after leading blanks) are comments, and
                    ' lines without a ';' are ignored. Only a trimmed second field of exactly "0"
                    ' adds a pattern; any other value means the attributes are turned.
                    If ln.TrimStart.StartsWith("'") OrElse parts.Length < 2 Then Continue For
                    If parts(1).Trim = "0" Then keep.Add(parts(0).Trim)
                Next
            End If
            Dim doc As Document = TORTERIOAcConn.AcadDocument_Current
            ' Only TEXT and INSERT objects are selected, and the model-space flag is passed as
            ' True.
            Dim sel As SelectionSet = TORTERIOAcTools.getSelectionSet_ByObjectType(doc.Editor, "TEXT,INSERT", Nothing, True, SelectManually, vbLf & "Texte und Blöcke wählen: ")
            If sel Is Nothing Then Return
            Dim count As Integer = 0
            ' The document is locked because texts are transformed in its database.
            Using lck As DocumentLock = doc.LockDocument()
                Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                    For Each id As ObjectId In sel.GetObjectIds
                        Dim obj As DBObject = tr.GetObject(id, OpenMode.ForRead)
                        If TypeOf obj Is BlockReference Then
                            Dim br As BlockReference = CType(obj, BlockReference)
                            Dim bn As String = TORTERIOAcTools.getBlockName(tr, br, True)
                            ' The block name from the helper is tested against each keep pattern.
                            ' A match skips all attributes of that reference.
                            If keep.Any(Function(k) TORTERIOAcTools.WildMatch(bn, k)) Then Continue For
                            For Each arId As ObjectId In br.AttributeCollection
                                ' Attribute references derive from DBText, so the same test
                                ' applies to them, and each turned attribute adds to the reported
                                ' count.
                                If makeReadable(CType(tr.GetObject(arId, OpenMode.ForRead), DBText)) Then count += 1
                            Next
                        ElseIf TypeOf obj Is DBText Then
                            If makeReadable(CType(obj, DBText)) Then count += 1
                        End If
                    Next
                    tr.Commit()
                End Using
            End Using
            If ReportCount Then TORTERIOAcConn.AcSendMessage(count.ToString & " Texte gedreht", True, True, True)
        End Sub

        ''' <summary>
        ''' Returns True only when the text was turned. The rotation is first normalised to [0, 2π):
        ''' VB Mod keeps the dividend's sign, so -30° gives -0.52 rad, and adding 2π gives 330°,
        ''' which is left alone.
        ''' </summary>
        Private Shared Function makeReadable(Txt As DBText) As Boolean
            Dim a As Double = Txt.Rotation Mod (2 * Math.PI)
            If a < 0 Then a += 2 * Math.PI
            ' The range that gets turned is above 90° up to and including 270°, with 1e-6 rad
            ' slack. So 90° stays, 200° becomes 20°, and 270° becomes 90°, which a second run
            ' leaves alone.
            If a <= Math.PI / 2 + 0.000001 OrElse a > 3 * Math.PI / 2 + 0.000001 Then Return False
            ' The pivot is the middle of the bounding box, so after the half turn about the text's
            ' normal the text covers the same place.
            Dim ext As Extents3d = Txt.GeometricExtents
            Dim mid As New Point3d((ext.MinPoint.X + ext.MaxPoint.X) / 2, (ext.MinPoint.Y + ext.MaxPoint.Y) / 2, Txt.Position.Z)
            ' The caller opened the text for read. It is upgraded only when a change is made, so
            ' texts that are not turned are never opened for write.
            Txt.UpgradeOpen()
            Txt.TransformBy(Matrix3d.Rotation(Math.PI, Txt.Normal, mid))
            Return True
        End Function

    End Class

    ''' <summary>Selection of block references by an area.</summary>
    Public Class TORTERIOAcadTools_SELECTOR

        ''' <summary>
        ''' Block references on the layers LayerName (wildcards, "" = any) whose insertion point
        ''' lies inside the closed curve Area, that have an attribute Tag ("" = any) and whose
        ''' attributes match every filter "TAG;value" (value with wildcards).
        ''' </summary>
        Public Shared Function selectBlockRefsByArea(Doc As Document, TrAct As Transaction, Area As Curve, Tag As String, LayerName As String, FilterAttributes As String()) As ObjectIdCollection
            ' The boundary is divided into a polygon with chords of about 1/200 of its full
            ' length. GetDistanceAtParameter(EndParam) gives that length, so a 400-unit boundary
            ' gives chords of about 2 units.
            Dim poly As Point3dCollection = TORTERIOAcTools.CurveToPoints_SegArcsOnly(Area, Area.GetDistanceAtParameter(Area.EndParam) / 200.0, 0)
            ' Selects all INSERT objects on the layer pattern without prompting, with the
            ' model-space flag set.
            Dim sel As SelectionSet = TORTERIOAcTools.getSelectionSet_ByObjectType(Doc.Editor, "INSERT", LayerName, True, False, "")
            Dim res As New ObjectIdCollection
            If sel Is Nothing Then Return res
            For Each id As ObjectId In sel.GetObjectIds
                Dim br As BlockReference = CType(TrAct.GetObject(id, OpenMode.ForRead), BlockReference)
                ' Only the X and Y of the insertion point are tested, so a block lying partly
                ' inside counts by its base point alone.
                If Not PolygonTools.Contains(poly, br.Position) Then Continue For
                ' Attribute values are keyed by tag without regard to case. For duplicate tags the
                ' last value wins.
                Dim atts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For Each arId As ObjectId In br.AttributeCollection
                    Dim ar As AttributeReference = CType(TrAct.GetObject(arId, OpenMode.ForRead), AttributeReference)
                    atts(ar.Tag) = ar.TextString
                Next
                ' Tag only asks that the attribute exists, whatever its value. It is trimmed and
                ' compared without regard to case.
                If Not String.IsNullOrWhiteSpace(Tag) AndAlso Not atts.ContainsKey(Tag.Trim) Then Continue For
                Dim ok As Boolean = True
                If FilterAttributes IsNot Nothing Then
                    For Each f As String In FilterAttributes
                        ' The filter is split into at most two parts, so a value may itself
                        ' contain ';'. A filter without ';' asks for the empty value, which
                        ' matches only an empty text.
                        Dim p As String() = f.Split(New Char() {";"c}, 2)
                        Dim val As String = If(p.Length > 1, p(1), "")
                        ' Both sides are upper-cased, so the Like pattern (*, ?, #, [..]) matches
                        ' regardless of case. A missing tag fails the filter, the filters combine
                        ' with AND, and the first failure ends the loop.
                        If Not atts.ContainsKey(p(0).Trim) OrElse Not (atts(p(0).Trim).ToUpperInvariant Like val.ToUpperInvariant) Then ok = False : Exit For
                    Next
                End If
                If ok Then res.Add(id)
            Next
            Return res
        End Function

    End Class

    ''' <summary>Point-in-polygon test in the XY plane.</summary>
    Friend Class PolygonTools
        ''' <summary>
        ''' Even-odd ray test. Each edge runs from the previous point j to point i, and the first
        ''' edge closes the polygon from the last point. An empty collection gives False.
        ''' </summary>
        Friend Shared Function Contains(Poly As Point3dCollection, P As Point3d) As Boolean
            Dim inside As Boolean = False
            Dim n As Integer = Poly.Count
            Dim j As Integer = n - 1
            For i As Integer = 0 To n - 1
                Dim a As Point3d = Poly(i), b As Point3d = Poly(j)
                ' An edge counts only when it straddles P.Y, which also ensures b.Y differs from
                ' a.Y for the division. Each crossing right of P flips the state. For the square
                ' (0,0),(10,0),(10,10),(0,10) and P (5,5), only the edge at x = 10 counts: one
                ' flip, so P is inside.
                If (a.Y > P.Y) <> (b.Y > P.Y) AndAlso P.X < (b.X - a.X) * (P.Y - a.Y) / (b.Y - a.Y) + a.X Then inside = Not inside
                j = i
            Next
            Return inside
        End Function
    End Class

    ''' <summary>Preview images. No renderer exists here: the image is an empty picture of the asked size.</summary>
    Public Class TORTERIOAcBlockPreview

        Public Shared Function getImage(Doc As Document, SpaceId As ObjectId, MinPoint As Point3d, MaxPoint As Point3d, ImageSize As System.Drawing.Size,
                                        WhiteBackground As Boolean, Layers As Object) As System.Drawing.Bitmap
            ' Returns Nothing for a non-positive image size or an empty or inverted window.
            If ImageSize.Width <= 0 OrElse ImageSize.Height <= 0 OrElse MaxPoint.X <= MinPoint.X OrElse MaxPoint.Y <= MinPoint.Y Then Return Nothing
            ' The caller owns the returned bitmap and disposes it.
            Dim bmp As New System.Drawing.Bitmap(ImageSize.Width, ImageSize.Height)
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
                ' The background is white or transparent, depending on WhiteBackground.
                g.Clear(If(WhiteBackground, System.Drawing.Color.White, System.Drawing.Color.Transparent))
            End Using
            Return bmp
        End Function

    End Class

    Public Class TORTERIOAcadDwgThumbNail

        ''' <summary>
        ''' Thumbnail of a drawing file for the control WindowHandle (Size pixels, 0 = the
        ''' control's size); an empty picture, since no renderer exists. Nothing when the file is missing.
        ''' </summary>
        Public Shared Function getThumbNail(FileName As String, WindowHandle As IntPtr, Size As Integer) As System.Drawing.Image
            ' A blank or missing file name gives Nothing before any size is worked out.
            If String.IsNullOrWhiteSpace(FileName) OrElse Not IO.File.Exists(FileName) Then Return Nothing
            ' A positive Size gives a square picture of Size × Size pixels.
            Dim sz As New System.Drawing.Size(Size, Size)
            If Size <= 0 Then
                ' Control.FromHandle gives Nothing for a handle that is not a Windows Forms
                ' control of this process, and then no thumbnail is made.
                Dim ctl As Control = Control.FromHandle(WindowHandle)
                If ctl Is Nothing Then Return Nothing
                sz = ctl.ClientSize
            End If
            ' A control with an empty client area also gives Nothing. The caller owns and disposes
            ' any bitmap returned.
            If sz.Width <= 0 OrElse sz.Height <= 0 Then Return Nothing
            Dim bmp As New System.Drawing.Bitmap(sz.Width, sz.Height)
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
                g.Clear(System.Drawing.Color.White)
            End Using
            Return bmp
        End Function

    End Class

    Public Class TORTERIOAcPLine

        ''' <summary>
        ''' Offset curves of Crv by Distance. With AreaRelative a closed curve is offset outwards
        ''' for a positive and inwards for a negative distance, whatever its direction.
        ''' </summary>
        Public Shared Function PolyOffset(Doc As Document, Crv As Curve, Distance As Double, AreaRelative As Boolean) As DBObjectCollection
            ' GetOffsetCurves picks the side from the curve's direction, so the same distance may
            ' go inward or outward.
            Dim res As DBObjectCollection = Crv.GetOffsetCurves(Distance)
            ' The correction applies only to a closed curve whose offset is a single curve. Open
            ' curves, results with several pieces, and a zero distance are returned as computed.
            If AreaRelative AndAlso Crv.Closed AndAlso res.Count = 1 AndAlso TypeOf res(0) Is Curve Then
                Dim a0 As Double = Math.Abs(Crv.Area), a1 As Double = Math.Abs(CType(res(0), Curve).Area)
                ' Example: a 10 × 10 square offset by 1 that gives an 8 × 8 result (area 64 < 100)
                ' went inward. That result is dropped and the offset is redone with -1, giving 12
                ' × 12 (area 144).
                If (Distance > 0 AndAlso a1 < a0) OrElse (Distance < 0 AndAlso a1 > a0) Then
                    ' The dropped curve belongs to no database, so it is disposed here before the
                    ' second offset is made.
                    res(0).Dispose()
                    res = Crv.GetOffsetCurves(-Distance)
                End If
            End If
            Return res
        End Function

    End Class

    ''' <summary>
    ''' Settings of a raster terrain model object, kept in an Xrecord of its extension dictionary.
    ''' Opened ForWrite, every property set is written at once.
    ''' </summary>
    Public Class TORTERIODgmRaster

        ''' <summary>
        ''' Key of the settings Xrecord in the object's extension dictionary.
        ''' </summary>
        Private Const DictKey As String = "TORTERIO_DGMRASTER"
        ''' <summary>
        ''' The caller's transaction. It must stay open as long as the instance is used, because
        ''' setVal opens objects through it.
        ''' </summary>
        Private ReadOnly pTrAct As Transaction
        Private ReadOnly pObjId As ObjectId
        ''' <summary>
        ''' Fixed at construction. A read-only instance refuses every setter.
        ''' </summary>
        Private ReadOnly pForWrite As Boolean
        ''' <summary>
        ''' Cache of all settings with case-insensitive keys. It is filled once from the Xrecord and
        ''' written back whole on every change.
        ''' </summary>
        Private ReadOnly pValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(TrAct As Transaction, ObjID As ObjectId, Optional ForWrite As Boolean = False)
            pTrAct = TrAct
            pObjId = ObjID
            pForWrite = ForWrite
            Dim obj As DBObject = TrAct.GetObject(ObjID, OpenMode.ForRead)
            ' An object without an extension dictionary or without this Xrecord leaves the cache
            ' empty, so every getter returns its default.
            If obj.ExtensionDictionary.IsNull Then Return
            Dim dict As DBDictionary = CType(TrAct.GetObject(obj.ExtensionDictionary, OpenMode.ForRead), DBDictionary)
            If Not dict.Contains(DictKey) Then Return
            Dim xr As Xrecord = CType(TrAct.GetObject(dict.GetAt(DictKey), OpenMode.ForRead), Xrecord)
            If xr.Data Is Nothing Then Return
            Dim arr As TypedValue() = xr.Data.AsArray
            ' The data is read as alternating key and value items. The Step 2 bound drops a
            ' trailing item without a partner, and values keep the .NET type of their group code.
            For i As Integer = 0 To arr.Length - 2 Step 2
                pValues(CStr(arr(i).Value)) = arr(i + 1).Value
            Next
        End Sub

        Private Function getVal(Key As String, DefaultValue As Object) As Object
            ' Absent keys return the caller's default, and that default is not written back.
            If pValues.ContainsKey(Key) Then Return pValues(Key)
            Return DefaultValue
        End Function

        Private Sub setVal(Key As String, Value As Object)
            ' The check comes before anything changes, so a read-only instance leaves both the
            ' cache and the drawing untouched.
            If Not pForWrite Then Throw New InvalidOperationException("DGM-Raster nur zum Lesen geöffnet")
            pValues(Key) = Value
            ' The object is reopened for write in the same transaction. Its extension dictionary
            ' and the Xrecord are created on the first write.
            Dim obj As DBObject = pTrAct.GetObject(pObjId, OpenMode.ForWrite)
            If obj.ExtensionDictionary.IsNull Then obj.CreateExtensionDictionary()
            Dim dict As DBDictionary = CType(pTrAct.GetObject(obj.ExtensionDictionary, OpenMode.ForWrite), DBDictionary)
            Dim xr As Xrecord
            If dict.Contains(DictKey) Then
                xr = CType(pTrAct.GetObject(dict.GetAt(DictKey), OpenMode.ForWrite), Xrecord)
            Else
                xr = New Xrecord
                dict.SetAt(DictKey, xr)
                pTrAct.AddNewlyCreatedDBObject(xr, True)
            End If
            ' Every set rewrites the whole Xrecord from the cache as a key text followed by its
            ' value. Strings are stored as text and Integers as Int32; anything else is stored as
            ' a Double, so booleans are stored as 1.0/0.0 and colors as Int32 ARGB.
            Dim rb As New ResultBuffer
            For Each kv In pValues
                rb.Add(New TypedValue(CInt(DxfCode.Text), kv.Key))
                If TypeOf kv.Value Is String Then
                    rb.Add(New TypedValue(CInt(DxfCode.Text), kv.Value))
                ElseIf TypeOf kv.Value Is Integer Then
                    rb.Add(New TypedValue(CInt(DxfCode.Int32), kv.Value))
                Else
                    rb.Add(New TypedValue(CInt(DxfCode.Real), CDbl(kv.Value)))
                End If
            Next
            xr.Data = rb
        End Sub

        Public Property GridSize As Double
            Get
                ' The grid size defaults to 1.0 when none is stored.
                Return CDbl(getVal("GridSize", 1.0))
            End Get
            Set(value As Double)
                ' The value is validated before setVal, so a non-positive width never reaches the
                ' cache or the Xrecord.
                If value <= 0 Then Throw New ArgumentException("Rasterweite muss > 0 sein")
                setVal("GridSize", value)
            End Set
        End Property

        Public Property AngDegree As Double
            Get
                Return CDbl(getVal("AngDegree", 0.0))
            End Get
            Set(value As Double)
                ' Any angle value is accepted and stored as given.
                setVal("AngDegree", value)
            End Set
        End Property

        Public Property ShowTriang As Boolean
            Get
                ' Flags are read through CDbl, so any non-zero stored number counts as True.
                ' ShowContour defaults to on; the other flags default to off.
                Return CDbl(getVal("ShowTriang", 0.0)) <> 0
            End Get
            Set(value As Boolean)
                setVal("ShowTriang", If(value, 1.0, 0.0))
            End Set
        End Property

        Public Property ShowContour As Boolean
            Get
                Return CDbl(getVal("ShowContour", 1.0)) <> 0
            End Get
            Set(value As Boolean)
                setVal("ShowContour", If(value, 1.0, 0.0))
            End Set
        End Property

        Public ReadOnly Property ContourDistMjr As Double
            Get
                ' The major interval defaults to 5 and the minor interval to 1. Both are written
                ' only through ContourDistALL.
                Return CDbl(getVal("ContourDistMjr", 5.0))
            End Get
        End Property

        Public ReadOnly Property ContourDistMnr As Double
            Get
                Return CDbl(getVal("ContourDistMnr", 1.0))
            End Get
        End Property

        ''' <summary>Major and minor contour interval together (major first).</summary>
        Public WriteOnly Property ContourDistALL As Double()
            Set(value As Double())
                ' Both values are checked before either is written, so a bad pair changes nothing.
                ' Extra elements are ignored, and each setVal rewrites the Xrecord, so it is
                ' written twice.
                If value Is Nothing OrElse value.Length < 2 OrElse value(0) <= 0 OrElse value(1) <= 0 Then Throw New ArgumentException("Zwei Höhenlinienabstände > 0 erwartet")
                setVal("ContourDistMjr", value(0))
                setVal("ContourDistMnr", value(1))
            End Set
        End Property

        Public Property DGMSmoothing As Boolean
            Get
                Return CDbl(getVal("DGMSmoothing", 0.0)) <> 0
            End Get
            Set(value As Boolean)
                setVal("DGMSmoothing", If(value, 1.0, 0.0))
            End Set
        End Property

        Public Property ShowColors As Boolean
            Get
                Return CDbl(getVal("ShowColors", 0.0)) <> 0
            End Get
            Set(value As Boolean)
                setVal("ShowColors", If(value, 1.0, 0.0))
            End Set
        End Property

        Public Property GridColorMin As System.Drawing.Color
            Get
                ' The color is stored as an ARGB Int32 with its alpha, and CInt brings it back.
                ' The defaults are green for the low end and red for the high end.
                Return System.Drawing.Color.FromArgb(CInt(getVal("GridColorMin", System.Drawing.Color.Green.ToArgb)))
            End Get
            Set(value As System.Drawing.Color)
                ' ToArgb gives an Integer, so setVal stores it as Int32 rather than as a Double.
                setVal("GridColorMin", value.ToArgb)
            End Set
        End Property

        Public Property GridColorMax As System.Drawing.Color
            Get
                Return System.Drawing.Color.FromArgb(CInt(getVal("GridColorMax", System.Drawing.Color.Red.ToArgb)))
            End Get
            Set(value As System.Drawing.Color)
                setVal("GridColorMax", value.ToArgb)
            End Set
        End Property

        Public Property Multithreading As Boolean
            Get
                ' Stored as 1.0/0.0 like the other flags, and defaults to off.
                Return CDbl(getVal("Multithreading", 0.0)) <> 0
            End Get
            Set(value As Boolean)
                setVal("Multithreading", If(value, 1.0, 0.0))
            End Set
        End Property

    End Class

End Namespace

Namespace TORTERIO.TORTERIOAcadConn.TORTERIOAcJig

    ''' <summary>Drags a rectangle from Pnt1 (WCS) to the second corner the user shows.</summary>
    Public Class RectangleJig
        Inherits EntityJig

        Private ReadOnly pPnt1 As Point3d
        Private ReadOnly pPrompt As String
        ''' <summary>
        ''' The second corner as seen by the caller. It equals Pnt1 until a point is accepted.
        ''' </summary>
        Public Property Pnt2 As Point3d
        ''' <summary>
        ''' Status of the last Sampler call. It stays Cancel until the user gives a point, so the
        ''' caller can test it after dragging.
        ''' </summary>
        Public Property ReturnStatus As SamplerStatus = SamplerStatus.Cancel

        Public Sub New(Doc As Document, Pnt1 As Point3d, Prompt As String)
            ' The jig creates the polyline itself; it is not added to any database here.
            MyBase.New(New Polyline)
            pPnt1 = Pnt1
            pPnt2 = Pnt1
            Me.Pnt2 = Pnt1
            pPrompt = Prompt
            Dim pl As Polyline = CType(Entity, Polyline)
            ' Four vertices are placed at Pnt1 so that Update can set them by index 0 to 3. Closed
            ' draws the fourth edge.
            For i As Integer = 0 To 3
                pl.AddVertexAt(i, New Point2d(Pnt1.X, Pnt1.Y), 0, 0, 0)
            Next
            pl.Closed = True
            ' Only X and Y are used for the vertices. Elevation carries Pnt1's height, so the
            ' rectangle lies parallel to XY, given the default normal.
            pl.Elevation = Pnt1.Z
        End Sub

        ''' <summary>
        ''' Internal copy of the second corner, read by Update and kept equal to Pnt2.
        ''' </summary>
        Private pPnt2 As Point3d

        Protected Overrides Function Sampler(Prompts As JigPrompts) As SamplerStatus
            Dim opts As New JigPromptPointOptions(pPrompt)
            ' The base point draws a rubber band from the first corner.
            opts.UseBasePoint = True
            opts.BasePoint = pPnt1
            Dim res As PromptPointResult = Prompts.AcquirePoint(opts)
            If res.Status <> PromptStatus.OK Then
                ReturnStatus = SamplerStatus.Cancel
            ElseIf res.Value.DistanceTo(pPnt2) < 0.000000001 Then
                ReturnStatus = SamplerStatus.NoChange
            Else
                pPnt2 = res.Value
                Pnt2 = res.Value
                ReturnStatus = SamplerStatus.OK
            End If
            Return ReturnStatus
        End Function

        Protected Overrides Function Update() As Boolean
            Dim pl As Polyline = CType(Entity, Polyline)
            ' The corners are set axis-aligned and in order. For example, Pnt1 (0,0) and Pnt2
            ' (4,3) give (0,0), (4,0), (4,3) and (0,3).
            pl.SetPointAt(0, New Point2d(pPnt1.X, pPnt1.Y))
            pl.SetPointAt(1, New Point2d(pPnt2.X, pPnt1.Y))
            pl.SetPointAt(2, New Point2d(pPnt2.X, pPnt2.Y))
            pl.SetPointAt(3, New Point2d(pPnt1.X, pPnt2.Y))
            Return True
        End Function

    End Class

End Namespace
