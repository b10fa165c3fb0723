' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices): Database, the in-memory drawing. It
' holds its objects by handle (Dictionary of handle to DBObject), its symbol tables, named objects
' dictionary, layouts, annotation scales and header variables; it reads and writes drawing files in
' the stand-in's own text form (DrawingFile) and copies objects between drawings (DrawingCopier).
' HostApplicationServices gives the working drawing and the host's product name.
Imports Teigha.Geometry
Imports Teigha.Colors
Imports Teigha.Runtime

Namespace Teigha.DatabaseServices

    Public Class HostApplicationServices
        Private Shared ReadOnly sCurrent As New HostApplicationServices
        Private Shared sWorking As Database

        Public Shared ReadOnly Property Current As HostApplicationServices
            Get
                Return sCurrent
            End Get
        End Property

        ''' <summary>The drawing that API calls without an explicit drawing work on.</summary>
        Public Shared Property WorkingDatabase As Database
            Get
                Return sWorking
            End Get
            Set(value As Database)
                sWorking = value
            End Set
        End Property

        ''' <summary>The host program's name.</summary>
        Public ReadOnly Property Product As String
            Get
                Return "BricsCAD"
            End Get
        End Property
    End Class

    Public Class Database
        Inherits RXObject

        Private ReadOnly mObjects As New Dictionary(Of Long, DBObject)
        Friend mNextHandle As Long = 1
        Private ReadOnly mTm As TransactionManager
        Friend mScales As New List(Of AnnotationScale)
        Friend mCurrentLayout As String = "Model"
        Friend mFileName As String = ""
        Friend mUndoRecording As Boolean = True

        ' ids of the tables and dictionaries (kept in files as header values)
        Friend hBlockTable As ObjectId, hLayerTable As ObjectId, hLinetypeTable As ObjectId
        Friend hTextStyleTable As ObjectId, hDimStyleTable As ObjectId, hRegAppTable As ObjectId
        Friend hNamedObjects As ObjectId
        ' header variables
        Friend hClayer As ObjectId, hCeltype As ObjectId, hTextstyle As ObjectId, hDimstyle As ObjectId
        Friend hCecolor As Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)
        Friend hCannoscale As String = "1:1"
        Friend hInsunits As UnitsValue = UnitsValue.Meters
        Friend hInsbase As V3
        Friend hUcsorg As V3
        Friend hUcsxdir As V3 = New V3(1, 0, 0)
        Friend hUcsydir As V3 = New V3(0, 1, 0)
        Friend hAngbase As Double
        Friend hCeltscale As Double = 1
        Friend hCelweight As LineWeight = LineWeight.ByLayer
        Friend hDimscale As Double = 1
        Friend hLtscale As Double = 1
        Friend hTextsize As Double = 2.5
        Friend hPdmode As Integer
        Friend hPdsize As Double

        Public Event ObjectAppended As ObjectEventHandler
        Public Event ObjectModified As ObjectEventHandler

        ''' <summary>A drawing: with the standard tables, layers and scales, or empty (to read a file into).</summary>
        Public Sub New(buildDefaultDrawing As Boolean, noDocument As Boolean)
            ' The noDocument argument is ignored in this stub.
            mTm = New TransactionManager(Me)
            If buildDefaultDrawing Then BuildDefault()
        End Sub

        Public Sub New()
            Me.New(True, False)
        End Sub

        ''' <summary>The standard contents of a new drawing.</summary>
        Friend Sub BuildDefault()
            hBlockTable = AddObject(New BlockTable(), ObjectId.Null)
            hLayerTable = AddObject(New LayerTable(), ObjectId.Null)
            hLinetypeTable = AddObject(New LinetypeTable(), ObjectId.Null)
            hTextStyleTable = AddObject(New TextStyleTable(), ObjectId.Null)
            hDimStyleTable = AddObject(New DimStyleTable(), ObjectId.Null)
            hRegAppTable = AddObject(New RegAppTable(), ObjectId.Null)
            hNamedObjects = AddObject(New DBDictionary(), ObjectId.Null)
            Dim nod = DirectCast(hNamedObjects.Target, DBDictionary)
            nod.SetAt("ACAD_GROUP", New DBDictionary())
            nod.SetAt("ACAD_LAYOUT", New DBDictionary())
            Dim ltt = DirectCast(hLinetypeTable.Target, LinetypeTable)
            ltt.Add(New LinetypeTableRecord With {.mName = "ByBlock"})
            ltt.Add(New LinetypeTableRecord With {.mName = "ByLayer"})
            hCeltype = ltt.Item("ByLayer")
            ltt.Add(New LinetypeTableRecord With {.mName = "Continuous", .mDescription = "Solid line"})
            hClayer = DirectCast(hLayerTable.Target, LayerTable).Add(New LayerTableRecord With {.mName = "0"})
            hTextstyle = DirectCast(hTextStyleTable.Target, TextStyleTable).Add(New TextStyleTableRecord With {.mName = "Standard"})
            hDimstyle = DirectCast(hDimStyleTable.Target, DimStyleTable).Add(New DimStyleTableRecord With {.mName = "Standard"})
            DirectCast(hRegAppTable.Target, RegAppTable).Add(New RegAppTableRecord With {.mName = "ACAD"})
            Dim bt = DirectCast(hBlockTable.Target, BlockTable)
            Dim ms = bt.Add(New BlockTableRecord With {.mName = BlockTableRecord.ModelSpace})
            Dim ps = bt.Add(New BlockTableRecord With {.mName = BlockTableRecord.PaperSpace})
            AddLayout("Model", ms, 0)
            AddLayout("Layout1", ps, 1)
            For Each n In {1, 2, 5, 10, 20, 25, 50, 100, 200, 250, 500, 1000, 2000, 2500, 5000, 10000}
                mScales.Add(New AnnotationScale("1:" & n, 1, n))
            Next
            For Each n In {2, 5, 10}
                mScales.Add(New AnnotationScale(n & ":1", n, 1))
            Next
        End Sub

        Private Function AddLayout(name As String, blockId As ObjectId, tab As Integer) As ObjectId
            Dim lay As New Layout With {.mLayoutName = name, .mBlockId = blockId, .mTabOrder = tab, .mModelType = (tab = 0)}
            Dim id = DirectCast(LayoutDictionaryId.Target, DBDictionary).SetAt(name, lay)
            DirectCast(blockId.Target, BlockTableRecord).mLayoutId = id
            Return id
        End Function

        Friend Function CreateLayout(name As String) As ObjectId
            Dim d = DirectCast(LayoutDictionaryId.Target, DBDictionary)
            If d.Contains(name) Then Throw New Teigha.Runtime.Exception(ErrorStatus.DuplicateKey, "layout exists: " & name)
            Dim bt = DirectCast(hBlockTable.Target, BlockTable)
            mTm.RecordWrite(bt)
            Dim ps = bt.Add(New BlockTableRecord With {.mName = "*Paper_Space" & d.Count})
            Return AddLayout(name, ps, d.Count)
        End Function

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return mTm
            End Get
        End Property

        '--- tables and dictionaries ----------------------------------------------------------------

        Public ReadOnly Property LayerZero As ObjectId
            Get
                Return LayerTableRecordId("0")
            End Get
        End Property

        Public ReadOnly Property BlockTableId As ObjectId
            Get
                Return hBlockTable
            End Get
        End Property

        Public ReadOnly Property LayerTableId As ObjectId
            Get
                Return hLayerTable
            End Get
        End Property

        Public ReadOnly Property LinetypeTableId As ObjectId
            Get
                Return hLinetypeTable
            End Get
        End Property

        Public ReadOnly Property TextStyleTableId As ObjectId
            Get
                Return hTextStyleTable
            End Get
        End Property

        Public ReadOnly Property DimStyleTableId As ObjectId
            Get
                Return hDimStyleTable
            End Get
        End Property

        Public ReadOnly Property RegAppTableId As ObjectId
            Get
                Return hRegAppTable
            End Get
        End Property

        Public ReadOnly Property NamedObjectsDictionaryId As ObjectId
            Get
                Return hNamedObjects
            End Get
        End Property

        Private Function NodEntry(key As String) As ObjectId
            Dim nod = TryCast(hNamedObjects.Target, DBDictionary)
            If nod Is Nothing Then Return ObjectId.Null
            If Not nod.Contains(key) Then nod.SetAt(key, New DBDictionary())
            Return nod.GetAt(key)
        End Function

        Public ReadOnly Property LayoutDictionaryId As ObjectId
            Get
                Return NodEntry("ACAD_LAYOUT")
            End Get
        End Property

        Public ReadOnly Property GroupDictionaryId As ObjectId
            Get
                Return NodEntry("ACAD_GROUP")
            End Get
        End Property

        ''' <summary>The block of the current layout (model space unless a paper layout is current).</summary>
        Public ReadOnly Property CurrentSpaceId As ObjectId
            Get
                Dim d = TryCast(LayoutDictionaryId.Target, DBDictionary)
                If d IsNot Nothing AndAlso d.Contains(mCurrentLayout) Then
                    Dim lay = TryCast(d.GetAt(mCurrentLayout).Target, Layout)
                    If lay IsNot Nothing AndAlso Not lay.mModelType Then Return lay.mBlockId
                End If
                Return SymbolId(hBlockTable, BlockTableRecord.ModelSpace)
            End Get
        End Property

        Public ReadOnly Property ObjectContextManager As ObjectContextManager
            Get
                Return New ObjectContextManager(Me)
            End Get
        End Property

        '--- header variables -----------------------------------------------------------------------

        Public Property Clayer As ObjectId
            Get
                Return hClayer
            End Get
            Set(value As ObjectId)
                mTm.RecordHeader()
                If Not TypeOf value.Target Is LayerTableRecord Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "not a layer")
                If DirectCast(value.Target, LayerTableRecord).IsFrozen Then Throw New Teigha.Runtime.Exception(ErrorStatus.NotApplicable, "a frozen layer can't be current")
                hClayer = value
                OnHeaderChanged("CLAYER")
            End Set
        End Property

        Public Property Celtype As ObjectId
            Get
                Return hCeltype
            End Get
            Set(value As ObjectId)
                mTm.RecordHeader()
                If Not TypeOf value.Target Is LinetypeTableRecord Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "not a linetype")
                hCeltype = value
                OnHeaderChanged("CELTYPE")
            End Set
        End Property

        Public Property Textstyle As ObjectId
            Get
                Return hTextstyle
            End Get
            Set(value As ObjectId)
                mTm.RecordHeader()
                If Not TypeOf value.Target Is TextStyleTableRecord Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "not a text style")
                hTextstyle = value
                OnHeaderChanged("TEXTSTYLE")
            End Set
        End Property

        Public Property Dimstyle As ObjectId
            Get
                Return hDimstyle
            End Get
            Set(value As ObjectId)
                mTm.RecordHeader()
                If Not TypeOf value.Target Is DimStyleTableRecord Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "not a dimension style")
                hDimstyle = value
                OnHeaderChanged("DIMSTYLE")
            End Set
        End Property

        Public Property Cecolor As Color
            Get
                Return hCecolor
            End Get
            Set(value As Color)
                mTm.RecordHeader()
                hCecolor = value
                OnHeaderChanged("CECOLOR")
            End Set
        End Property

        Public Property Celtscale As Double
            Get
                Return hCeltscale
            End Get
            Set(value As Double)
                mTm.RecordHeader()
                hCeltscale = value
                OnHeaderChanged("CELTSCALE")
            End Set
        End Property

        Public Property Celweight As LineWeight
            Get
                Return hCelweight
            End Get
            Set(value As LineWeight)
                mTm.RecordHeader()
                hCelweight = value
                OnHeaderChanged("CELWEIGHT")
            End Set
        End Property

        ''' <summary>The current annotation scale (one of the drawing's scales).</summary>
        Public Property Cannoscale As AnnotationScale
            Get
                Dim s = mScales.FirstOrDefault(Function(x) String.Equals(x.mName, hCannoscale, StringComparison.OrdinalIgnoreCase))
                If s Is Nothing Then s = mScales.FirstOrDefault()
                Return s
            End Get
            Set(value As AnnotationScale)
                mTm.RecordHeader()
                If value Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput)
                If Not mScales.Exists(Function(x) String.Equals(x.mName, value.Name, StringComparison.OrdinalIgnoreCase)) Then
                    Throw New Teigha.Runtime.Exception(ErrorStatus.KeyNotFound, "scale not in the drawing: " & value.Name)
                End If
                hCannoscale = value.Name
                OnHeaderChanged("CANNOSCALE")
            End Set
        End Property

        Public Property Insunits As UnitsValue
            Get
                Return hInsunits
            End Get
            Set(value As UnitsValue)
                mTm.RecordHeader()
                hInsunits = value
                OnHeaderChanged("INSUNITS")
            End Set
        End Property

        Public Property Insbase As Point3d
            Get
                Return hInsbase.P()
            End Get
            Set(value As Point3d)
                mTm.RecordHeader()
                hInsbase = V3.Of(value)
                OnHeaderChanged("INSBASE")
            End Set
        End Property

        Public ReadOnly Property Ucsorg As Point3d
            Get
                Return hUcsorg.P()
            End Get
        End Property

        Public ReadOnly Property Ucsxdir As Vector3d
            Get
                Return hUcsxdir.V()
            End Get
        End Property

        Public ReadOnly Property Ucsydir As Vector3d
            Get
                Return hUcsydir.V()
            End Get
        End Property

        ''' <summary>Sets the user coordinate system (for the editor part of the host).</summary>
        Friend Sub SetUcs(origin As V3, xdir As V3, ydir As V3)
            hUcsorg = origin : hUcsxdir = xdir : hUcsydir = ydir
        End Sub

        Public Property Angbase As Double
            Get
                Return hAngbase
            End Get
            Set(value As Double)
                mTm.RecordHeader()
                hAngbase = value
                OnHeaderChanged("ANGBASE")
            End Set
        End Property

        Public Property Dimscale As Double
            Get
                Return hDimscale
            End Get
            Set(value As Double)
                mTm.RecordHeader()
                hDimscale = value
                OnHeaderChanged("DIMSCALE")
            End Set
        End Property

        ''' <summary>Raised when a header variable changes (the application part of the host passes it on as a system variable change).</summary>
        Public Event HeaderVariableChanged As EventHandler(Of HeaderVariableChangedEventArgs)

        Private Sub OnHeaderChanged(name As String)
            RaiseEvent HeaderVariableChanged(Me, New HeaderVariableChangedEventArgs(name))
        End Sub

        Private Shared ReadOnly sHeaderFields As System.Reflection.FieldInfo() =
            GetType(Database).GetFields(System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic).Where(Function(f) f.Name.StartsWith("h") AndAlso Char.IsUpper(f.Name(1))).ToArray()

        ''' <summary>The header variables as they are (kept by a transaction before the first change in it).</summary>
        Friend Function SaveHeader() As Object()
            Return sHeaderFields.Select(Function(f) f.GetValue(Me)).ToArray()
        End Function

        Friend Sub RestoreHeader(vals As Object())
            For i = 0 To sHeaderFields.Length - 1
                sHeaderFields(i).SetValue(Me, vals(i))
            Next
        End Sub

        Public Property Ltscale As Double
            Get
                Return hLtscale
            End Get
            Set(value As Double)
                mTm.RecordHeader()
                hLtscale = value
                OnHeaderChanged("LTSCALE")
            End Set
        End Property

        Public Property Textsize As Double
            Get
                Return hTextsize
            End Get
            Set(value As Double)
                mTm.RecordHeader()
                hTextsize = value
                OnHeaderChanged("TEXTSIZE")
            End Set
        End Property

        Public Property Pdmode As Integer
            Get
                Return hPdmode
            End Get
            Set(value As Integer)
                mTm.RecordHeader()
                hPdmode = value
                OnHeaderChanged("PDMODE")
            End Set
        End Property

        Public Property Pdsize As Double
            Get
                Return hPdsize
            End Get
            Set(value As Double)
                mTm.RecordHeader()
                hPdsize = value
                OnHeaderChanged("PDSIZE")
            End Set
        End Property

        Public Sub DisableUndoRecording(disable As Boolean)
            mUndoRecording = Not disable
        End Sub

        Public ReadOnly Property Filename As String
            Get
                Return mFileName
            End Get
        End Property

        '--- objects --------------------------------------------------------------------------------

        Friend Function Lookup(handle As Long) As DBObject
            Dim o As DBObject = Nothing
            mObjects.TryGetValue(handle, o)
            Return o
        End Function

        ''' <summary>Empties the drawing before a file is read into it.</summary>
        Friend Sub ClearForRead()
            mObjects.Clear()
            mScales.Clear()
            mNextHandle = 1
        End Sub

        Friend Function AllObjects() As List(Of DBObject)
            Return mObjects.Values.ToList()
        End Function

        ''' <summary>Gives a new object its handle and owner; in a transaction it is rolled back with it.</summary>
        Friend Function AddObject(obj As DBObject, owner As ObjectId) As ObjectId
            If obj.mDb IsNot Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.AlreadyInDb)
            Do While mObjects.ContainsKey(mNextHandle)
                mNextHandle += 1
            Loop
            Dim id = AddWithHandle(obj, mNextHandle, owner)
            ' an entity takes the drawing's current properties for those it was not given (as when appended in the host)
            Dim ent = TryCast(obj, Entity)
            If ent IsNot Nothing AndAlso ent.mSetMask <> 31 Then ent.ApplyDefaults(Me, ent.mSetMask)
            mTm.RecordNew(obj)
            obj.OnAddedToDatabase()
            RaiseEvent ObjectAppended(Me, New ObjectEventArgs(obj))
            Return id
        End Function

        Friend Function AddWithHandle(obj As DBObject, handle As Long, owner As ObjectId) As ObjectId
            obj.mDb = Me
            obj.mHandle = handle
            obj.mOwnerId = owner
            mObjects(handle) = obj
            If handle >= mNextHandle Then mNextHandle = handle + 1
            Return New ObjectId(Me, handle)
        End Function

        ''' <summary>Takes a new object out again (roll back of its transaction).</summary>
        Friend Sub RemoveObject(obj As DBObject)
            If obj.mDb IsNot Me Then Return
            Dim owner = obj.mOwnerId.Target
            If owner IsNot Nothing Then owner.ForgetOwned(obj.ObjectId)
            mObjects.Remove(obj.mHandle)
            obj.mDb = Nothing
            obj.mHandle = 0
            obj.mOwnerId = ObjectId.Null
            obj.mWriteOpens = 0
        End Sub

        Friend Function OpenObject(id As ObjectId, mode As OpenMode, openErased As Boolean, tr As Transaction) As DBObject
            Dim o = Lookup(id.HandleValue)
            If o Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "object not in the drawing: " & id.ToString())
            If o.IsErased AndAlso Not openErased Then Throw New Teigha.Runtime.Exception(ErrorStatus.WasErased, "object was erased: " & id.ToString())
            If mode = OpenMode.ForWrite AndAlso (tr Is Nothing OrElse Not tr.WriteOpened.Contains(o)) Then
                If tr Is Nothing Then
                    o.mWriteOpens += 1
                    mTm.RecordWrite(o)
                Else
                    mTm.OpenForWrite(o)
                End If
            End If
            Return o
        End Function

        Friend Sub NotifyModified(obj As DBObject)
            RaiseEvent ObjectModified(Me, New ObjectEventArgs(obj))
        End Sub

        Friend Sub SwapHandles(a As DBObject, b As DBObject)
            Dim ha = a.mHandle
            a.mHandle = b.mHandle
            b.mHandle = ha
            mObjects(a.mHandle) = a
            mObjects(b.mHandle) = b
        End Sub

        ''' <summary>The id of a handle (createIfNotFound is not supported: the id must exist).</summary>
        Public Function GetObjectId(createIfNotFound As Boolean, objHandle As Handle, identifier As Integer) As ObjectId
            ' The identifier argument is ignored here too.
            If Lookup(objHandle.Value) Is Nothing Then
                Throw New Teigha.Runtime.Exception(ErrorStatus.UnknownHandle, "no object with handle " & objHandle.ToString())
            End If
            Return New ObjectId(Me, objHandle.Value)
        End Function

        Friend Function SymbolId(tableId As ObjectId, name As String) As ObjectId
            Dim t = TryCast(tableId.Target, SymbolTable)
            If t Is Nothing Then Return ObjectId.Null
            Return t.Find(name)
        End Function

        Friend Function LayerTableRecordId(name As String) As ObjectId
            Return SymbolId(hLayerTable, name)
        End Function

        Friend Function HasRegApp(name As String) As Boolean
            Return Not SymbolId(hRegAppTable, name).IsNull
        End Function

        '--- files and copies -----------------------------------------------------------------------

        ''' <summary>Reads a drawing file of the stand-in's text form into this (empty) drawing.</summary>
        Public Sub ReadDwgFile(fileName As String, mode As FileOpenMode, allowCPConversion As Boolean, password As String)
            ' Only the stub's own text form is read, and the open mode, code-page flag and
            ' password are ignored; the real call reads a DWG file.
            DrawingFile.Read(Me, fileName)
        End Sub

        Public Sub ReadDwgFile(fileName As String, shareMode As System.IO.FileShare, allowCPConversion As Boolean, password As String)
            ' As in the other overload, the share mode, code-page flag and password are ignored,
            ' and only the stub's text form is read.
            DrawingFile.Read(Me, fileName)
        End Sub

        Public Sub DxfIn(fileName As String, logFilename As String)
            ' Reads the stub's text form rather than DXF as the real call does, and writes no log
            ' file.
            DrawingFile.Read(Me, fileName)
        End Sub

        ''' <summary>The file is read completely when opened: nothing stays open.</summary>
        Public Sub CloseInput(closeFile As Boolean)
        End Sub

        Public Sub SaveAs(fileName As String, version As DwgVersion)
            ' Writes the stub's text form whatever version is asked for, where the real call
            ' writes a DWG of that version.
            DrawingFile.Write(Me, fileName)
            mFileName = fileName
        End Sub

        Public Sub SaveAs(fileName As String, bBakAndRename As Boolean, version As DwgVersion, security As Object)
            If bBakAndRename AndAlso System.IO.File.Exists(fileName) Then
                System.IO.File.Copy(fileName, System.IO.Path.ChangeExtension(fileName, ".bak"), True)
            End If
            ' The security argument is ignored in this stub.
            SaveAs(fileName, version)
        End Sub

        Public Sub DxfOut(fileName As String, precision As Integer, dwgVersion As DwgVersion)
            ' Writes the stub's text form rather than DXF, ignoring precision and version, and
            ' unlike SaveAs it leaves Filename unchanged.
            DrawingFile.Write(Me, fileName)
        End Sub

        ''' <summary>Makes a block of another drawing's model space (redefines a block of that name).</summary>
        Public Function Insert(blockName As String, dataBase As Database, preserveSourceDatabase As Boolean) As ObjectId
            ' The source drawing is only copied from, whatever preserveSourceDatabase says.
            Return New DrawingCopier(dataBase, Me, DuplicateRecordCloning.Ignore).InsertAsBlock(blockName)
        End Function

        ''' <summary>Copies another drawing's model space into this one's, transformed.</summary>
        Public Sub Insert(transform As Matrix3d, fromDatabase As Database, preserveSourceDatabase As Boolean)
            ' As above, preserveSourceDatabase is ignored and the source drawing is only copied
            ' from.
            Call New DrawingCopier(fromDatabase, Me, DuplicateRecordCloning.Ignore).InsertModelSpace(transform)
        End Sub

        ''' <summary>A new drawing whose model space holds a copy of a block's entities (insertion base: the block's origin).</summary>
        Public Function Wblock(blockId As ObjectId) As Database
            Dim b = TryCast(blockId.Target, BlockTableRecord)
            If b Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "not a block")
            Dim res As New Database(True, True)
            res.hInsbase = b.mOrigin
            Dim ids As New ObjectIdCollection(b.Entities().Select(Function(e) e.ObjectId).ToArray())
            Dim ms = res.SymbolId(res.BlockTableId, BlockTableRecord.ModelSpace)
            If ids.Count > 0 Then Call New DrawingCopier(Me, res, DuplicateRecordCloning.Ignore).CloneObjects(ids, ms)
            Return res
        End Function

        ''' <summary>Copies objects of this drawing (with what they need) into an owner of another drawing.</summary>
        Public Sub WblockCloneObjects(identifiers As ObjectIdCollection, id As ObjectId, mapping As IdMapping, cloning As DuplicateRecordCloning, deferTranslation As Boolean)
            If id.IsNull Then Throw New Teigha.Runtime.Exception(ErrorStatus.NullObjectId)
            ' The deferTranslation argument is ignored in this stub.
            Dim c As New DrawingCopier(Me, id.Database, cloning)
            c.CloneObjects(identifiers, id)
            If mapping IsNot Nothing Then c.FillMapping(mapping, identifiers)
        End Sub

        Protected Overrides Sub OnDispose()
            If HostApplicationServices.WorkingDatabase Is Me Then HostApplicationServices.WorkingDatabase = Nothing
        End Sub
    End Class

    Public Class HeaderVariableChangedEventArgs
        Inherits EventArgs
        Private ReadOnly mName As String
        Public Sub New(name As String)
            mName = name
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return mName
            End Get
        End Property
    End Class

    ''' <summary>Pairs of source and copy ids of a WblockCloneObjects.</summary>
    Public Class IdMapping
        Inherits Teigha.Runtime.DisposableWrapper
        Implements IEnumerable

        Friend ReadOnly Pairs As New List(Of IdPair)

        Public Sub New()
        End Sub

        Default Public ReadOnly Property Item(key As ObjectId) As IdPair
            Get
                For Each p In Pairs
                    If p.Key = key Then Return p
                Next
                Throw New Teigha.Runtime.Exception(ErrorStatus.KeyNotFound, "not in the mapping")
            End Get
        End Property

        Public Function Contains(key As ObjectId) As Boolean
            Return Pairs.Exists(Function(p) p.Key = key)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Pairs.GetEnumerator()
        End Function
    End Class

    Public Structure IdPair
        Private ReadOnly mKey As ObjectId, mValue As ObjectId
        Private ReadOnly mCloned As Boolean, mPrimary As Boolean

        Public Sub New(key As ObjectId, value As ObjectId, isCloned As Boolean, isPrimary As Boolean, isOwnerXlated As Boolean)
            mKey = key : mValue = value : mCloned = isCloned : mPrimary = isPrimary
        End Sub

        Public ReadOnly Property Key As ObjectId
            Get
                Return mKey
            End Get
        End Property

        Public ReadOnly Property Value As ObjectId
            Get
                Return mValue
            End Get
        End Property

    End Structure
End Namespace
