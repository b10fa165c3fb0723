Imports System.Globalization
Imports System.IO
Imports Npgsql
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

' Traffic objects of the drawing (module HMapVerkDB2): masts, views, signs and road markings,
' read from the drawing, drawn from the database and converted (grey/colour, marking to block).
Namespace HMapVerkDB2

    ''' <summary>One traffic object of the drawing, found by VerkehrObjFunctions.getObjectsFromDWG.</summary>
    Public MustInherit Class VerkehrObj_Base

        ''' <summary>
        ''' GreyState is the result of isGreySymbol2D. convertToGrey2D only proceeds for colorsymbol
        ''' and convertToColor2D only for greysymbol. Any other state makes them throw into their
        ''' own catch and return False.
        ''' </summary>
        Public Enum GreyState
            ''' <summary>No traffic symbol block (no grey/colour variant).</summary>
            notconvertible = 0
            colorsymbol = 1
            greysymbol = 2
        End Enum

        ''' <summary>
        ''' AttInfo is a snapshot of one attribute: tag, text and position. readBlock fills it from
        ''' the drawing and getVzFromDB fills it from verk_attribut rows. insertBlock then copies
        ''' Value and Position onto the attribute of the same tag, ignoring case.
        ''' </summary>
        Friend Class AttInfo
            Friend Tag As String
            Friend Value As String
            Friend Position As Point3d
        End Class

        ''' <summary>
        ''' Every access to the drawing goes through this ID: refresh, setAtt, both colour
        ''' conversions and saveRow. The public fields below are a cache that only readBlock, setAtt
        ''' and the conversions update, so they show the drawing as it was at the last read.
        ''' </summary>
        Protected pGeomObjID As ObjectId
        ''' <summary>
        ''' BlockName stays empty until readBlock runs. isGreySymbol2D treats empty as
        ''' notconvertible, and getObjectsFromDWG uses the empty name to decide whether the block
        ''' still has to be read.
        ''' </summary>
        Friend BlockName As String = ""
        Friend LayerName As String = ""
        Friend Position As Point3d
        Friend Rotation As Double
        ''' <summary>
        ''' Only the X scale factor is kept; Y and Z scale of the reference are not read.
        ''' </summary>
        Friend ScaleX As Double = 1.0
        Friend Attributes As New List(Of AttInfo)

        Friend Sub New(id As ObjectId)
            pGeomObjID = id
        End Sub

        ''' <summary>The drawing entity of the object (block reference or marking part).</summary>
        Public ReadOnly Property GeomObjID As ObjectId
            Get
                Return pGeomObjID
            End Get
        End Property

        ''' <summary>Table layout for masts, views and signs; Nothing for road markings.</summary>
        Friend Overridable ReadOnly Property KindDef As VerkKindDef
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>Own ID: the attribute named by the table layout (MAST_ID, MASTSICHT_ID, DB_ID).</summary>
        Friend Overridable ReadOnly Property ObjID As String
            Get
                ' Road markings have no KindDef, so their ID is always "". For the other kinds a
                ' missing attribute also gives "" through getAtt, and getVerkehrObject_ByID never
                ' matches a blank ID.
                If KindDef Is Nothing Then Return ""
                Return getAtt(KindDef.IdAttTag).Trim
            End Get
        End Property

        ''' <summary>
        ''' Only VerkehrObj_BMBase overrides this to True, so it tells road markings apart from
        ''' masts, views and signs.
        ''' </summary>
        Public Overridable ReadOnly Property isTypeBM As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>Grey symbol: block name with the grey suffix; colour symbol: any other traffic block.</summary>
        Public ReadOnly Property isGreySymbol2D As GreyState
            Get
                ' The grey check must come before the family check, because isVerkehrBlock strips
                ' the grey suffix and would also accept grey names. Any name longer than the
                ' suffix that ends in "_SW" counts as grey. For example, "VT_VZ_205_SW" gives
                ' greysymbol, "VT_VZ_205" gives colorsymbol through the VT_VZ_* pattern, and an
                ' unregistered "ABC" gives notconvertible.
                If BlockName = "" Then Return GreyState.notconvertible
                If VerkehrObjFunctions.isGreyBlockName(BlockName) Then Return GreyState.greysymbol
                If VerkehrObjFunctions.isVerkehrBlock(BlockName) Then Return GreyState.colorsymbol
                Return GreyState.notconvertible
            End Get
        End Property

        ''' <summary>
        ''' Returns the value of the first attribute whose tag matches, ignoring case, so with
        ''' duplicate tags the first one read wins. A missing tag and an empty value both give "",
        ''' and callers cannot tell them apart.
        ''' </summary>
        Friend Function getAtt(tag As String) As String
            For Each a As AttInfo In Attributes
                If String.Equals(a.Tag, tag, StringComparison.OrdinalIgnoreCase) Then Return a.Value
            Next
            Return ""
        End Function

        ''' <summary>First attribute whose tag matches the Like pattern (case-insensitive).</summary>
        Friend Function getAttLike(pattern As String) As AttInfo
            ' Both sides are upper-cased before the VB Like test, so the match ignores case, while
            ' the wildcards *, ?, # and [..] still apply. The first matching attribute is
            ' returned, or Nothing.
            For Each a As AttInfo In Attributes
                If a.Tag.ToUpper Like pattern.ToUpper Then Return a
            Next
            Return Nothing
        End Function

        ''' <summary>Reads block name, layer, placement and attributes of the block reference again.</summary>
        Friend Sub refresh(tr As Transaction)
            ' When the entity is no longer a block reference (for example a marking line part),
            ' TryCast yields Nothing and the cached values stay as they were.
            Dim br As BlockReference = TryCast(tr.GetObject(pGeomObjID, OpenMode.ForRead), BlockReference)
            If br Is Nothing Then Return
            readBlock(tr, br)
        End Sub

        Friend Sub readBlock(tr As Transaction, br As BlockReference)
            ' The name comes from getBlockRefName, so a dynamic block reports its named definition
            ' rather than an anonymous one.
            BlockName = VerkehrObjFunctions.getBlockRefName(tr, br)
            LayerName = br.Layer
            Position = br.Position
            Rotation = br.Rotation
            ScaleX = br.ScaleFactors.X
            ' The list is rebuilt rather than appended to, so repeated reads never duplicate
            ' attributes. Erased attribute references are skipped and a Nothing text is stored as
            ' "".
            Attributes.Clear()
            If br.AttributeCollection IsNot Nothing Then
                For Each attId As ObjectId In br.AttributeCollection
                    Dim ar As AttributeReference = TryCast(tr.GetObject(attId, OpenMode.ForRead), AttributeReference)
                    If ar Is Nothing OrElse ar.IsErased Then Continue For
                    Attributes.Add(New AttInfo With {.Tag = ar.Tag, .Value = If(ar.TextString, ""), .Position = ar.Position})
                Next
            End If
        End Sub

        ''' <summary>Sets the text of the attribute with that tag; False when the block has none.</summary>
        Friend Function setAtt(tr As Transaction, tag As String, value As String) As Boolean
            ' Each attribute is opened for write while searching. Only the first matching
            ' attribute reference in the drawing gets the text, but every cached AttInfo with that
            ' tag is updated.
            Dim br As BlockReference = TryCast(tr.GetObject(pGeomObjID, OpenMode.ForRead), BlockReference)
            If br Is Nothing OrElse br.AttributeCollection Is Nothing Then Return False
            For Each attId As ObjectId In br.AttributeCollection
                Dim ar As AttributeReference = TryCast(tr.GetObject(attId, OpenMode.ForWrite), AttributeReference)
                If ar IsNot Nothing AndAlso String.Equals(ar.Tag, tag, StringComparison.OrdinalIgnoreCase) Then
                    ar.TextString = value
                    For Each a As AttInfo In Attributes
                        If String.Equals(a.Tag, tag, StringComparison.OrdinalIgnoreCase) Then a.Value = value
                    Next
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' The parent object of the given type: the one whose own ID equals the ID attribute idTag
        ''' of this object; if no single one matches and allowPositionMatch is set, the one at the
        ''' position of this object's reference-line attribute (within 0.01).
        ''' </summary>
        Protected Function findParent(tr As Transaction, objs As VerkehrObjects, parentType As Type, idTag As String, leaderPattern As String, allowPositionMatch As Boolean) As VerkehrObj_Base
            ' refresh runs first so that the ID attribute and the reference-line position reflect
            ' the drawing now, not the state at collection time. The ID lookup only decides when
            ' it finds exactly one object. With no hit, or two masts both named "M7", control
            ' falls through to the optional position match.
            If objs Is Nothing Then Return Nothing
            refresh(tr)
            Dim found As VerkehrObj_Base() = objs.getVerkehrObject_ByID(parentType, getAtt(idTag), True)
            If found IsNot Nothing AndAlso found.Length = 1 Then Return found(0)
            If allowPositionMatch Then
                ' The reference-line attribute's position is compared in 2D (Z ignored) with each
                ' candidate's insertion point, within 0.01 drawing units. Candidates must be
                ' exactly parentType and must not be erased. Again only a single hit is accepted;
                ' zero or several give Nothing.
                Dim leader As AttInfo = getAttLike(leaderPattern)
                If leader IsNot Nothing Then
                    Dim hits As New List(Of VerkehrObj_Base)
                    For Each o As VerkehrObj_Base In objs.VerkehrObjArr
                        If o.GetType Is parentType AndAlso o.GeomObjID.IsValid AndAlso Not o.GeomObjID.IsErased Then
                            Dim br As BlockReference = TryCast(tr.GetObject(o.GeomObjID, OpenMode.ForRead), BlockReference)
                            If br IsNot Nothing AndAlso New Point2d(br.Position.X, br.Position.Y).GetDistanceTo(New Point2d(leader.Position.X, leader.Position.Y)) <= 0.01 Then hits.Add(o)
                        End If
                    Next
                    If hits.Count = 1 Then Return hits(0)
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>Replaces the block of the reference by its grey variant (created from the colour block if missing).</summary>
        Public Function convertToGrey2D(AcadDoc As Document, TrAct As Transaction, SymbolDir As String, AppsPath As String, ReportErrors As Boolean) As Boolean
            Try
                ' Throwing here sends a wrong state through the same catch and report path as
                ' drawing errors. SymbolDir and AppsPath are not used by this method.
                If isGreySymbol2D <> GreyState.colorsymbol Then Throw New InvalidOperationException("kein farbiges Verkehrssymbol")
                Dim br As BlockReference = CType(TrAct.GetObject(pGeomObjID, OpenMode.ForWrite), BlockReference)
                ' An existing definition with the grey name is reused as it is. Otherwise a new
                ' one is built from the definition this reference currently uses.
                Dim greyId As ObjectId = VerkehrObjFunctions.getGreyBlockDef(TrAct, AcadDoc.Database, br.BlockTableRecord, VerkehrObjFunctions.greyBlockName(BlockName))
                ' Only this reference is switched; other references to the colour block keep it.
                ' Updating the cached name makes isGreySymbol2D report greysymbol from now on, for
                ' example "VT_VZ_205" becomes "VT_VZ_205_SW".
                br.BlockTableRecord = greyId
                BlockName = VerkehrObjFunctions.greyBlockName(BlockName)
                Return True
            Catch ex As Exception
                ' The message goes out only when ReportErrors is set. Either way the caller
                ' receives False and decides about the transaction.
                If ReportErrors Then Global.TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Block '" & BlockName & "' konnte nicht in Grau umgewandelt werden: " & ex.Message, "TORTERIO.HMap.HMapVerkDB2.VerkehrObj_Base.convertToGrey2D", ex, Global.TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention, False, Nothing)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Replaces the grey block of the reference by its colour block: from the drawing, else from
        ''' the symbol file found in the symbol folders.
        ''' </summary>
        Public Function convertToColor2D(AcadDoc As Document, TrAct As Transaction, SymbolDir As String, AppsPath As String, ReportErrors As Boolean) As Boolean
            Try
                If isGreySymbol2D <> GreyState.greysymbol Then Throw New InvalidOperationException("kein graues Verkehrssymbol")
                ' The colour name is the grey name without its suffix, for example "VT_VZ_205_SW"
                ' gives "VT_VZ_205". getColorBlockDef looks in the drawing's block table first and
                ' only then loads the symbol file into the drawing.
                Dim colorName As String = VerkehrObjFunctions.colorBlockName(BlockName)
                Dim colorId As ObjectId = VerkehrObjFunctions.getColorBlockDef(TrAct, AcadDoc.Database, colorName, SymbolDir, AppsPath)
                ' A Null ID means neither the drawing nor any symbol folder had the block. The
                ' exception carries this reason into the catch below.
                If colorId.IsNull Then Throw New FileNotFoundException("Farbiger Block '" & colorName & "' weder in der Zeichnung noch in den Symbolpfaden")
                Dim br As BlockReference = CType(TrAct.GetObject(pGeomObjID, OpenMode.ForWrite), BlockReference)
                br.BlockTableRecord = colorId
                BlockName = colorName
                Return True
            Catch ex As Exception
                If ReportErrors Then Global.TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Block '" & BlockName & "' konnte nicht in Farbe umgewandelt werden: " & ex.Message, "TORTERIO.HMap.HMapVerkDB2.VerkehrObj_Base.convertToColor2D", ex, Global.TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention, False, Nothing)
                Return False
            End Try
        End Function

    End Class

    ''' <summary>Mounting point (Befestigung/Mast): block with MAST_ID.</summary>
    Public Class VerkehrObj_Mast : Inherits VerkehrObj_Base
        Friend Sub New(id As ObjectId)
            MyBase.New(id)
        End Sub
        ''' <summary>
        ''' The table layout returned here drives ObjID, and getVzFromDB uses it to pick the ID
        ''' attribute and the table.
        ''' </summary>
        Friend Overrides ReadOnly Property KindDef As VerkKindDef
            Get
                Return VerkKindDef.Mast
            End Get
        End Property
    End Class

    ''' <summary>View (Betrachtung): block with MASTSICHT_ID, child of a mast.</summary>
    Public Class VerkehrObj_Betrachtung : Inherits VerkehrObj_Base
        Friend Sub New(id As ObjectId)
            MyBase.New(id)
        End Sub
        Friend Overrides ReadOnly Property KindDef As VerkKindDef
            Get
                Return VerkKindDef.Betrachtung
            End Get
        End Property
        ''' <summary>The mast of this view (by MAST_ID, or by the mast reference line).</summary>
        Public Function getParentObj(TrAct As Transaction, VerkehrObjs As VerkehrObjects, allowPositionMatch As Boolean) As VerkehrObj_Base
            ' The MAST_ID attribute of the view is looked up among the masts. The tag pattern of
            ' the mast reference line comes from HMapVerkPunkt and is only used for the position
            ' match.
            Return findParent(TrAct, VerkehrObjs, GetType(VerkehrObj_Mast), "MAST_ID", Global.TORTERIO.HMap.HMapObjects.HMapVerkPunkt.AttName_VerweisLinie_MAST, allowPositionMatch)
        End Function
    End Class

    ''' <summary>Traffic sign: block with the view reference line, child of a view.</summary>
    Public Class VerkehrObj_VZ : Inherits VerkehrObj_Base
        Friend Sub New(id As ObjectId)
            MyBase.New(id)
        End Sub
        Friend Overrides ReadOnly Property KindDef As VerkKindDef
            Get
                Return VerkKindDef.VZ
            End Get
        End Property
        ''' <summary>The view of this sign (by MASTSICHT_ID, or by the view reference line).</summary>
        Public Function getParentObj(TrAct As Transaction, VerkehrObjs As VerkehrObjects, allowPositionMatch As Boolean) As VerkehrObj_Base
            Return findParent(TrAct, VerkehrObjs, GetType(VerkehrObj_Betrachtung), "MASTSICHT_ID", Global.TORTERIO.HMap.HMapObjects.HMapVerkPunkt.AttName_VerweisLinie_MASTSICHT, allowPositionMatch)
        End Function
    End Class

    ''' <summary>Road marking (Bodenmarkierung): a marking block or one part of a marking line/area.</summary>
    Public MustInherit Class VerkehrObj_BMBase : Inherits VerkehrObj_Base
        ''' <summary>
        ''' The subclass constructor sets this key: a point marking uses its own handle, a line/area
        ''' part uses the key from its XData. saveRow stores it as group_id.
        ''' </summary>
        Protected pGroupID As String = ""
        Friend Sub New(id As ObjectId)
            MyBase.New(id)
        End Sub
        Public Overrides ReadOnly Property isTypeBM As Boolean
            Get
                Return True
            End Get
        End Property
        ''' <summary>Key shared by all parts of one marking.</summary>
        Public ReadOnly Property HMapInternalBMGroupID As String
            Get
                Return pGroupID
            End Get
        End Property
        ''' <summary>Name of the block that shows the marking; empty while it is not a block.</summary>
        Public MustOverride ReadOnly Property BlockName2D As String
        ''' <summary>Makes the marking a block and writes it to DirectoryUserBM; the block reference's ID (Null on failure).</summary>
        Public MustOverride Function convertBMtoBlock(ed As Editor) As ObjectId
        ''' <summary>
        ''' Each implementation inserts one verk_bm row per object through the caller's Npgsql
        ''' transaction, reading the entity through the caller's drawing transaction.
        ''' </summary>
        Friend MustOverride Sub saveRow(tr As Transaction, conn As NpgsqlConnection, tx As NpgsqlTransaction)

        ''' <summary>Writes the block definition as BlockName2D.DWG into DirectoryUserBM (when that folder is set and exists).</summary>
        Protected Shared Sub exportToUserDir(db As Database, btrId As ObjectId, name As String)
            ' When the folder setting is blank or the folder does not exist, nothing is written
            ' and no error is raised.
            Dim dir As String = VerkehrConfig.DirectoryUserBM
            If dir.Trim = "" OrElse Not Directory.Exists(dir) Then Return
            ' Wblock copies the block definition into a new side database, which is saved as
            ' "<name>.DWG" in the current DWG format and disposed by Using.
            Using wdb As Database = db.Wblock(btrId)
                wdb.SaveAs(Path.Combine(dir, name & ".DWG"), DwgVersion.Current)
            End Using
        End Sub
    End Class

    ''' <summary>Road marking that is a block (marking symbol or ground text with TEXTSPLIT).</summary>
    Public Class VerkehrObj_BMPoint : Inherits VerkehrObj_BMBase
        Friend Sub New(id As ObjectId)
            MyBase.New(id)
            ' A point marking's group key is its own handle as text, so every marking block forms
            ' a group of one.
            pGroupID = id.Handle.ToString
        End Sub
        Public Overrides ReadOnly Property BlockName2D As String
            Get
                Return BlockName
            End Get
        End Property
        ''' <summary>
        ''' A point marking is already a block, so the drawing is not changed. The document is
        ''' locked and a transaction opened only to reach the reference's definition for the export,
        ''' and the object's own ID is returned.
        ''' </summary>
        Public Overrides Function convertBMtoBlock(ed As Editor) As ObjectId
            Dim doc As Document = ed.Document
            Using docLock As DocumentLock = doc.LockDocument()
                Using tr As Transaction = doc.TransactionManager.StartTransaction()
                    Dim br As BlockReference = CType(tr.GetObject(pGeomObjID, OpenMode.ForRead), BlockReference)
                    exportToUserDir(doc.Database, br.BlockTableRecord, BlockName)
                    tr.Commit()
                End Using
            End Using
            Return pGeomObjID
        End Function
        Friend Overrides Sub saveRow(tr As Transaction, conn As NpgsqlConnection, tx As NpgsqlTransaction)
            ' refresh runs before the insert so the row carries the current block name, layer and
            ' placement. bm_kind is the literal 'POINT', type_id is the TEXTSPLIT text ("" when
            ' absent) and vertices is empty. The values after the SQL follow the order of the
            ' placeholders @p0 to @p7.
            refresh(tr)
            DBConn.newCommand(conn, tx, "INSERT INTO verk_bm (group_id, bm_kind, type_id, block_name, layer_name, geom_x, geom_y, rotation, vertices) VALUES (@p0, 'POINT', @p1, @p2, @p3, @p4, @p5, @p6, @p7)",
                pGroupID, getAtt("TEXTSPLIT"), BlockName, LayerName, Position.X, Position.Y, Rotation, "").ExecuteNonQuery()
        End Sub
    End Class

    ''' <summary>
    ''' One entity of a marking line or area (entities tagged by the HMap traffic objects: XData
    ''' "HMapSig" with the key, or XData under the key's own application name).
    ''' </summary>
    Public Class VerkehrObj_BMGeom : Inherits VerkehrObj_BMBase
        ''' <summary>
        ''' Filled by getObjectsFromDWG from the XData read by getBMGroup. saveRow falls back to the
        ''' entity's type name when BMKind is empty.
        ''' </summary>
        Friend BMKind As String = ""
        Friend TypeID As String = ""
        Friend Sub New(id As ObjectId, groupId As String)
            MyBase.New(id)
            pGroupID = groupId
        End Sub
        Public Overrides ReadOnly Property BlockName2D As String
            Get
                ' Line and area parts are not blocks, so they have no block name until
                ' convertBMtoBlock turns the whole marking into one.
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' Puts all entities of the marking into a new block "BM_&lt;key&gt;", replaces them by one
        ''' reference at their lower left corner and writes the block to DirectoryUserBM.
        ''' </summary>
        Public Overrides Function convertBMtoBlock(ed As Editor) As ObjectId
            ' The whole model space is scanned for entities with the same group key, so calling
            ' this on any one part converts the complete marking. After conversion the originals
            ' are erased, so a second call on another part of the same marking finds nothing.
            Dim doc As Document = ed.Document
            Dim db As Database = doc.Database
            Using docLock As DocumentLock = doc.LockDocument()
                Using tr As Transaction = doc.TransactionManager.StartTransaction()
                    Dim ms As BlockTableRecord = CType(tr.GetObject(VerkehrObjFunctions.getModelSpaceId(tr, db), OpenMode.ForWrite), BlockTableRecord)
                    Dim ents As New List(Of Entity)
                    For Each id As ObjectId In ms
                        Dim ent As Entity = TryCast(tr.GetObject(id, OpenMode.ForRead), Entity)
                        If ent IsNot Nothing AndAlso Not ent.IsErased AndAlso VerkehrObjFunctions.getBMGroup(ent) = pGroupID Then ents.Add(ent)
                    Next
                    ' Returning inside Using disposes the transaction without Commit, so nothing
                    ' is changed when no parts are found.
                    If ents.Count = 0 Then Return ObjectId.Null
                    ' The extents of all parts are merged, and their minimum corner becomes the
                    ' insertion point. For example, parts spanning (10,5)-(30,8) and
                    ' (12,2)-(14,20) give extents (10,2)-(30,20) and the base point (10,2), with Z
                    ' taken from the lowest part.
                    Dim ext As Extents3d = ents(0).GeometricExtents
                    For Each ent As Entity In ents.Skip(1)
                        ext.AddExtents(ent.GeometricExtents)
                    Next
                    Dim basePnt As Point3d = ext.MinPoint
                    Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable)
                    ' Every character outside letters, digits, underscore and hyphen becomes "_",
                    ' so the key "A B.1" gives "BM_A_B_1". If that name is taken, uniqueBlockName
                    ' returns "BM_A_B_1_2".
                    Dim name As String = VerkehrObjFunctions.uniqueBlockName(bt, "BM_" & System.Text.RegularExpressions.Regex.Replace(pGroupID, "[^A-Za-z0-9_\-]", "_"))
                    Dim btr As New BlockTableRecord()
                    btr.Name = name
                    btr.Origin = Point3d.Origin
                    Dim btrId As ObjectId = bt.Add(btr)
                    tr.AddNewlyCreatedDBObject(btr, True)
                    ' Moving each clone by the vector from the base point to the origin makes the
                    ' block geometry relative to its origin. A reference at basePnt with scale 1
                    ' and no rotation then shows the parts exactly where the originals were.
                    Dim toOrigin As Matrix3d = Matrix3d.Displacement(basePnt.GetVectorTo(Point3d.Origin))
                    For Each ent As Entity In ents
                        Dim copy As Entity = CType(ent.Clone(), Entity)
                        copy.TransformBy(toOrigin)
                        btr.AppendEntity(copy)
                        tr.AddNewlyCreatedDBObject(copy, True)
                    Next
                    Dim br As New BlockReference(basePnt, btrId)
                    ' The reference goes on the first part's layer; the clones inside the block
                    ' keep their own layers.
                    br.LayerId = ents(0).LayerId
                    Dim brId As ObjectId = ms.AppendEntity(br)
                    tr.AddNewlyCreatedDBObject(br, True)
                    ' The originals are erased only after the clones and the reference exist, all
                    ' in one transaction. They were opened for read in the scan, so each is
                    ' upgraded first.
                    For Each ent As Entity In ents
                        ent.UpgradeOpen()
                        ent.Erase()
                    Next
                    ' The exported file has the same name as the new block, including any numeric
                    ' suffix added by uniqueBlockName.
                    exportToUserDir(db, btrId, name)
                    tr.Commit()
                    Return brId
                End Using
            End Using
        End Function

        Friend Overrides Sub saveRow(tr As Transaction, conn As NpgsqlConnection, tx As NpgsqlTransaction)
            ' The vertices are written as "x y" pairs joined by ";". The "R" format with the
            ' invariant culture keeps the round-trip value with a "." decimal point on any locale,
            ' so a polyline (1.5,2),(3,4.25) gives "1.5 2;3 4.25".
            Dim ent As Entity = CType(tr.GetObject(pGeomObjID, OpenMode.ForRead), Entity)
            Dim pts As List(Of Point3d) = VerkehrObjFunctions.entityVertices(ent)
            Dim verts As String = String.Join(";", pts.Select(Function(p) p.X.ToString("R", CultureInfo.InvariantCulture) & " " & p.Y.ToString("R", CultureInfo.InvariantCulture)))
            Dim first As Object = Nothing, firstY As Object = Nothing
            ' geom_x and geom_y take the first vertex. With no vertices both stay Nothing.
            If pts.Count > 0 Then first = pts(0).X : firstY = pts(0).Y
            ' bm_kind falls back to the .NET type name of the entity (for example "Polyline") when
            ' no kind was read from XData. block_name is '' and rotation is 0.
            DBConn.newCommand(conn, tx, "INSERT INTO verk_bm (group_id, bm_kind, type_id, block_name, layer_name, geom_x, geom_y, rotation, vertices) VALUES (@p0, @p1, @p2, '', @p3, @p4, @p5, 0, @p6)",
                pGroupID, If(BMKind = "", ent.GetType.Name, BMKind), TypeID, ent.Layer, first, firstY, verts).ExecuteNonQuery()
        End Sub
    End Class

    ''' <summary>The traffic objects found in a drawing.</summary>
    Public Class VerkehrObjects
        ''' <summary>
        ''' The list is only filled through the Friend Add. VerkehrObjArr hands out a new array on
        ''' each call, so callers can iterate while they change the drawing without altering the
        ''' list.
        ''' </summary>
        Private ReadOnly pList As New List(Of VerkehrObj_Base)

        Friend Sub Add(o As VerkehrObj_Base)
            pList.Add(o)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return pList.Count
            End Get
        End Property

        Public ReadOnly Property VerkehrObjArr As VerkehrObj_Base()
            Get
                Return pList.ToArray
            End Get
        End Property

        ''' <summary>The objects of that type whose own ID equals ID (trimmed); Nothing when there is none.</summary>
        Public Function getVerkehrObject_ByID(ObjType As Type, ID As String, IgnoreCase As Boolean) As VerkehrObj_Base()
            ' A Nothing or blank ID returns Nothing, so objects without an ID never match one
            ' another. The type test is exact (GetType Is), so asking for VerkehrObj_Base finds
            ' nothing. Several hits are all returned; findParent treats them as ambiguous, and
            ' getVzFromDB erases them all when replacing.
            If ID Is Nothing OrElse ID.Trim = "" Then Return Nothing
            Dim cmp As StringComparison = If(IgnoreCase, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)
            Dim found As VerkehrObj_Base() = pList.Where(Function(o) o.GetType Is ObjType AndAlso String.Equals(o.ObjID, ID.Trim, cmp)).ToArray
            If found.Length = 0 Then Return Nothing
            Return found
        End Function
    End Class

    ''' <summary>Functions of the module on the drawing: find, draw, link and classify traffic objects.</summary>
    Public NotInheritable Class VerkehrObjFunctions

        ''' <summary>
        ''' greyBlockName appends this suffix, colorBlockName strips it, and isGreyBlockName tests
        ''' for it ignoring case.
        ''' </summary>
        Friend Const GreySuffix As String = "_SW"
        ''' <summary>
        ''' This AutoCAD colour index is set on every entity copied into a newly built grey block
        ''' definition.
        ''' </summary>
        Friend Const GreyColorIndex As Short = 8
        ''' <summary>
        ''' This registered application name heads the XData that links a reference line with its
        ''' attribute. ensureRegApp must have added it to the drawing before any XData under this
        ''' name is written.
        ''' </summary>
        Friend Const VerweisLinieApp As String = "HMAPVERK_VERWEIS"
        Private Const SrcName As String = "TORTERIO.HMap.HMapVerkDB2.VerkehrObjFunctions."

        ''' <summary>Symbol files found by init: block name (upper case) -> file.</summary>
        Private Shared ReadOnly pSymbolFiles As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>
        ''' These patterns are tested with Like against upper-cased colour names.
        ''' </summary>
        Private Shared ReadOnly pBlockPatterns As String() = {"AL_AL_MAST*", "VT_VZ_*", "VT_BM_*"}

        ''' <summary>
        ''' Registers the traffic symbols (*.dwg) in the given folders. False when none of the
        ''' folders exists.
        ''' </summary>
        Public Shared Function init(SearchPaths As Collection, SearchOpt As FileIO.SearchOption) As Boolean
            ' The dictionary is cleared first, so a call with no usable folder, or with
            ' SearchPaths Nothing, leaves no symbols registered.
            pSymbolFiles.Clear()
            Dim anyDir As Boolean = False
            If SearchPaths Is Nothing Then Return False
            For Each p As Object In SearchPaths
                Dim dir As String = CStr(p)
                If String.IsNullOrEmpty(dir) OrElse Not Directory.Exists(dir) Then Continue For
                anyDir = True
                ' The Microsoft.VisualBasic.FileIO option is mapped to the System.IO option, so
                ' only SearchAllSubDirectories descends into subfolders.
                Dim opt As SearchOption = If(SearchOpt = FileIO.SearchOption.SearchAllSubDirectories, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly)
                For Each f As String In Directory.GetFiles(dir, "*.*", opt)
                    ' All files are listed and the ".dwg" extension is then tested ignoring case.
                    If Not f.EndsWith(".dwg", StringComparison.OrdinalIgnoreCase) Then Continue For
                    Dim name As String = Path.GetFileNameWithoutExtension(f)
                    If Not pSymbolFiles.ContainsKey(name) Then pSymbolFiles.Add(name, f)
                Next
            Next
            Return anyDir
        End Function

        ''' <summary>A registered traffic symbol, or a name of the traffic block families (grey suffix ignored).</summary>
        Public Shared Function isVerkehrBlock(BlockName As String) As Boolean
            If String.IsNullOrEmpty(BlockName) Then Return False
            ' The grey suffix is stripped before both tests, so "VT_VZ_1_SW" is judged as
            ' "VT_VZ_1". A registered symbol file counts even when its name fits none of the
            ' patterns.
            Dim name As String = colorBlockName(BlockName.Trim)
            If pSymbolFiles.ContainsKey(name) Then Return True
            For Each pat As String In pBlockPatterns
                If name.ToUpper Like pat Then Return True
            Next
            Return False
        End Function

        Friend Shared Function isGreyBlockName(name As String) As Boolean
            ' The length test keeps "_SW" alone from counting as grey, since stripping it would
            ' leave an empty name. "X_SW" still counts as grey.
            Return name IsNot Nothing AndAlso name.EndsWith(GreySuffix, StringComparison.OrdinalIgnoreCase) AndAlso name.Length > GreySuffix.Length
        End Function

        Friend Shared Function colorBlockName(name As String) As String
            If isGreyBlockName(name) Then Return name.Substring(0, name.Length - GreySuffix.Length)
            ' A Nothing name becomes "", so callers can use the result without a null test.
            Return If(name, "")
        End Function

        Friend Shared Function greyBlockName(name As String) As String
            ' Stripping before appending keeps the suffix from doubling: "A" and "A_SW" both give
            ' "A_SW".
            Return colorBlockName(name) & GreySuffix
        End Function

        Friend Shared Function getBlockRefName(tr As Transaction, br As BlockReference) As String
            ' A dynamic block reference may point to an anonymous definition;
            ' DynamicBlockTableRecord gives the named definition it was made from.
            Dim btrId As ObjectId = If(br.IsDynamicBlock, br.DynamicBlockTableRecord, br.BlockTableRecord)
            Return CType(tr.GetObject(btrId, OpenMode.ForRead), BlockTableRecord).Name
        End Function

        Friend Shared Function getModelSpaceId(tr As Transaction, db As Database) As ObjectId
            Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
            Return bt(BlockTableRecord.ModelSpace)
        End Function

        ''' <summary>
        ''' The base name is returned when it is free. Otherwise i is raised before use, so the
        ''' first candidate is baseName_2, then _3, and so on until one is free.
        ''' </summary>
        Friend Shared Function uniqueBlockName(bt As BlockTable, baseName As String) As String
            Dim name As String = baseName
            Dim i As Integer = 1
            While bt.Has(name)
                i += 1
                name = baseName & "_" & i.ToString
            End While
            Return name
        End Function

        ''' <summary>The grey block definition: from the drawing, or made from the colour block with all entities grey.</summary>
        Friend Shared Function getGreyBlockDef(tr As Transaction, db As Database, colorBtrId As ObjectId, greyName As String) As ObjectId
            Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
            ' An existing grey definition is reused unchanged, even when the colour definition has
            ' changed since it was made.
            If bt.Has(greyName) Then Return bt(greyName)
            Dim src As BlockTableRecord = CType(tr.GetObject(colorBtrId, OpenMode.ForRead), BlockTableRecord)
            Dim dst As New BlockTableRecord()
            dst.Name = greyName
            dst.Origin = src.Origin
            bt.UpgradeOpen()
            Dim id As ObjectId = bt.Add(dst)
            tr.AddNewlyCreatedDBObject(dst, True)
            ' Only the top-level entities of the colour definition are cloned and set to the grey
            ' colour index. Anything not an Entity is skipped.
            For Each entId As ObjectId In src
                Dim ent As Entity = TryCast(tr.GetObject(entId, OpenMode.ForRead), Entity)
                If ent Is Nothing Then Continue For
                Dim copy As Entity = CType(ent.Clone(), Entity)
                copy.ColorIndex = GreyColorIndex
                dst.AppendEntity(copy)
                tr.AddNewlyCreatedDBObject(copy, True)
            Next
            Return id
        End Function

        ''' <summary>The colour block definition: from the drawing, else read from its symbol file; Null if neither exists.</summary>
        Friend Shared Function getColorBlockDef(tr As Transaction, db As Database, colorName As String, SymbolDir As String, AppsPath As String) As ObjectId
            Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
            ' The drawing's own definition wins over the symbol file.
            If bt.Has(colorName) Then Return bt(colorName)
            Dim file As String = findSymbolFile(colorName, SymbolDir, AppsPath)
            If file Is Nothing Then Return ObjectId.Null
            ' The symbol file is read into a side database without a document. db.Insert makes the
            ' whole file a block definition named colorName in the drawing, and Using disposes the
            ' side database afterwards.
            Using srcDb As New Database(False, True)
                srcDb.ReadDwgFile(file, FileOpenMode.OpenForReadAndAllShare, True, "")
                Return db.Insert(colorName, srcDb, True)
            End Using
        End Function

        ''' <summary>Symbol file of a block: registered by init, else searched in the symbol folder and the user's sign folder.</summary>
        Friend Shared Function findSymbolFile(blockName As String, SymbolDir As String, AppsPath As String) As String
            Dim f As String = Nothing
            ' A registered path is used only while that file still exists. Otherwise each symbol
            ' folder is searched with its subfolders for a file named exactly "<blockName>.dwg",
            ' ignoring case, and the first hit in folder order wins.
            If pSymbolFiles.TryGetValue(blockName, f) AndAlso File.Exists(f) Then Return f
            For Each dir As String In symbolDirs(SymbolDir, AppsPath)
                If Not Directory.Exists(dir) Then Continue For
                Dim hit As String = Directory.GetFiles(dir, "*.*", SearchOption.AllDirectories).FirstOrDefault(
                    Function(x) String.Equals(Path.GetFileName(x), blockName & ".dwg", StringComparison.OrdinalIgnoreCase))
                If hit IsNot Nothing Then Return hit
            Next
            Return Nothing
        End Function

        ''' <summary>Symbol folders: the symbol folder (with &lt;TORTERIOAcadAppsPath&gt; replaced), the user's sign folder, the folders of init.</summary>
        Friend Shared Function symbolDirs(SymbolDir As String, AppsPath As String) As String()
            Dim dirs As New List(Of String)
            ' The placeholder is replaced ignoring case, at every occurrence. The folder order is:
            ' symbol folder, the user's sign folder, then the folders of the registered files,
            ' each added once.
            If Not String.IsNullOrEmpty(SymbolDir) Then dirs.Add(Replace(SymbolDir, "<TORTERIOAcadAppsPath>", If(AppsPath, ""), 1, -1, CompareMethod.Text))
            If VerkehrConfig.DirectoryUserVZ.Trim <> "" Then dirs.Add(VerkehrConfig.DirectoryUserVZ.Trim)
            For Each f As String In pSymbolFiles.Values
                Dim d As String = Path.GetDirectoryName(f)
                If Not dirs.Contains(d) Then dirs.Add(d)
            Next
            Return dirs.ToArray
        End Function

        ''' <summary>Road-marking group key of an entity: the key in its "HMapSig" XData of a traffic line/area; "" if none.</summary>
        Friend Shared Function getBMGroup(ent As Entity) As String
            ' This overload discards the kind and type ID and returns only the group key.
            Dim kind As String = "", typeId As String = ""
            Return getBMGroup(ent, kind, typeId)
        End Function

        Friend Shared Function getBMGroup(ent As Entity, ByRef kind As String, ByRef typeId As String) As String
            Dim rb As ResultBuffer = ent.XData
            If rb Is Nothing Then Return ""
            Dim vals As TypedValue() = rb.AsArray
            For i As Integer = 0 To vals.Length - 1
                ' An XData group of the application "HMapSig" (name compared ignoring case) counts
                ' only when at least two values follow it: the key at i+1 and the kind at i+2.
                ' Kinds other than the three listed are passed over and the scan goes on.
                If vals(i).TypeCode = 1001 AndAlso String.Equals(CStr(vals(i).Value), "HMapSig", StringComparison.OrdinalIgnoreCase) AndAlso i + 2 < vals.Length Then
                    Dim k As String = CStr(vals(i + 2).Value)
                    If k = "HMapVerkehrLinie" OrElse k = "HMapVerkehrFlaeche" OrElse k = "HMapParkplatzFlaeche" Then
                        kind = k
                        ' The type ID is taken from i+3 unless that value is missing or already
                        ' begins another application's group. For example, [1001 "HMapSig", 1000
                        ' "G42", 1000 "HMapVerkehrLinie", 1000 "T7"] returns "G42" with kind
                        ' "HMapVerkehrLinie" and type ID "T7".
                        typeId = If(i + 3 < vals.Length AndAlso vals(i + 3).TypeCode <> 1001, CStr(vals(i + 3).Value), "")
                        Return CStr(vals(i + 1).Value)
                    End If
                End If
            Next
            Return ""
        End Function

        ''' <summary>Vertices of a line/area entity (for the database row).</summary>
        Friend Shared Function entityVertices(ent As Entity) As List(Of Point3d)
            ' Polyline and Line are both Curves, so their branches must come before the Curve
            ' branch, or a polyline would give only its end points. Other curves give start and
            ' end point, which coincide for a closed curve such as a circle. Any other entity
            ' gives its extents' corners.
            Dim pts As New List(Of Point3d)
            If TypeOf ent Is Polyline Then
                Dim pl As Polyline = DirectCast(ent, Polyline)
                For i As Integer = 0 To pl.NumberOfVertices - 1
                    pts.Add(pl.GetPoint3dAt(i))
                Next
            ElseIf TypeOf ent Is Line Then
                pts.Add(DirectCast(ent, Line).StartPoint)
                pts.Add(DirectCast(ent, Line).EndPoint)
            ElseIf TypeOf ent Is Curve Then
                pts.Add(DirectCast(ent, Curve).StartPoint)
                pts.Add(DirectCast(ent, Curve).EndPoint)
            Else
                Dim ext As Extents3d = ent.GeometricExtents
                pts.Add(ext.MinPoint)
                pts.Add(ext.MaxPoint)
            End If
            Return pts
        End Function

        ''' <summary>
        ''' Collects the traffic objects of the drawing: masts, views and signs (by their ID and
        ''' reference-line attributes), marking blocks (TEXTSPLIT or VT_BM_ name) and the parts of
        ''' marking lines/areas. onlyModelSpace: model space, else also paper space. showReport
        ''' writes the counts to the command line.
        ''' </summary>
        Public Shared Function getObjectsFromDWG(AcadDoc As Document, TrAct As Transaction, onlyModelSpace As Boolean, showReport As Boolean) As VerkehrObjects
            Dim res As New VerkehrObjects
            Dim db As Database = AcadDoc.Database
            Dim bt As BlockTable = CType(TrAct.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
            ' Model space is always scanned. Paper space means only the block record named
            ' BlockTableRecord.PaperSpace, not the records of other layouts.
            Dim spaces As New List(Of ObjectId) From {bt(BlockTableRecord.ModelSpace)}
            If Not onlyModelSpace AndAlso bt.Has(BlockTableRecord.PaperSpace) Then spaces.Add(bt(BlockTableRecord.PaperSpace))
            For Each spaceId As ObjectId In spaces
                Dim space As BlockTableRecord = CType(TrAct.GetObject(spaceId, OpenMode.ForRead), BlockTableRecord)
                For Each id As ObjectId In space
                    Dim ent As Entity = TryCast(TrAct.GetObject(id, OpenMode.ForRead), Entity)
                    If ent Is Nothing OrElse ent.IsErased Then Continue For
                    Dim br As BlockReference = TryCast(ent, BlockReference)
                    If br IsNot Nothing Then
                        Dim o As VerkehrObj_Base = Nothing
                        ' References that fit none of the three point kinds are probed as point
                        ' markings: they count if they have a TEXTSPLIT attribute or if their
                        ' colour name fits VT_BM_*, which includes grey variants. Any other block
                        ' is ignored.
                        Select Case Global.TORTERIO.HMap.HMapObjects.HMapVerkPunkt.getVerkehrBlockType(TrAct, br)
                            Case Global.TORTERIO.HMap.HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.Befestigung
                                o = New VerkehrObj_Mast(id)
                            Case Global.TORTERIO.HMap.HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.Betrachtung
                                o = New VerkehrObj_Betrachtung(id)
                            Case Global.TORTERIO.HMap.HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.VerkehrsZeichen
                                o = New VerkehrObj_VZ(id)
                        End Select
                        If o Is Nothing Then
                            Dim name As String = getBlockRefName(TrAct, br)
                            Dim probe As New VerkehrObj_BMPoint(id)
                            probe.readBlock(TrAct, br)
                            If probe.getAttLike("TEXTSPLIT") IsNot Nothing OrElse colorBlockName(name).ToUpper Like "VT_BM_*" Then o = probe
                        End If
                        If o IsNot Nothing Then
                            ' Masts, views and signs have not been read yet, so their BlockName is
                            ' empty here; the marking probe was already read above.
                            If o.BlockName = "" Then o.readBlock(TrAct, br)
                            res.Add(o)
                        End If
                    Else
                        Dim kind As String = "", typeId As String = ""
                        ' A non-block entity is kept only when getBMGroup finds a key. Each such
                        ' entity becomes its own object, and the parts of one marking share the
                        ' key.
                        Dim g As String = getBMGroup(ent, kind, typeId)
                        If g <> "" Then res.Add(New VerkehrObj_BMGeom(id, g) With {.BMKind = kind, .TypeID = typeId, .LayerName = ent.Layer})
                    End If
                Next
            Next
            If showReport Then
                Dim objs As VerkehrObj_Base() = res.VerkehrObjArr
                ' The marking count covers both point markings and line/area parts, since both
                ' derive from VerkehrObj_BMBase.
                Global.TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCrLf & "Verkehrsobjekte: " & objs.Length.ToString &
                    " (Masten " & objs.OfType(Of VerkehrObj_Mast).Count.ToString &
                    ", Betrachtungen " & objs.OfType(Of VerkehrObj_Betrachtung).Count.ToString &
                    ", Verkehrszeichen " & objs.OfType(Of VerkehrObj_VZ).Count.ToString &
                    ", Bodenmarkierungen " & objs.OfType(Of VerkehrObj_BMBase).Count.ToString & ")", True, True, True)
            End If
            Return res
        End Function

        ''' <summary>
        ''' Draws the reference line of a reference attribute: a line on the block's layer from the
        ''' attribute's position to the block's insertion point. The line and the attribute point
        ''' at each other through XData ("HMAPVERK_VERWEIS"), so a later call moves the same line;
        ''' when both points coincide the line is removed. updateDrawOrder puts the line at the bottom.
        ''' </summary>
        Public Shared Sub updateVerweisLinie(AcadDoc As Document, TrAct As Transaction, ModSp As BlockTableRecord, BlRef As BlockReference, AttRef As AttributeReference, updateDrawOrder As Boolean)
            Dim db As Database = AcadDoc.Database
            ' The application is registered before any XData below is written under its name.
            ensureRegApp(TrAct, db, VerweisLinieApp)
            Dim ln As Line = findVerweisLinie(TrAct, db, AttRef)
            Dim p1 As Point3d = AttRef.Position
            Dim p2 As Point3d = BlRef.Position
            ' The attribute is made writable because its XData may be rewritten below.
            If Not AttRef.IsWriteEnabled Then AttRef.UpgradeOpen()
            ' Points closer than 0.000001 need no line. An existing line is erased and the
            ' attribute's XData is reduced to the bare application name, so findVerweisLinie finds
            ' nothing afterwards. With no line, nothing happens.
            If p1.DistanceTo(p2) < 0.000001 Then
                If ln IsNot Nothing Then
                    ln.UpgradeOpen()
                    ln.Erase()
                    AttRef.XData = New ResultBuffer(New TypedValue(1001, VerweisLinieApp))
                End If
                Return
            End If
            If ln Is Nothing Then
                ln = New Line(p1, p2)
                ln.LayerId = BlRef.LayerId
                If Not ModSp.IsWriteEnabled Then ModSp.UpgradeOpen()
                ModSp.AppendEntity(ln)
                TrAct.AddNewlyCreatedDBObject(ln, True)
                ' The line records the block handle and the attribute tag, and the attribute
                ' records the line handle. The next call finds and moves this same line instead of
                ' drawing another.
                ln.XData = New ResultBuffer(New TypedValue(1001, VerweisLinieApp), New TypedValue(1000, BlRef.Handle.ToString), New TypedValue(1000, AttRef.Tag))
                AttRef.XData = New ResultBuffer(New TypedValue(1001, VerweisLinieApp), New TypedValue(1000, ln.Handle.ToString))
            Else
                ln.UpgradeOpen()
                ln.StartPoint = p1
                ln.EndPoint = p2
                ln.LayerId = BlRef.LayerId
            End If
            If updateDrawOrder Then
                ' Moving the line to the bottom of the draw order keeps the symbols drawn above
                ' it.
                Dim dot As DrawOrderTable = CType(TrAct.GetObject(ModSp.DrawOrderTableId, OpenMode.ForWrite), DrawOrderTable)
                Dim ids As New ObjectIdCollection
                ids.Add(ln.ObjectId)
                dot.MoveToBottom(ids)
            End If
        End Sub

        Friend Shared Sub ensureRegApp(tr As Transaction, db As Database, appName As String)
            ' The table is upgraded to write only when the name is missing, so repeated calls
            ' change nothing.
            Dim rat As RegAppTable = CType(tr.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)
            If rat.Has(appName) Then Return
            rat.UpgradeOpen()
            Dim rec As New RegAppTableRecord()
            rec.Name = appName
            rat.Add(rec)
            tr.AddNewlyCreatedDBObject(rec, True)
        End Sub

        ''' <summary>The reference line recorded in the attribute's XData, if it still exists.</summary>
        Friend Shared Function findVerweisLinie(tr As Transaction, db As Database, attRef As AttributeReference) As Line
            Dim rb As ResultBuffer = attRef.XData
            If rb Is Nothing Then Return Nothing
            Dim vals As TypedValue() = rb.AsArray
            ' Only the first group with this application name followed by a string is used. Its
            ' hex handle is parsed, for example "2A3F" gives 10815, and looked up without creating
            ' an ID. Parse or lookup errors, an erased line or an object that is not a Line all
            ' give Nothing.
            For i As Integer = 0 To vals.Length - 2
                If vals(i).TypeCode = 1001 AndAlso CStr(vals(i).Value) = VerweisLinieApp AndAlso vals(i + 1).TypeCode = 1000 Then
                    Try
                        Dim id As ObjectId = db.GetObjectId(False, New Handle(Convert.ToInt64(CStr(vals(i + 1).Value), 16)), 0)
                        If id.IsNull OrElse id.IsErased Then Return Nothing
                        Return TryCast(tr.GetObject(id, OpenMode.ForRead), Line)
                    Catch ex As Exception
                        Return Nothing
                    End Try
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Draws the masts, views and signs of the database into model space as blocks with their
        ''' attributes and reference lines (parents first). replaceExisting: an object already in
        ''' the drawing with the same ID is replaced, otherwise it is kept and the row skipped.
        ''' askForWindow: only rows inside a window picked by the user. Historic rows are left out.
        ''' With QueryFromDB_convertToGrey the new blocks are turned grey.
        ''' </summary>
        Public Shared Sub getVzFromDB(replaceExisting As Boolean, askForWindow As Boolean, SymbolDir As String, AppsPath As String)
            ' The method always works on the active document.
            Dim doc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
            Dim db As Database = doc.Database
            Dim win As Extents3d? = Nothing
            If askForWindow Then
                Dim r1 As PromptPointResult = doc.Editor.GetPoint(vbCrLf & "Erste Ecke des Abfragebereichs: ")
                If r1.Status <> PromptStatus.OK Then Return
                Dim r2 As PromptPointResult = doc.Editor.GetCorner(vbCrLf & "Gegenüberliegende Ecke: ", r1.Value)
                If r2.Status <> PromptStatus.OK Then Return
                ' Starting from the first point and adding the second gives correct minimum and
                ' maximum corners whatever order the corners were picked in.
                Dim e As New Extents3d(r1.Value, r1.Value)
                e.AddPoint(r2.Value)
                win = e
            End If
            Dim nNew As Integer = 0, nKept As Integer = 0, nMissing As Integer = 0
            Using conn As NpgsqlConnection = DBConn.openConnection()
                ' attributes of all objects, by kind and ID
                Dim atts As New Dictionary(Of String, List(Of VerkehrObj_Base.AttInfo))(StringComparer.OrdinalIgnoreCase)
                Using rd As NpgsqlDataReader = DBConn.newCommand(conn, Nothing, "SELECT obj_kind, obj_id, tag, text_value, pos_x, pos_y FROM verk_attribut").ExecuteReader()
                    While rd.Read()
                        Dim key As String = rd.GetString(0) & "|" & rd.GetString(1)
                        If Not atts.ContainsKey(key) Then atts(key) = New List(Of VerkehrObj_Base.AttInfo)
                        ' When either coordinate column is NULL, the attribute position falls back
                        ' to the origin.
                        atts(key).Add(New VerkehrObj_Base.AttInfo With {.Tag = rd.GetString(2), .Value = rd.GetString(3),
                            .Position = If(rd.IsDBNull(4) OrElse rd.IsDBNull(5), Point3d.Origin, New Point3d(rd.GetDouble(4), rd.GetDouble(5), 0))})
                    End While
                End Using
                ' All kinds are drawn in one locked transaction, so an exception before Commit
                ' leaves none of this run's blocks in the drawing.
                Using docLock As DocumentLock = doc.LockDocument()
                    Using tr As Transaction = doc.TransactionManager.StartTransaction()
                        Dim ms As BlockTableRecord = CType(tr.GetObject(getModelSpaceId(tr, db), OpenMode.ForWrite), BlockTableRecord)
                        ' The existing objects are collected once from model space only.
                        Dim existing As VerkehrObjects = getObjectsFromDWG(doc, tr, True, False)
                        Dim created As New List(Of VerkehrObj_Base)
                        For Each kd As VerkKindDef In VerkKindDef.All
                            ' Only current rows are read: no end date, or an end date after the
                            ' server's current date. Table and column names come from the table
                            ' layout and are inserted as text. The window corners are passed as
                            ' parameters, and BETWEEN includes the border.
                            Dim sql As String = "SELECT " & kd.IdCol & ", " & String.Join(", ", kd.DataCols) & " FROM " & kd.Table & " WHERE (end_date IS NULL OR end_date > current_date)"
                            Dim args As New List(Of Object)
                            If win.HasValue Then
                                sql &= " AND " & kd.XCol & " BETWEEN @p0 AND @p1 AND " & kd.YCol & " BETWEEN @p2 AND @p3"
                                args.AddRange({CObj(win.Value.MinPoint.X), win.Value.MaxPoint.X, win.Value.MinPoint.Y, win.Value.MaxPoint.Y})
                            End If
                            sql &= " ORDER BY " & kd.IdCol
                            ' All rows of a kind are read and the reader is closed before any
                            ' drawing work starts for that kind.
                            Dim rows As New List(Of Object())
                            Using rd As NpgsqlDataReader = DBConn.newCommand(conn, Nothing, sql, args.ToArray).ExecuteReader()
                                While rd.Read()
                                    ' The row layout is the ID column followed by the layout's
                                    ' data columns. The call below reads them as 1 x, 2 y, 3 block
                                    ' name, 4 layer, 5 rotation, 6 scale, so that order has to
                                    ' hold in DataCols.
                                    Dim row(rd.FieldCount - 1) As Object
                                    rd.GetValues(row)
                                    rows.Add(row)
                                End While
                            End Using
                            ' Every layout other than Mast and Betrachtung is drawn as a traffic
                            ' sign.
                            Dim objType As Type = If(kd Is VerkKindDef.Mast, GetType(VerkehrObj_Mast), If(kd Is VerkKindDef.Betrachtung, GetType(VerkehrObj_Betrachtung), GetType(VerkehrObj_VZ)))
                            For Each row As Object() In rows
                                Dim id As String = CStr(row(0))
                                ' The ID is compared ignoring case. Without replaceExisting the
                                ' row is only counted. With it, every match is erased together
                                ' with its reference lines.
                                Dim old As VerkehrObj_Base() = existing.getVerkehrObject_ByID(objType, id, True)
                                If old IsNot Nothing Then
                                    If Not replaceExisting Then
                                        nKept += 1
                                        Continue For
                                    End If
                                    For Each o As VerkehrObj_Base In old
                                        eraseWithVerweisLinien(tr, db, o.GeomObjID)
                                    Next
                                End If
                                Dim rowAtts As List(Of VerkehrObj_Base.AttInfo) = Nothing
                                atts.TryGetValue(kd.Kind & "|" & id, rowAtts)
                                ' When no block is found, the row is counted as missing and
                                ' reported. In replace mode the old blocks of that ID have already
                                ' been erased at this point.
                                Dim brId As ObjectId = insertBlock(doc, tr, ms, CStr(row(3)), CStr(row(4)), New Point3d(CDbl(row(1)), CDbl(row(2)), 0), CDbl(row(5)), CDbl(row(6)), rowAtts, SymbolDir, AppsPath)
                                If brId.IsNull Then
                                    nMissing += 1
                                    Global.TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Block '" & CStr(row(3)) & "' für " & kd.Kind & " '" & id & "' nicht gefunden", SrcName & "getVzFromDB", Nothing, Global.TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention, False, Nothing)
                                    Continue For
                                End If
                                Dim br As BlockReference = CType(tr.GetObject(brId, OpenMode.ForWrite), BlockReference)
                                ' the ID attribute holds the database ID whatever the stored attributes say
                                Dim no As VerkehrObj_Base = If(kd Is VerkKindDef.Mast, New VerkehrObj_Mast(brId), If(kd Is VerkKindDef.Betrachtung, CType(New VerkehrObj_Betrachtung(brId), VerkehrObj_Base), New VerkehrObj_VZ(brId)))
                                no.readBlock(tr, br)
                                no.setAtt(tr, kd.IdAttTag, id)
                                ' Attributes whose upper-cased tag fits "$BLINSLINE_*;*" get a
                                ' reference line from the attribute to the insertion point, moved
                                ' to the bottom of the draw order.
                                For Each attId As ObjectId In br.AttributeCollection
                                    Dim ar As AttributeReference = CType(tr.GetObject(attId, OpenMode.ForWrite), AttributeReference)
                                    If ar.Tag.ToUpper Like "$BLINSLINE_*;*" Then updateVerweisLinie(doc, tr, ms, br, ar, True)
                                Next
                                created.Add(no)
                                nNew += 1
                            Next
                        Next
                        ' Only the blocks drawn in this run are converted. A failed conversion is
                        ' reported and the others continue.
                        If VerkehrConfig.QueryFromDB_convertToGrey Then
                            For Each o As VerkehrObj_Base In created
                                If o.isGreySymbol2D = VerkehrObj_Base.GreyState.colorsymbol Then o.convertToGrey2D(doc, tr, SymbolDir, AppsPath, True)
                            Next
                        End If
                        tr.Commit()
                    End Using
                End Using
            End Using
            ' The summary names the kept and missing counts only when they are not zero.
            Global.TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCrLf & nNew.ToString & " Verkehrsobjekte aus VerkehrDB gezeichnet" &
                If(nKept > 0, ", " & nKept.ToString & " schon in der Zeichnung", "") & If(nMissing > 0, ", " & nMissing.ToString & " ohne Block", ""), True, True, True)
        End Sub

        ''' <summary>Inserts a symbol block with its attribute texts and positions; Null when the block is found nowhere.</summary>
        Private Shared Function insertBlock(doc As Document, tr As Transaction, ms As BlockTableRecord, blockName As String, layerName As String, pos As Point3d, rotation As Double, scale As Double,
                                            atts As List(Of VerkehrObj_Base.AttInfo), SymbolDir As String, AppsPath As String) As ObjectId
            Dim db As Database = doc.Database
            ' When BlockNameToFullName gives nothing, the symbol file path from findSymbolFile is
            ' used. When that is also missing, the caller gets Null.
            Dim fullName As String = Global.TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockNameToFullName(tr, doc, blockName, symbolDirs(SymbolDir, AppsPath), True)
            If String.IsNullOrEmpty(fullName) Then
                Dim file As String = findSymbolFile(blockName, SymbolDir, AppsPath)
                If file Is Nothing Then Return ObjectId.Null
                fullName = file
            End If
            ' An empty layer name falls back to layer "0"; the 7 is passed to createLayer for the
            ' layer.
            Dim layerId As ObjectId = Global.TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(tr, db, If(String.IsNullOrEmpty(layerName), "0", layerName), 7)
            ' A stored scale of 0 is read as 1, and the scale is applied equally to X, Y and Z.
            Dim s As Double = If(scale = 0, 1.0, scale)
            Dim brId As ObjectId = Global.TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(tr, doc, ms, fullName, pos, layerId, New Scale3d(s, s, s), rotation, True)
            If brId.IsNull OrElse Not brId.IsValid Then Return ObjectId.Null
            Dim br As BlockReference = CType(tr.GetObject(brId, OpenMode.ForRead), BlockReference)
            If atts IsNot Nothing AndAlso br.AttributeCollection IsNot Nothing Then
                For Each attId As ObjectId In br.AttributeCollection
                    Dim ar As AttributeReference = CType(tr.GetObject(attId, OpenMode.ForWrite), AttributeReference)
                    ' Each attribute takes the first stored value with the same tag, ignoring
                    ' case. Tags without a stored value keep the text and position given by the
                    ' block definition.
                    Dim a As VerkehrObj_Base.AttInfo = atts.FirstOrDefault(Function(x) String.Equals(x.Tag, ar.Tag, StringComparison.OrdinalIgnoreCase))
                    If a Is Nothing Then Continue For
                    ar.TextString = a.Value
                    Global.TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.setPositionPoint(ar, a.Position)
                Next
            End If
            Return brId
        End Function

        ''' <summary>Erases a block reference and the reference lines of its attributes.</summary>
        Friend Shared Sub eraseWithVerweisLinien(tr As Transaction, db As Database, brId As ObjectId)
            ' A Null or erased ID is ignored. The recorded reference line of each attribute is
            ' erased before the block reference itself.
            If brId.IsNull OrElse brId.IsErased Then Return
            Dim br As BlockReference = CType(tr.GetObject(brId, OpenMode.ForWrite), BlockReference)
            If br.AttributeCollection IsNot Nothing Then
                For Each attId As ObjectId In br.AttributeCollection
                    Dim ar As AttributeReference = CType(tr.GetObject(attId, OpenMode.ForRead), AttributeReference)
                    Dim ln As Line = findVerweisLinie(tr, db, ar)
                    If ln IsNot Nothing Then
                        ln.UpgradeOpen()
                        ln.Erase()
                    End If
                Next
            End If
            br.Erase()
        End Sub

    End Class

End Namespace
