' Stand-in for the BricsCAD automation (COM) interop that the plug-in calls: BricscadApp
' (application, document, preferences, utility) and BricscadDb (entities, block references,
' dimension styles, UCS, layers, model space). Plain classes over the same in-memory drawings as
' the .NET API stand-in, no COM: every object reads and writes the drawing through a transaction.
' The "I"-named types are classes here (base classes of the Acad* ones), so that both names work.
Imports System.Globalization
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Namespace BricscadDb

    Public Enum AcCoordinateSystem
        acWorld = 0
        acUCS = 1
        acDisplayDCS = 2
        acPaperSpaceDCS = 3
        acOCS = 4
    End Enum

    Public Enum AcActiveSpace
        acPaperSpace = 0
        acModelSpace = 1
    End Enum

    Public Enum AcZoomScaleType
        acZoomScaledAbsolute = 0
        acZoomScaledRelative = 1
        acZoomScaledRelativePSpace = 2
    End Enum

    Friend Module ComUtil
        Friend Function ToArray(p As Point3d) As Double()
            Return New Double() {p.X, p.Y, p.Z}
        End Function
        Friend Function ToPoint(o As Object) As Point3d
            Dim a As Double() = CType(o, Double())
            Return New Point3d(a(0), a(1), If(a.Length > 2, a(2), 0.0))
        End Function
        ''' <summary>Runs f on the object opened in a transaction of its database; commits when writing.</summary>
        Friend Function WithObject(Of T)(id As ObjectId, write As Boolean, f As Func(Of DBObject, T)) As T
            Using tr As Transaction = id.Database.TransactionManager.StartTransaction()
                Dim o As DBObject = tr.GetObject(id, If(write, OpenMode.ForWrite, OpenMode.ForRead))
                Dim r As T = f(o)
                tr.Commit()
                Return r
            End Using
        End Function
        Friend Sub WithObject(id As ObjectId, write As Boolean, f As Action(Of DBObject))
            WithObject(Of Boolean)(id, write, Function(o)
                                                  f(o)
                                                  Return True
                                              End Function)
        End Sub
        Friend Function ModelSpaceId(db As Database) As ObjectId
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Return CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)(BlockTableRecord.ModelSpace)
            End Using
        End Function
        ''' <summary>The wrapper class for an object of the drawing.</summary>
        Friend Function Wrap(id As ObjectId) As IAcadObject
            If id.IsNull Then Return Nothing
            Dim o As DBObject = WithObject(Of DBObject)(id, False, Function(x) x)
            If TypeOf o Is BlockReference Then Return New AcadBlockReference(id)
            If TypeOf o Is OrdinateDimension Then Return New AcadDimOrdinate(id)
            If TypeOf o Is Polyline3d Then Return New Acad3DPolyline(id)
            If TypeOf o Is AttributeReference Then Return New AcadAttributeReference(id)
            ' Lines, circles, texts, lightweight polylines and other entities all get the general
            ' AcadEntity here, whereas the automation API gives each of them its own class, such
            ' as AcadLine or AcadCircle.
            If TypeOf o Is Entity Then Return New AcadEntity(id)
            If TypeOf o Is DimStyleTableRecord Then Return New AcadDimStyle(id)
            If TypeOf o Is LayerTableRecord Then Return New AcadLayer(id)
            Return New IAcadObject(id)
        End Function
    End Module

    Public Class IAcadObject
        Protected pId As ObjectId
        Friend Sub New(id As ObjectId)
            pId = id
        End Sub
        ''' <summary>The .NET object id of the wrapped object (stand-in: used by the interop classes).</summary>
        Public ReadOnly Property ObjectIdValue As ObjectId
            Get
                Return pId
            End Get
        End Property
        Public ReadOnly Property Handle As String
            Get
                Return pId.Handle.Value.ToString("X")
            End Get
        End Property
        Public ReadOnly Property ObjectName As String
            Get
                Return pId.ObjectClass.Name
            End Get
        End Property
        Public ReadOnly Property ObjectID As Long
            Get
                ' This gives the handle value, the same number as Handle but in decimal; in the
                ' automation API, ObjectID is the object id of the object, not its handle.
                Return pId.Handle.Value
            End Get
        End Property
        Public ReadOnly Property OwnerID As Long
            Get
                ' This gives the owner's handle value, whereas the automation API's OwnerID is the
                ' owner's object id.
                Return WithObject(Of Long)(pId, False, Function(o) o.OwnerId.Handle.Value)
            End Get
        End Property
        ''' <summary>Writes XData: group codes and values, starting with the 1001 application name.</summary>
        Public Sub SetXData(xDataType As Object, xDataValue As Object)
            Dim codes As Array = CType(xDataType, Array), vals As Array = CType(xDataValue, Array)
            Dim rb As New ResultBuffer()
            For i As Integer = 0 To codes.Length - 1
                Dim code As Integer = Convert.ToInt32(codes.GetValue(i))
                Dim v As Object = vals.GetValue(i)
                If (code = 1010 OrElse code = 1011 OrElse code = 1012 OrElse code = 1013 OrElse code = 10) AndAlso TypeOf v Is Double() Then v = ToPoint(v)
                ' the value is stored as its group code says (an enumeration arrives as its number)
                If TypeOf v Is [Enum] Then v = Convert.ToInt64(v)
                Select Case code
                    Case 1000, 1001, 1002, 1003, 1005 : v = CStr(v)
                    Case 1040, 1041, 1042 : v = CDbl(v)
                    Case 1070 : v = CShort(v)
                    Case 1071 : v = CInt(v)
                End Select
                rb.Add(New TypedValue(code, v))
            Next
            ' the automation API registers the application names itself
            Using tr As Transaction = pId.Database.TransactionManager.StartTransaction()
                Dim rat As RegAppTable = CType(tr.GetObject(pId.Database.RegAppTableId, OpenMode.ForRead), RegAppTable)
                For Each tv As TypedValue In rb.AsArray()
                    If tv.TypeCode = 1001 AndAlso Not rat.Has(CStr(tv.Value)) Then
                        rat.UpgradeOpen()
                        Dim rec As New RegAppTableRecord()
                        rec.Name = CStr(tv.Value)
                        rat.Add(rec)
                        tr.AddNewlyCreatedDBObject(rec, True)
                    End If
                Next
                tr.Commit()
            End Using
            WithObject(pId, True, Sub(o) o.XData = rb)
        End Sub
        Public Sub Delete()
            WithObject(pId, True, Sub(o) o.Erase())
        End Sub
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other As IAcadObject = TryCast(obj, IAcadObject)
            Return other IsNot Nothing AndAlso other.pId = pId
        End Function
        Public Overrides Function GetHashCode() As Integer
            Return pId.GetHashCode()
        End Function
    End Class

    Public Class IAcadEntity
        Inherits IAcadObject
        Friend Sub New(id As ObjectId)
            MyBase.New(id)
        End Sub
        Public Property Layer As String
            Get
                Return WithObject(Of String)(pId, False, Function(o) CType(o, Entity).Layer)
            End Get
            Set(value As String)
                WithObject(pId, True, Sub(o) CType(o, Entity).Layer = value)
            End Set
        End Property
        Public Property Linetype As String
            Get
                Return WithObject(Of String)(pId, False, Function(o) CType(o, Entity).Linetype)
            End Get
            Set(value As String)
                WithObject(pId, True, Sub(o) CType(o, Entity).Linetype = value)
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return WithObject(Of Boolean)(pId, False, Function(o) CType(o, Entity).Visible)
            End Get
            Set(value As Boolean)
                WithObject(pId, True, Sub(o) CType(o, Entity).Visible = value)
            End Set
        End Property
        Public Sub Move(fromPoint As Object, toPoint As Object)
            Dim d As Vector3d = ToPoint(toPoint) - ToPoint(fromPoint)
            WithObject(pId, True, Sub(o) CType(o, Entity).TransformBy(Matrix3d.Displacement(d)))
        End Sub
        Public Sub Rotate(basePoint As Object, rotationAngle As Double)
            WithObject(pId, True, Sub(o) CType(o, Entity).TransformBy(Matrix3d.Rotation(rotationAngle, Vector3d.ZAxis, ToPoint(basePoint))))
        End Sub
        Public Sub ScaleEntity(basePoint As Object, scaleFactor As Double)
            WithObject(pId, True, Sub(o) CType(o, Entity).TransformBy(Matrix3d.Scaling(scaleFactor, ToPoint(basePoint))))
        End Sub
        ''' <summary>No graphics to refresh.</summary>
        Public Sub Update()
        End Sub
        ''' <summary>No graphics: nothing to show highlighted.</summary>
        Public Sub Highlight(highlightFlag As Boolean)
        End Sub
        ''' <summary>Start and end point of a line (other entities have none: the call fails, as the automation API's does).</summary>
        Public Property StartPoint As Object
            Get
                Return ToArray(WithObject(Of Point3d)(pId, False, Function(o) CType(o, Line).StartPoint))
            End Get
            Set(value As Object)
                Dim p As Point3d = ToPoint(value)
                WithObject(pId, True, Sub(o) CType(o, Line).StartPoint = p)
            End Set
        End Property
        Public Property EndPoint As Object
            Get
                Return ToArray(WithObject(Of Point3d)(pId, False, Function(o) CType(o, Line).EndPoint))
            End Get
            Set(value As Object)
                Dim p As Point3d = ToPoint(value)
                WithObject(pId, True, Sub(o) CType(o, Line).EndPoint = p)
            End Set
        End Property
        ''' <summary>Centre of a circle or an arc.</summary>
        Public Property Center As Object
            Get
                Return ToArray(WithObject(Of Point3d)(pId, False, Function(o) CObj(o).Center))
            End Get
            Set(value As Object)
                Dim p As Point3d = ToPoint(value)
                WithObject(pId, True, Sub(o) CObj(o).Center = p)
            End Set
        End Property
        ''' <summary>Insertion point of a text (DBText: Position, MText: Location).</summary>
        Public Property InsertionPoint As Object
            Get
                Return ToArray(WithObject(Of Point3d)(pId, False, Function(o) If(TypeOf o Is MText, CType(o, MText).Location, CType(o, DBText).Position)))
            End Get
            Set(value As Object)
                Dim p As Point3d = ToPoint(value)
                WithObject(pId, True, Sub(o)
                                          If TypeOf o Is MText Then CType(o, MText).Location = p Else CType(o, DBText).Position = p
                                      End Sub)
            End Set
        End Property
        ''' <summary>Vertices of a lightweight polyline (flat x,y,x,y...) or the place of a point (x,y,z).</summary>
        Public Property Coordinates As Object
            Get
                Return WithObject(Of Double())(pId, False, Function(o)
                                                               If TypeOf o Is DBPoint Then Return ToArray(CType(o, DBPoint).Position)
                                                               Dim pl As Polyline = CType(o, Polyline), l As New List(Of Double)
                                                               For i As Integer = 0 To pl.NumberOfVertices - 1
                                                                   l.AddRange({pl.GetPoint2dAt(i).X, pl.GetPoint2dAt(i).Y})
                                                               Next
                                                               Return l.ToArray()
                                                           End Function)
            End Get
            Set(value As Object)
                Dim a As Double() = CType(value, Double())
                WithObject(pId, True, Sub(o)
                                          If TypeOf o Is DBPoint Then CType(o, DBPoint).Position = ToPoint(a) : Return
                                          For i As Integer = 0 To CType(o, Polyline).NumberOfVertices - 1
                                              CType(o, Polyline).SetPointAt(i, New Point2d(a(2 * i), a(2 * i + 1)))
                                          Next
                                      End Sub)
            End Set
        End Property
        ''' <summary>OFFSET of a curve: the offset curves, added to the curve's own space, as an array of AcadEntity.</summary>
        Public Function Offset(distance As Double) As Object
            Dim res As New List(Of AcadEntity)
            Using tr As Transaction = pId.Database.TransactionManager.StartTransaction()
                Dim crv As Curve = CType(tr.GetObject(pId, OpenMode.ForRead), Curve)
                Dim owner As BlockTableRecord = CType(tr.GetObject(crv.OwnerId, OpenMode.ForWrite), BlockTableRecord)
                For Each o As DBObject In crv.GetOffsetCurves(distance)
                    res.Add(New AcadEntity(owner.AppendEntity(CType(o, Entity))))
                    tr.AddNewlyCreatedDBObject(o, True)
                Next
                tr.Commit()
            End Using
            Return res.ToArray()
        End Function
    End Class

    Public Class AcadEntity
        Inherits IAcadEntity
        Friend Sub New(id As ObjectId)
            MyBase.New(id)
        End Sub
    End Class

    Public Class IAcadBlockReference
        Inherits AcadEntity
        Friend Sub New(id As ObjectId)
            MyBase.New(id)
        End Sub
        Private Function Br(o As DBObject) As BlockReference
            Return CType(o, BlockReference)
        End Function
        Public ReadOnly Property Name As String
            Get
                Return WithObject(Of String)(pId, False, Function(o) Br(o).Name)
            End Get
        End Property
        Public ReadOnly Property EffectiveName As String
            Get
                Return WithObject(Of String)(pId, False, Function(o)
                                                             Dim b As BlockReference = Br(o)
                                                             Dim defId As ObjectId = If(b.IsDynamicBlock, b.DynamicBlockTableRecord, b.BlockTableRecord)
                                                             Return CType(defId.GetObject(OpenMode.ForRead), BlockTableRecord).Name
                                                         End Function)
            End Get
        End Property
        Public Property InsertionPoint As Object
            Get
                Return ToArray(WithObject(Of Point3d)(pId, False, Function(o) Br(o).Position))
            End Get
            Set(value As Object)
                Dim p As Point3d = ToPoint(value)
                WithObject(pId, True, Sub(o) Br(o).Position = p)
            End Set
        End Property
        Public Property Rotation As Double
            Get
                Return WithObject(Of Double)(pId, False, Function(o) Br(o).Rotation)
            End Get
            Set(value As Double)
                WithObject(pId, True, Sub(o) Br(o).Rotation = value)
            End Set
        End Property
        Private Sub SetScale(axis As Integer, value As Double)
            WithObject(pId, True, Sub(o)
                                      Dim s As Scale3d = Br(o).ScaleFactors
                                      Br(o).ScaleFactors = New Scale3d(If(axis = 0, value, s.X), If(axis = 1, value, s.Y), If(axis = 2, value, s.Z))
                                  End Sub)
        End Sub
        Public Property XScaleFactor As Double
            Get
                Return WithObject(Of Double)(pId, False, Function(o) Br(o).ScaleFactors.X)
            End Get
            Set(value As Double)
                SetScale(0, value)
            End Set
        End Property
        ''' <summary>The attribute references, as an array of AcadAttributeReference.</summary>
        Public Function GetAttributes() As Object
            Dim ids As List(Of ObjectId) = WithObject(Of List(Of ObjectId))(pId, False, Function(o)
                                                                                             Dim l As New List(Of ObjectId)
                                                                                             For Each a As ObjectId In Br(o).AttributeCollection
                                                                                                 l.Add(a)
                                                                                             Next
                                                                                             Return l
                                                                                         End Function)
            Return ids.Select(Function(i) New AcadAttributeReference(i)).ToArray()
        End Function
    End Class

    Public Class AcadBlockReference
        Inherits IAcadBlockReference
        Friend Sub New(id As ObjectId)
            MyBase.New(id)
        End Sub
    End Class

    Public Class AcadAttributeReference
        Inherits AcadEntity
        Friend Sub New(id As ObjectId)
            MyBase.New(id)
        End Sub
        Public Property TagString As String
            Get
                Return WithObject(Of String)(pId, False, Function(o) CType(o, AttributeReference).Tag)
            End Get
            Set(value As String)
                WithObject(pId, True, Sub(o) CType(o, AttributeReference).Tag = value)
            End Set
        End Property
        Public Property TextString As String
            Get
                Return WithObject(Of String)(pId, False, Function(o) CType(o, AttributeReference).TextString)
            End Get
            Set(value As String)
                WithObject(pId, True, Sub(o) CType(o, AttributeReference).TextString = value)
            End Set
        End Property
        Public Property Invisible As Boolean
            Get
                Return WithObject(Of Boolean)(pId, False, Function(o) CType(o, AttributeReference).Invisible)
            End Get
            Set(value As Boolean)
                WithObject(pId, True, Sub(o) CType(o, AttributeReference).Invisible = value)
            End Set
        End Property
    End Class

    Public Class AcadDimOrdinate
        Inherits AcadEntity
        Friend Sub New(id As ObjectId)
            MyBase.New(id)
        End Sub
        Private Function Dm(o As DBObject) As OrdinateDimension
            Return CType(o, OrdinateDimension)
        End Function
        Public Property TextPosition As Object
            Get
                Return ToArray(WithObject(Of Point3d)(pId, False, Function(o) Dm(o).TextPosition))
            End Get
            Set(value As Object)
                Dim p As Point3d = ToPoint(value)
                WithObject(pId, True, Sub(o) Dm(o).TextPosition = p)
            End Set
        End Property
        Public Property StyleName As String
            Get
                Return WithObject(Of String)(pId, False, Function(o) CType(Dm(o).DimensionStyle.GetObject(OpenMode.ForRead), DimStyleTableRecord).Name)
            End Get
            Set(value As String)
                WithObject(pId, True, Sub(o)
                                          Dim dst As DimStyleTable = CType(o.Database.DimStyleTableId.GetObject(OpenMode.ForRead), DimStyleTable)
                                          Dm(o).DimensionStyle = dst(value)
                                      End Sub)
            End Set
        End Property
        Public Property ScaleFactor As Double
            Get
                Return WithObject(Of Double)(pId, False, Function(o) Dm(o).Dimscale)
            End Get
            Set(value As Double)
                WithObject(pId, True, Sub(o) Dm(o).Dimscale = value)
            End Set
        End Property
        Public ReadOnly Property Measurement As Double
            Get
                Return WithObject(Of Double)(pId, False, Function(o) Dm(o).Measurement)
            End Get
        End Property
    End Class

    Public Class AcadDimStyle
        Inherits IAcadObject
        Friend Sub New(id As ObjectId)
            MyBase.New(id)
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return WithObject(Of String)(pId, False, Function(o) CType(o, DimStyleTableRecord).Name)
            End Get
        End Property
    End Class

    Public Class IAcadLayer
        Inherits IAcadObject
        Friend Sub New(id As ObjectId)
            MyBase.New(id)
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return WithObject(Of String)(pId, False, Function(o) CType(o, LayerTableRecord).Name)
            End Get
        End Property
        Public Property LayerOn As Boolean
            Get
                Return WithObject(Of Boolean)(pId, False, Function(o) Not CType(o, LayerTableRecord).IsOff)
            End Get
            Set(value As Boolean)
                WithObject(pId, True, Sub(o) CType(o, LayerTableRecord).IsOff = Not value)
            End Set
        End Property
        Public Property Freeze As Boolean
            Get
                Return WithObject(Of Boolean)(pId, False, Function(o) CType(o, LayerTableRecord).IsFrozen)
            End Get
            Set(value As Boolean)
                WithObject(pId, True, Sub(o) CType(o, LayerTableRecord).IsFrozen = value)
            End Set
        End Property
        Public Property Lock As Boolean
            Get
                Return WithObject(Of Boolean)(pId, False, Function(o) CType(o, LayerTableRecord).IsLocked)
            End Get
            Set(value As Boolean)
                WithObject(pId, True, Sub(o) CType(o, LayerTableRecord).IsLocked = value)
            End Set
        End Property
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    Public Class AcadLayer
        Inherits IAcadLayer
        Friend Sub New(id As ObjectId)
            MyBase.New(id)
        End Sub
    End Class

    ''' <summary>A named UCS (origin and axis vectors, world coordinates), kept with the document.</summary>
    Public Class AcadUCS
        Friend Sub New(name As String, origin As Point3d, xAxis As Vector3d, yAxis As Vector3d)
            Me.Name = name
            pOrigin = origin
            pX = xAxis
            pY = yAxis
        End Sub
        Private pOrigin As Point3d
        Private pX As Vector3d
        Private pY As Vector3d
        Public Property Name As String
        Public Property Origin As Object
            Get
                Return ToArray(pOrigin)
            End Get
            Set(value As Object)
                pOrigin = ToPoint(value)
            End Set
        End Property
        Public Property XVector As Object
            Get
                Return New Double() {pX.X, pX.Y, pX.Z}
            End Get
            Set(value As Object)
                pX = ToPoint(value).GetAsVector()
            End Set
        End Property
        Public Property YVector As Object
            Get
                Return New Double() {pY.X, pY.Y, pY.Z}
            End Get
            Set(value As Object)
                pY = ToPoint(value).GetAsVector()
            End Set
        End Property
        ''' <summary>UCS to world matrix (Y made perpendicular to X in their plane).</summary>
        Friend Function ToMatrix() As Matrix3d
            Dim x As Vector3d = pX.GetNormal()
            Dim z As Vector3d = x.CrossProduct(pY).GetNormal()
            Dim y As Vector3d = z.CrossProduct(x)
            Return Matrix3d.AlignCoordinateSystem(Point3d.Origin, Vector3d.XAxis, Vector3d.YAxis, Vector3d.ZAxis, pOrigin, x, y, z)
        End Function
    End Class

    ''' <summary>A 3D polyline; its coordinates are a flat array x,y,z,x,y,z...</summary>
    Public Class Acad3DPolyline
        Inherits AcadEntity
        Friend Sub New(id As ObjectId)
            MyBase.New(id)
        End Sub
        Friend Shared Function ToPoints(coords As Object) As Point3dCollection
            Dim a As Double() = CType(coords, Double())
            Dim pts As New Point3dCollection()
            For i As Integer = 0 To a.Length - 3 Step 3
                pts.Add(New Point3d(a(i), a(i + 1), a(i + 2)))
            Next
            Return pts
        End Function
        ''' <summary>
        ''' The vertices. Setting them replaces the polyline by one with the new vertices (same
        ''' layer and properties); this object then stands for the new one.
        ''' </summary>
        Public Property Coordinates As Object
            Get
                Return WithObject(Of Double())(pId, False, Function(o)
                                                               Dim l As New List(Of Double)
                                                               Dim pl As Polyline3d = CType(o, Polyline3d)
                                                               For Each vid As ObjectId In pl
                                                                   Dim p As Point3d = CType(vid.GetObject(OpenMode.ForRead), PolylineVertex3d).Position
                                                                   l.AddRange({p.X, p.Y, p.Z})
                                                               Next
                                                               Return l.ToArray()
                                                           End Function)
            End Get
            Set(value As Object)
                Using tr As Transaction = pId.Database.TransactionManager.StartTransaction()
                    Dim old As Polyline3d = CType(tr.GetObject(pId, OpenMode.ForWrite), Polyline3d)
                    Dim pl As New Polyline3d(Poly3dType.SimplePoly, ToPoints(value), old.Closed)
                    pl.SetPropertiesFrom(old)
                    Dim owner As BlockTableRecord = CType(tr.GetObject(old.OwnerId, OpenMode.ForWrite), BlockTableRecord)
                    Dim newId As ObjectId = owner.AppendEntity(pl)
                    tr.AddNewlyCreatedDBObject(pl, True)
                    old.Erase()
                    tr.Commit()
                    ' From here on this wrapper holds the new id, so the handle changes and any
                    ' other wrapper of the old id refers to an erased object; the automation API
                    ' instead edits the vertices of the same object, and its handle stays the
                    ' same.
                    pId = newId
                End Using
            End Set
        End Property
    End Class

    ''' <summary>The entities of model space in drawing order.</summary>
    Public Class IAcadModelSpace
        Implements IEnumerable
        Protected ReadOnly pDb As Database
        Friend Sub New(db As Database)
            pDb = db
        End Sub
        Private Function Ids() As List(Of ObjectId)
            Dim l As New List(Of ObjectId)
            Using tr As Transaction = pDb.TransactionManager.StartTransaction()
                Dim ms As BlockTableRecord = CType(tr.GetObject(ModelSpaceId(pDb), OpenMode.ForRead), BlockTableRecord)
                For Each id As ObjectId In ms
                    If Not id.IsErased Then l.Add(id)
                Next
            End Using
            Return l
        End Function
        Public ReadOnly Property Count As Integer
            Get
                Return Ids().Count
            End Get
        End Property
        Public Function Item(index As Object) As AcadEntity
            Return CType(Wrap(Ids()(Convert.ToInt32(index))), AcadEntity)
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Ids().Select(Function(i) Wrap(i)).GetEnumerator()
        End Function
        ''' <summary>Adds a 3D polyline through the points (flat array x,y,z,...) on the current layer.</summary>
        Public Function Add3DPoly(pointsArray As Object) As Acad3DPolyline
            Using tr As Transaction = pDb.TransactionManager.StartTransaction()
                Dim ms As BlockTableRecord = CType(tr.GetObject(ModelSpaceId(pDb), OpenMode.ForWrite), BlockTableRecord)
                Dim pl As New Polyline3d(Poly3dType.SimplePoly, Acad3DPolyline.ToPoints(pointsArray), False)
                pl.SetDatabaseDefaults(pDb)
                Dim id As ObjectId = ms.AppendEntity(pl)
                tr.AddNewlyCreatedDBObject(pl, True)
                tr.Commit()
                Return New Acad3DPolyline(id)
            End Using
        End Function
    End Class

    Public Class AcadModelSpace
        Inherits IAcadModelSpace
        Friend Sub New(db As Database)
            MyBase.New(db)
        End Sub
    End Class

    Public Class AcadDimStyles
        Private ReadOnly pDb As Database
        Friend Sub New(db As Database)
            pDb = db
        End Sub
        Public Function Item(index As Object) As AcadDimStyle
            Using tr As Transaction = pDb.TransactionManager.StartTransaction()
                Dim dst As DimStyleTable = CType(tr.GetObject(pDb.DimStyleTableId, OpenMode.ForRead), DimStyleTable)
                If TypeOf index Is String Then
                    If Not dst.Has(CStr(index)) Then Throw New ArgumentException("Key not found: " & CStr(index))
                    Return New AcadDimStyle(dst(CStr(index)))
                End If
                Dim i As Integer = 0
                For Each id As ObjectId In dst
                    If i = Convert.ToInt32(index) Then Return New AcadDimStyle(id)
                    i += 1
                Next
            End Using
            Throw New ArgumentOutOfRangeException(NameOf(index))
        End Function
    End Class

    Public Class AcadLayers
        Implements IEnumerable
        Private ReadOnly pDb As Database
        Friend Sub New(db As Database)
            pDb = db
        End Sub
        Private Function Ids() As List(Of ObjectId)
            Dim l As New List(Of ObjectId)
            Using tr As Transaction = pDb.TransactionManager.StartTransaction()
                For Each id As ObjectId In CType(tr.GetObject(pDb.LayerTableId, OpenMode.ForRead), LayerTable)
                    l.Add(id)
                Next
            End Using
            Return l
        End Function
        Public ReadOnly Property Count As Integer
            Get
                Return Ids().Count
            End Get
        End Property
        ''' <summary>A layer by name or index.</summary>
        Public Function Item(index As Object) As AcadLayer
            If TypeOf index Is String Then
                Dim id As ObjectId = Bricscad.ApplicationServices.Application.LayerIdOf(pDb, CStr(index))
                If id.IsNull Then Throw New ArgumentException("Key not found: " & CStr(index))
                Return New AcadLayer(id)
            End If
            Return New AcadLayer(Ids()(Convert.ToInt32(index)))
        End Function
        ''' <summary>Adds the layer (or gives the existing one of that name).</summary>
        Public Function Add(name As String) As AcadLayer
            Using tr As Transaction = pDb.TransactionManager.StartTransaction()
                Dim lt As LayerTable = CType(tr.GetObject(pDb.LayerTableId, OpenMode.ForWrite), LayerTable)
                If lt.Has(name) Then Return New AcadLayer(lt(name))
                Dim rec As New LayerTableRecord() With {.Name = name}
                Dim id As ObjectId = lt.Add(rec)
                tr.AddNewlyCreatedDBObject(rec, True)
                tr.Commit()
                Return New AcadLayer(id)
            End Using
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Ids().Select(Function(i) New AcadLayer(i)).GetEnumerator()
        End Function
    End Class

    Public Class AcadUCSs
        ''' <summary>
        ''' Named UCSs live only in this shared in-memory map, keyed by database, and are never
        ''' written to the drawing, so they are not saved with it; in the automation API, the
        ''' UserCoordinateSystems collection is the drawing's UCS table.
        ''' </summary>
        Private Shared ReadOnly sByDoc As New Dictionary(Of Database, Dictionary(Of String, AcadUCS))
        Private ReadOnly pList As Dictionary(Of String, AcadUCS)
        Friend Sub New(db As Database)
            If Not sByDoc.TryGetValue(db, pList) Then
                pList = New Dictionary(Of String, AcadUCS)(StringComparer.OrdinalIgnoreCase)
                sByDoc(db) = pList
            End If
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return pList.Count
            End Get
        End Property
        Public Function Item(name As String) As AcadUCS
            ' Only a name is accepted here, and a name that is not present throws
            ' KeyNotFoundException from the dictionary; the automation API's Item also takes an
            ' integer index.
            Return pList(name)
        End Function
        ''' <summary>Adds (or redefines) a named UCS by its origin and points on its X and Y axes.</summary>
        Public Function Add(origin As Object, xAxisPoint As Object, yAxisPoint As Object, name As String) As AcadUCS
            Dim o As Point3d = ToPoint(origin)
            Dim u As New AcadUCS(name, o, ToPoint(xAxisPoint) - o, ToPoint(yAxisPoint) - o)
            pList(name) = u
            Return u
        End Function
    End Class

End Namespace

Namespace BricscadApp

    Public Class AcadPreferencesFiles
        ''' <summary>
        ''' Starts empty and belongs to this preferences instance only; in BricsCAD the support path
        ''' comes from the current user profile.
        ''' </summary>
        Private pSupportPath As String = ""
        ''' <summary>The support file search path, folders separated by ";".</summary>
        Public Property SupportPath As String
            Get
                Return pSupportPath
            End Get
            Set(value As String)
                pSupportPath = If(value, "")
            End Set
        End Property
    End Class

    Public Class AcadPreferences
        Public ReadOnly Property Files As New AcadPreferencesFiles()
    End Class

    Public Class IAcadUtility
        Private ReadOnly pDoc As Document
        Friend Sub New(doc As Document)
            pDoc = doc
        End Sub
        ''' <summary>Angle of the line from point1 to point2 against the X axis (radians, 0..2pi).</summary>
        Public Function AngleFromXAxis(startPoint As Object, endPoint As Object) As Double
            Dim a As Point3d = BricscadDb.ComUtil.ToPoint(startPoint), b As Point3d = BricscadDb.ComUtil.ToPoint(endPoint)
            Dim ang As Double = Math.Atan2(b.Y - a.Y, b.X - a.X)
            Return If(ang < 0, ang + 2 * Math.PI, ang)
        End Function
        ''' <summary>Converts a point between world and the current UCS.</summary>
        Public Function TranslateCoordinates(point As Object, fromCoordSystem As BricscadDb.AcCoordinateSystem, toCoordSystem As BricscadDb.AcCoordinateSystem, displacement As Integer, Optional normal As Object = Nothing) As Object
            Dim a As Double() = CType(point, Double())
            Dim ucs As Matrix3d = pDoc.Editor.CurrentUserCoordinateSystem
            ' Only acUCS moves the point. acWorld, acDisplayDCS, acPaperSpaceDCS and acOCS are all
            ' taken as world coordinates, and normal is ignored, whereas the automation API
            ' converts between each of those systems.
            Dim m As Matrix3d = Matrix3d.Identity
            If fromCoordSystem = BricscadDb.AcCoordinateSystem.acUCS Then m = ucs
            If toCoordSystem = BricscadDb.AcCoordinateSystem.acUCS Then m = ucs.Inverse() * m
            If displacement <> 0 Then
                Dim v As Vector3d = New Vector3d(a(0), a(1), If(a.Length > 2, a(2), 0.0)).TransformBy(m)
                Return New Double() {v.X, v.Y, v.Z}
            End If
            Dim p As Point3d = New Point3d(a(0), a(1), If(a.Length > 2, a(2), 0.0)).TransformBy(m)
            Return New Double() {p.X, p.Y, p.Z}
        End Function
    End Class

    Public Class AcadUtility
        Inherits IAcadUtility
        Friend Sub New(doc As Document)
            MyBase.New(doc)
        End Sub
    End Class

    ''' <summary>The automation view of a document.</summary>
    Public Class IAcadDocument
        Protected ReadOnly pDoc As Document
        Friend Sub New(doc As Document)
            pDoc = doc
        End Sub
        ''' <summary>The .NET document behind (stand-in).</summary>
        Public ReadOnly Property Document As Document
            Get
                Return pDoc
            End Get
        End Property
        Public ReadOnly Property Application As AcadApplication
            Get
                Return CType(Bricscad.ApplicationServices.Application.AcadApplication, AcadApplication)
            End Get
        End Property
        Public ReadOnly Property Name As String
            Get
                Return IO.Path.GetFileName(pDoc.Name)
            End Get
        End Property
        Public ReadOnly Property FullName As String
            Get
                Return If(pDoc.IsNamedDrawing, pDoc.Name, "")
            End Get
        End Property
        Public ReadOnly Property Path As String
            Get
                Return If(pDoc.IsNamedDrawing, IO.Path.GetDirectoryName(pDoc.Name), "")
            End Get
        End Property
        Public ReadOnly Property ModelSpace As BricscadDb.AcadModelSpace
            Get
                Return New BricscadDb.AcadModelSpace(pDoc.Database)
            End Get
        End Property
        Public ReadOnly Property Utility As AcadUtility
            Get
                Return New AcadUtility(pDoc)
            End Get
        End Property
        Public ReadOnly Property DimStyles As BricscadDb.AcadDimStyles
            Get
                Return New BricscadDb.AcadDimStyles(pDoc.Database)
            End Get
        End Property
        Public ReadOnly Property UserCoordinateSystems As BricscadDb.AcadUCSs
            Get
                Return New BricscadDb.AcadUCSs(pDoc.Database)
            End Get
        End Property
        Public Property ActiveLayer As BricscadDb.AcadLayer
            Get
                Return New BricscadDb.AcadLayer(pDoc.Database.Clayer)
            End Get
            Set(value As BricscadDb.AcadLayer)
                pDoc.Database.Clayer = value.ObjectIdValue
            End Set
        End Property
        ''' <summary>The UCS in use; setting it makes the named UCS current in the editor.</summary>
        Public Property ActiveUCS As BricscadDb.AcadUCS
            Get
                Dim ucs As Matrix3d = pDoc.Editor.CurrentUserCoordinateSystem
                Dim o As Point3d = Point3d.Origin.TransformBy(ucs)
                Return New BricscadDb.AcadUCS("", o, Vector3d.XAxis.TransformBy(ucs), Vector3d.YAxis.TransformBy(ucs))
            End Get
            Set(value As BricscadDb.AcadUCS)
                pDoc.Editor.CurrentUserCoordinateSystem = value.ToMatrix()
            End Set
        End Property
        ''' <summary>Model space when the model layout is current, else paper space.</summary>
        Public ReadOnly Property ActiveSpace As BricscadDb.AcActiveSpace
            Get
                Return If(LayoutManager.Current.CurrentLayout.Equals("Model", StringComparison.OrdinalIgnoreCase), BricscadDb.AcActiveSpace.acModelSpace, BricscadDb.AcActiveSpace.acPaperSpace)
            End Get
        End Property
        ''' <summary>True when model space is worked in through a viewport of a paper layout.</summary>
        Public ReadOnly Property MSpace As Boolean
            Get
                Return ActiveSpace = BricscadDb.AcActiveSpace.acPaperSpace AndAlso pDoc.Database.CurrentSpaceId = BricscadDb.ComUtil.ModelSpaceId(pDoc.Database)
            End Get
        End Property
        ''' <summary>A system variable; points come as arrays of three doubles.</summary>
        Public Function GetVariable(name As String) As Object
            Dim v As Object = Bricscad.ApplicationServices.Application.GetSystemVariable(name)
            If TypeOf v Is Point3d Then Return BricscadDb.ComUtil.ToArray(CType(v, Point3d))
            Return v
        End Function
        Public ReadOnly Property Layers As BricscadDb.AcadLayers
            Get
                Return New BricscadDb.AcadLayers(pDoc.Database)
            End Get
        End Property
        Public Sub SetVariable(name As String, value As Object)
            Bricscad.ApplicationServices.Application.SetSystemVariable(name, value)
        End Sub
        ''' <summary>Runs the command text now and returns when it is done.</summary>
        Public Sub SendCommand(command As String)
            CommandLine.Execute(pDoc, command)
        End Sub
        ''' <summary>Queues the command text like SendStringToExecute.</summary>
        Public Sub PostCommand(command As String)
            CommandLine.Post(pDoc, command)
        End Sub
        Public Function HandleToObject(handle As String) As Object
            Dim id As ObjectId = pDoc.Database.GetObjectId(False, New Handle(Long.Parse(handle, NumberStyles.HexNumber)), 0)
            Return BricscadDb.ComUtil.Wrap(id)
        End Function
        ''' <summary>Window handle of the document window: the stand-in has no document window (0).</summary>
        Public ReadOnly Property HWND As Long
            Get
                Return 0
            End Get
        End Property
        Private pUndoDepth As Integer
        ''' <summary>Opens an undo group (the stand-in keeps no undo history; groups are only counted).</summary>
        Public Sub StartUndoMark()
            pUndoDepth += 1
        End Sub
        Public Sub EndUndoMark()
            If pUndoDepth > 0 Then pUndoDepth -= 1
        End Sub
        Public Sub Regen(whichViewports As Integer)
            ' whichViewports is ignored here; the automation API regenerates either the active
            ' viewport or all viewports, as the argument says.
            pDoc.Editor.Regen()
        End Sub
    End Class

    Public Class AcadDocument
        Inherits IAcadDocument
        Friend Sub New(doc As Document)
            MyBase.New(doc)
        End Sub
    End Class

    Public Delegate Sub BeginFileDropEventHandler(FileName As String, ByRef Cancel As Boolean)
    Public Delegate Sub CommandEventHandler(CommandName As String)

    ''' <summary>The automation application: documents, preferences, zoom, commands and their events.</summary>
    Public Class IAcadApplication
        Public ReadOnly Property Preferences As New AcadPreferences()
        Public ReadOnly Property ActiveDocument As AcadDocument
            Get
                Dim d As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                Return If(d Is Nothing, Nothing, CType(d.AcadDocument, AcadDocument))
            End Get
        End Property
        Public ReadOnly Property Version As String
            Get
                Dim v As Version = Bricscad.ApplicationServices.Application.Version
                Return v.Major.ToString & "." & v.Minor.ToString & "s"
            End Get
        End Property
        Public ReadOnly Property Name As String
            Get
                Return "BricsCAD"
            End Get
        End Property
        ''' <summary>
        ''' Only stored, so nothing is shown or hidden; in the automation API, setting Visible shows
        ''' or hides the application window.
        ''' </summary>
        Public Property Visible As Boolean = True
        ''' <summary>Queues command text for the active document (runs when no command is active).</summary>
        Public Sub RunCommand(command As String)
            Dim d As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
            CommandLine.Post(d, command)
        End Sub
        Private Function Ed() As Bricscad.EditorInput.Editor
            Return Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
        End Function
        Public Sub ZoomExtents()
            Builtins.ZoomExtents(Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument)
        End Sub
        Public Sub ZoomWindow(lowerLeft As Object, upperRight As Object)
            Ed().ZoomTo(BricscadDb.ComUtil.ToPoint(lowerLeft), BricscadDb.ComUtil.ToPoint(upperRight))
        End Sub
        ''' <summary>Scales the view: absolute (view height = drawing units / scale) or relative to the current view.</summary>
        Public Sub ZoomScaled(scale As Double, scaleType As BricscadDb.AcZoomScaleType)
            Dim v As ViewTableRecord = Ed().GetCurrentView()
            If scaleType = BricscadDb.AcZoomScaleType.acZoomScaledAbsolute Then
                v.Height = Bricscad.EditorInput.Editor.ScreenHeight / scale
                v.Width = Bricscad.EditorInput.Editor.ScreenWidth / scale
            Else
                v.Height /= scale
                v.Width /= scale
            End If
            Ed().SetCurrentView(v)
        End Sub
        ''' <summary>
        ''' Nothing in this class raises BeginFileDrop, and only the declaring class can raise it,
        ''' so its handlers never run; BricsCAD raises it when a file is dropped on the application
        ''' window.
        ''' </summary>
        Public Event BeginFileDrop As BeginFileDropEventHandler
        Public Event CommandBegin As CommandEventHandler
        Public Event CommandEnd As CommandEventHandler
        Friend Sub OnCommandBegin(name As String)
            RaiseEvent CommandBegin(name)
        End Sub
        Friend Sub OnCommandEnd(name As String)
            RaiseEvent CommandEnd(name)
        End Sub
    End Class

    Public Class AcadApplication
        Inherits IAcadApplication
        Friend Sub New()
            ' the model space record is the ModelSpace collection of its drawing
            Teigha.DatabaseServices.DBObject.AcadObjectFactory = Function(o) If(TypeOf o Is Teigha.DatabaseServices.BlockTableRecord AndAlso
                                                                                  CType(o, Teigha.DatabaseServices.BlockTableRecord).Name = Teigha.DatabaseServices.BlockTableRecord.ModelSpace,
                                                                                  CObj(New BricscadDb.AcadModelSpace(o.Database)), BricscadDb.ComUtil.Wrap(o.ObjectId))
        End Sub
    End Class

End Namespace
