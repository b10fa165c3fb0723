' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices): copying objects from one in-memory
' drawing into another (WblockCloneObjects, Insert of a drawing as a block), with the layers,
' linetypes, text and dimension styles, blocks and registered applications they need.
Imports Teigha.Geometry
Imports Teigha.Runtime

Namespace Teigha.DatabaseServices

    ''' <summary>DXF names of the stand-in's classes (ObjectId.ObjectClass.DxfName and the drawing file).</summary>
    Friend Module DxfNames
        Private ReadOnly sNames As New Dictionary(Of Type, String) From {
            {GetType(Line), "LINE"}, {GetType(Arc), "ARC"}, {GetType(Circle), "CIRCLE"},
            {GetType(Polyline), "LWPOLYLINE"}, {GetType(Polyline2d), "POLYLINE"}, {GetType(Polyline3d), "POLYLINE"},
            {GetType(Vertex2d), "VERTEX"}, {GetType(PolylineVertex3d), "VERTEX"},
            {GetType(DBPoint), "POINT"}, {GetType(DBText), "TEXT"}, {GetType(MText), "MTEXT"},
            {GetType(AttributeDefinition), "ATTDEF"}, {GetType(AttributeReference), "ATTRIB"},
            {GetType(BlockReference), "INSERT"}, {GetType(Hatch), "HATCH"}, {GetType(Face), "3DFACE"},
            {GetType(AlignedDimension), "DIMENSION"}, {GetType(OrdinateDimension), "DIMENSION"},
            {GetType(Viewport), "VIEWPORT"}, {GetType(Spline), "SPLINE"},
            {GetType(BlockTable), "TABLE"}, {GetType(LayerTable), "TABLE"}, {GetType(LinetypeTable), "TABLE"},
            {GetType(TextStyleTable), "TABLE"}, {GetType(DimStyleTable), "TABLE"}, {GetType(RegAppTable), "TABLE"},
            {GetType(BlockTableRecord), "BLOCK_RECORD"}, {GetType(LayerTableRecord), "LAYER"}, {GetType(LinetypeTableRecord), "LTYPE"},
            {GetType(TextStyleTableRecord), "STYLE"}, {GetType(DimStyleTableRecord), "DIMSTYLE"}, {GetType(RegAppTableRecord), "APPID"},
            {GetType(DBDictionary), "DICTIONARY"}, {GetType(Xrecord), "XRECORD"}, {GetType(Group), "GROUP"},
            {GetType(Layout), "LAYOUT"}, {GetType(PlotSettings), "PLOTSETTINGS"}, {GetType(DrawOrderTable), "SORTENTSTABLE"}}

        Public Function [Of](t As Type) As String
            Dim n As String = Nothing
            If sNames.TryGetValue(t, n) Then Return n
            ' For a type missing from the table above, this returns the upper-cased .NET type
            ' name. That can differ from the DXF name the host registers for the class, which is
            ' what the host's ObjectClass.DxfName reports.
            Return t.Name.ToUpperInvariant()
        End Function
    End Module

    Friend Class DrawingCopier
        Private ReadOnly mSrc As Database, mDst As Database
        Private ReadOnly mCloning As DuplicateRecordCloning
        Private ReadOnly mMap As New Dictionary(Of Long, ObjectId)
        Private ReadOnly mCopied As New List(Of DBObject)
        Private ReadOnly mCloned As New HashSet(Of Long)

        Public Sub New(src As Database, dst As Database, cloning As DuplicateRecordCloning)
            mSrc = src
            mDst = dst
            mCloning = cloning
        End Sub

        ''' <summary>A bare copy of an object's state (not in any drawing yet).</summary>
        Private Shared Function Bare(o As DBObject) As DBObject
            Dim c = DirectCast(Activator.CreateInstance(o.GetType(), True), DBObject)
            c.RestoreState(o.SaveState())
            c.mOwnerId = ObjectId.Null
            If TypeOf c Is HeavyPolyline Then DirectCast(c, HeavyPolyline).mPending = New List(Of Vertex)
            If TypeOf c Is BlockTableRecord Then DirectCast(c, BlockTableRecord).mPending = New List(Of Entity)
            Return c
        End Function

        ''' <summary>Copies an object and what it owns under a new owner of the target drawing.</summary>
        Private Function CopyTree(o As DBObject, newOwner As ObjectId) As ObjectId
            Dim c = Bare(o)
            Dim id = mDst.AddWithHandle(c, NextHandle(), newOwner)
            mDst.TransactionManager.RecordNew(c)
            mMap(o.mHandle) = id
            mCloned.Add(o.mHandle)
            mCopied.Add(c)
            For Each child In o.OwnedIds().ToList()
                Dim co = child.Target
                If co IsNot Nothing AndAlso Not mMap.ContainsKey(co.mHandle) Then CopyTree(co, id)
            Next
            If Not o.mExtDictId.IsNull Then
                Dim d = o.mExtDictId.Target
                If d IsNot Nothing AndAlso Not mMap.ContainsKey(d.mHandle) Then CopyTree(d, id)
            End If
            Return id
        End Function

        Private Function NextHandle() As Long
            Dim h = mDst.mNextHandle
            Do While mDst.Lookup(h) IsNot Nothing
                h += 1
            Loop
            Return h
        End Function

        ''' <summary>The target's counterpart of a source id (a missing symbol is copied, other objects are dropped).</summary>
        Private Function MapId(id As ObjectId) As ObjectId
            If id.IsNull Then Return id
            If id.Database Is mDst Then Return id
            Dim r As ObjectId
            If mMap.TryGetValue(id.HandleValue, r) Then Return r
            Dim o = id.Target
            If o Is Nothing Then Return ObjectId.Null
            Dim rec = TryCast(o, SymbolTableRecord)
            If rec IsNot Nothing Then Return EnsureRecord(rec)
            If o Is mSrc.NamedObjectsDictionaryId.Target Then Return mDst.NamedObjectsDictionaryId
            Dim tableIds = {mSrc.BlockTableId, mSrc.LayerTableId, mSrc.LinetypeTableId, mSrc.TextStyleTableId, mSrc.DimStyleTableId, mSrc.RegAppTableId}
            Dim dstIds = {mDst.BlockTableId, mDst.LayerTableId, mDst.LinetypeTableId, mDst.TextStyleTableId, mDst.DimStyleTableId, mDst.RegAppTableId}
            For i = 0 To tableIds.Length - 1
                If tableIds(i) = id Then Return dstIds(i)
            Next
            Return ObjectId.Null
        End Function

        Private Function DstTableOf(rec As SymbolTableRecord) As SymbolTable
            Dim srcTable = rec.mOwnerId
            Dim pairs = {
                (mSrc.BlockTableId, mDst.BlockTableId), (mSrc.LayerTableId, mDst.LayerTableId),
                (mSrc.LinetypeTableId, mDst.LinetypeTableId), (mSrc.TextStyleTableId, mDst.TextStyleTableId),
                (mSrc.DimStyleTableId, mDst.DimStyleTableId), (mSrc.RegAppTableId, mDst.RegAppTableId)}
            For Each p In pairs
                If p.Item1 = srcTable Then Return DirectCast(p.Item2.Target, SymbolTable)
            Next
            Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "record of an unknown table")
        End Function

        ''' <summary>The target's record of the same name; copied over when missing (or when Replace asks for it).</summary>
        Private Function EnsureRecord(rec As SymbolTableRecord, Optional primary As Boolean = False) As ObjectId
            Dim table = DstTableOf(rec)
            Dim existing = table.Find(rec.mName)
            If Not existing.IsNull Then
                mMap(rec.mHandle) = existing
                If primary AndAlso mCloning = DuplicateRecordCloning.Replace Then ReplaceRecord(rec, existing)
                Return existing
            End If
            mDst.TransactionManager.RecordWrite(table)
            Dim id = CopyTree(rec, table.ObjectId)
            table.mIds.Add(id)
            Return id
        End Function

        ''' <summary>Gives an existing record of the target the state (and for a block: the entities) of the source record.</summary>
        Private Sub ReplaceRecord(rec As SymbolTableRecord, existing As ObjectId)
            Dim target = DirectCast(existing.Target, SymbolTableRecord)
            mDst.TransactionManager.RecordWrite(target)
            If TypeOf rec Is BlockTableRecord Then
                Dim tb = DirectCast(target, BlockTableRecord)
                For Each e In tb.Entities()
                    e.Erase()
                Next
                tb.mEntIds = New List(Of ObjectId)
                tb.mOrigin = DirectCast(rec, BlockTableRecord).mOrigin
                For Each oid In DirectCast(rec, BlockTableRecord).mEntIds
                    Dim e = oid.Target
                    If e Is Nothing OrElse e.IsErased Then Continue For
                    tb.mEntIds.Add(CopyTree(e, existing))
                Next
            Else
                Dim keepName = target.mName, keepOwner = target.mOwnerId, keepDict = target.mExtDictId
                target.RestoreState(rec.SaveState())
                target.mName = keepName
                target.mOwnerId = keepOwner
                target.mExtDictId = keepDict
                mCopied.Add(target)
            End If
        End Sub

        ''' <summary>After copying: ids translated, and the symbols named by the copies made present.</summary>
        Private Sub Translate()
            Dim i = 0
            Do While i < mCopied.Count
                Dim c = mCopied(i)
                c.MapIds(AddressOf MapId)
                Dim e = TryCast(c, Entity)
                If e IsNot Nothing Then
                    EnsureNamed(mSrc.LayerTableId, e.mLayer)
                    EnsureNamed(mSrc.LinetypeTableId, e.mLinetype)
                End If
                If TypeOf c Is DBText Then EnsureNamed(mSrc.TextStyleTableId, DirectCast(c, DBText).mStyle)
                If TypeOf c Is MText Then EnsureNamed(mSrc.TextStyleTableId, DirectCast(c, MText).mStyle)
                If TypeOf c Is Dimension Then EnsureNamed(mSrc.DimStyleTableId, DirectCast(c, Dimension).mStyle)
                If TypeOf c Is LayerTableRecord Then EnsureNamed(mSrc.LinetypeTableId, DirectCast(c, LayerTableRecord).mLinetype)
                If c.mXData IsNot Nothing Then
                    For Each tv In c.mXData
                        If tv.TypeCode = DxfCode.ExtendedDataRegAppName Then EnsureNamed(mSrc.RegAppTableId, CStr(tv.Value))
                    Next
                End If
                i += 1
            Loop
        End Sub

        Private Sub EnsureNamed(srcTableId As ObjectId, name As String)
            Dim id = mSrc.SymbolId(srcTableId, name)
            If id.IsNull Then Return
            If mMap.ContainsKey(id.HandleValue) Then Return
            EnsureRecord(DirectCast(id.Target, SymbolTableRecord))
        End Sub

        ''' <summary>WblockCloneObjects: records into their table (by DuplicateRecordCloning), other objects under the owner.</summary>
        Public Sub CloneObjects(ids As ObjectIdCollection, ownerId As ObjectId)
            Dim owner = ownerId.Target
            If owner Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "owner not found")
            For Each oid In ids
                Dim o = oid.Target
                If o Is Nothing Then Continue For
                Dim rec = TryCast(o, SymbolTableRecord)
                If rec IsNot Nothing AndAlso TypeOf owner Is SymbolTable Then
                    EnsureRecord(rec, True)
                ElseIf TypeOf o Is Entity AndAlso TypeOf owner Is BlockTableRecord Then
                    mDst.TransactionManager.RecordWrite(owner)
                    DirectCast(owner, BlockTableRecord).mEntIds.Add(CopyTree(o, ownerId))
                ElseIf TypeOf owner Is DBDictionary Then
                    Dim key = KeyOf(o)
                    mDst.TransactionManager.RecordWrite(owner)
                    DirectCast(owner, DBDictionary).mEntries(key) = CopyTree(o, ownerId)
                Else
                    Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "can't copy a " & o.GetType().Name & " into a " & owner.GetType().Name)
                End If
            Next
            Translate()
        End Sub

        Private Shared Function KeyOf(o As DBObject) As String
            Dim d = TryCast(o.mOwnerId.Target, DBDictionary)
            If d IsNot Nothing Then
                For Each kv In d.mEntries
                    If kv.Value = o.ObjectId Then Return kv.Key
                Next
            End If
            Return "*A" & o.mHandle.ToString("X")
        End Function

        Public Sub FillMapping(mapping As IdMapping, primaries As ObjectIdCollection)
            For Each kv In mMap
                Dim src = New ObjectId(mSrc, kv.Key)
                mapping.Pairs.Add(New IdPair(src, kv.Value, mCloned.Contains(kv.Key), primaries.Contains(src), True))
            Next
        End Sub

        ''' <summary>Insert: the source's model space becomes (or redefines) a block of the target.</summary>
        Public Function InsertAsBlock(blockName As String) As ObjectId
            Dim bt = DirectCast(mDst.BlockTableId.Target, BlockTable)
            Dim id = bt.Find(blockName)
            If id.IsNull Then
                id = bt.Add(New BlockTableRecord With {.mName = blockName})
            Else
                Dim old = DirectCast(id.Target, BlockTableRecord)
                mDst.TransactionManager.RecordWrite(old)
                For Each e In old.Entities()
                    e.Erase()
                Next
                old.mEntIds = New List(Of ObjectId)
            End If
            Dim b = DirectCast(id.Target, BlockTableRecord)
            b.mOrigin = mSrc.hInsbase
            Dim ms = DirectCast(mSrc.SymbolId(mSrc.BlockTableId, BlockTableRecord.ModelSpace).Target, BlockTableRecord)
            For Each e In ms.Entities()
                b.mEntIds.Add(CopyTree(e, id))
            Next
            ' as the host's INSERT of a drawing: the source's named blocks, layers, linetypes, text
            ' and dimension styles come along (existing ones kept), used or not
            For Each tableId In {mSrc.BlockTableId, mSrc.LayerTableId, mSrc.LinetypeTableId, mSrc.TextStyleTableId, mSrc.DimStyleTableId}
                For Each recId In DirectCast(tableId.Target, SymbolTable).mIds.ToList()
                    Dim rec = TryCast(recId.Target, SymbolTableRecord)
                    If rec IsNot Nothing AndAlso Not rec.IsErased AndAlso Not rec.mName.StartsWith("*") Then EnsureNamed(tableId, rec.mName)
                Next
            Next
            Translate()
            Return id
        End Function

        ''' <summary>Insert with a transform: the source's model space entities join the target's model space.</summary>
        Public Sub InsertModelSpace(transform As Matrix3d)
            Dim msId = mDst.SymbolId(mDst.BlockTableId, BlockTableRecord.ModelSpace)
            Dim ms = DirectCast(msId.Target, BlockTableRecord)
            mDst.TransactionManager.RecordWrite(ms)
            Dim src = DirectCast(mSrc.SymbolId(mSrc.BlockTableId, BlockTableRecord.ModelSpace).Target, BlockTableRecord)
            Dim added As New List(Of ObjectId)
            For Each e In src.Entities()
                Dim id = CopyTree(e, msId)
                ms.mEntIds.Add(id)
                added.Add(id)
            Next
            Translate()
            For Each oid In added
                DirectCast(oid.Target, Entity).TransformBy(transform)
            Next
        End Sub
    End Class
End Namespace
