' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices): identifiers of the in-memory drawing's
' objects (ObjectId = database + handle, Handle), their collections and the small value types
' and enumerations that go with them.
Imports Teigha.Runtime

Namespace Teigha.DatabaseServices

    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
    End Enum

    ''' <summary>The number that names an object inside its drawing file.</summary>
    Public Structure Handle
        Private ReadOnly mValue As Long

        Public Sub New(value As Long)
            mValue = value
        End Sub

        Public ReadOnly Property Value As Long
            Get
                Return mValue
            End Get
        End Property

        ''' <summary>The handle in hexadecimal, as drawings write it.</summary>
        Public Overrides Function ToString() As String
            Return mValue.ToString("X")
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is Handle AndAlso DirectCast(obj, Handle).mValue = mValue
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return mValue.GetHashCode()
        End Function

        Public Shared Operator =(a As Handle, b As Handle) As Boolean
            Return a.mValue = b.mValue
        End Operator

        Public Shared Operator <>(a As Handle, b As Handle) As Boolean
            Return a.mValue <> b.mValue
        End Operator
    End Structure

    ''' <summary>Identifies one object of one open drawing: the drawing and the object's handle.</summary>
    Public Structure ObjectId
        Private ReadOnly mDb As Database
        Private ReadOnly mHandle As Long

        Friend Sub New(db As Database, handle As Long)
            mDb = db
            mHandle = handle
        End Sub

        Public Shared ReadOnly Property Null As ObjectId
            Get
                Return New ObjectId()
            End Get
        End Property

        Public ReadOnly Property IsNull As Boolean
            Get
                Return mDb Is Nothing OrElse mHandle = 0
            End Get
        End Property

        ''' <summary>True when the id names an object that its drawing holds.</summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                Return Not IsNull AndAlso mDb.Lookup(mHandle) IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property IsErased As Boolean
            Get
                If IsNull Then Return False
                Dim o = mDb.Lookup(mHandle)
                Return o IsNot Nothing AndAlso o.IsErased
            End Get
        End Property

        Public ReadOnly Property IsEffectivelyErased As Boolean
            Get
                If IsNull Then Return False
                Dim o = mDb.Lookup(mHandle)
                Do While o IsNot Nothing
                    If o.IsErased Then Return True
                    If o.OwnerId.IsNull OrElse o.OwnerId = Me Then Exit Do
                    o = mDb.Lookup(o.OwnerId.mHandle)
                Loop
                Return False
            End Get
        End Property

        Public ReadOnly Property Handle As Handle
            Get
                Return New Handle(mHandle)
            End Get
        End Property

        Public ReadOnly Property Database As Database
            Get
                Return mDb
            End Get
        End Property

        ''' <summary>The class of the object that the id names (Nothing for a null id).</summary>
        Public ReadOnly Property ObjectClass As RXClass
            Get
                If IsNull Then Return Nothing
                Dim o = mDb.Lookup(mHandle)
                If o Is Nothing Then Return Nothing
                Return RXClass.GetClass(o.GetType())
            End Get
        End Property

        ''' <summary>Opens the object in the drawing's newest transaction (or directly, when none is open).</summary>
        Public Function GetObject(mode As OpenMode) As DBObject
            Return GetObject(mode, False, False)
        End Function

        Public Function GetObject(mode As OpenMode, openErased As Boolean) As DBObject
            Return GetObject(mode, openErased, False)
        End Function

        Public Function GetObject(mode As OpenMode, openErased As Boolean, forceOpenOnLockedLayer As Boolean) As DBObject
            If IsNull Then Throw New Teigha.Runtime.Exception(ErrorStatus.NullObjectId)
            Dim tr = mDb.TransactionManager.TopTransaction
            If tr IsNot Nothing Then Return tr.GetObject(Me, mode, openErased, forceOpenOnLockedLayer)
            Return mDb.OpenObject(Me, mode, openErased, Nothing)
        End Function

        ''' <summary>The object itself (used by the stand-in's own classes).</summary>
        Friend ReadOnly Property Target As DBObject
            Get
                If IsNull Then Return Nothing
                Return mDb.Lookup(mHandle)
            End Get
        End Property

        ''' <summary>Names an object that the drawing holds and that is not erased.</summary>
        Friend ReadOnly Property IsLive As Boolean
            Get
                Dim o = Target
                Return o IsNot Nothing AndAlso Not o.IsErased
            End Get
        End Property

        Friend ReadOnly Property HandleValue As Long
            Get
                Return mHandle
            End Get
        End Property

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is ObjectId AndAlso Me = DirectCast(obj, ObjectId)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return mHandle.GetHashCode()
        End Function

        Public Overrides Function ToString() As String
            ' Gives the handle in decimal within parentheses, so the text matches neither the
            ' hexadecimal Handle.ToString nor the public class, which prints the object's internal
            ' pointer value there.
            Return "(" & mHandle.ToString() & ")"
        End Function

        Public Shared Operator =(a As ObjectId, b As ObjectId) As Boolean
            If a.IsNull AndAlso b.IsNull Then Return True
            Return a.mHandle = b.mHandle AndAlso a.mDb Is b.mDb
        End Operator

        Public Shared Operator <>(a As ObjectId, b As ObjectId) As Boolean
            Return Not a = b
        End Operator
    End Structure

    Public Class ObjectIdCollection
        Inherits System.Collections.ObjectModel.Collection(Of ObjectId)
        Implements IDisposable

        Public Sub New()
        End Sub

        Public Sub New(ids As ObjectId())
            For Each oid In ids
                Add(oid)
            Next
        End Sub

        Private mDisposed As Boolean

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return mDisposed
            End Get
        End Property

        ''' <summary>
        ''' Only sets the flag: the items stay, and the collection can still be read and changed
        ''' after Dispose. The public class is a disposable wrapper that releases its native storage
        ''' at this point.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            mDisposed = True
        End Sub
    End Class

    Public Class DBObjectCollection
        Inherits System.Collections.ObjectModel.Collection(Of DBObject)
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>Axis-aligned box of an entity.</summary>
    Public Structure Extents3d
        Private mMin As Teigha.Geometry.Point3d
        Private mMax As Teigha.Geometry.Point3d

        Public Sub New(min As Teigha.Geometry.Point3d, max As Teigha.Geometry.Point3d)
            mMin = min
            mMax = max
        End Sub

        Public ReadOnly Property MinPoint As Teigha.Geometry.Point3d
            Get
                Return mMin
            End Get
        End Property

        Public ReadOnly Property MaxPoint As Teigha.Geometry.Point3d
            Get
                Return mMax
            End Get
        End Property

        Public Sub AddPoint(p As Teigha.Geometry.Point3d)
            mMin = New Teigha.Geometry.Point3d(Math.Min(mMin.X, p.X), Math.Min(mMin.Y, p.Y), Math.Min(mMin.Z, p.Z))
            mMax = New Teigha.Geometry.Point3d(Math.Max(mMax.X, p.X), Math.Max(mMax.Y, p.Y), Math.Max(mMax.Z, p.Z))
        End Sub

        Public Sub AddExtents(e As Extents3d)
            AddPoint(e.MinPoint)
            AddPoint(e.MaxPoint)
        End Sub

        Public Sub TransformBy(m As Teigha.Geometry.Matrix3d)
            Dim b As Extents3d = Nothing
            Dim first = True
            For Each x In {mMin.X, mMax.X}
                For Each y In {mMin.Y, mMax.Y}
                    For Each z In {mMin.Z, mMax.Z}
                        Dim p = New Teigha.Geometry.Point3d(x, y, z).TransformBy(m)
                        If first Then b = New Extents3d(p, p) : first = False Else b.AddPoint(p)
                    Next
                Next
            Next
            mMin = b.mMin
            mMax = b.mMax
        End Sub

        Public Overrides Function ToString() As String
            Return "(" & mMin.ToString() & "," & mMax.ToString() & ")"
        End Function
    End Structure

    Public Enum AnnotativeStates
        NotApplicable = 0
        [False] = 1
        [True] = 2
    End Enum

    ''' <summary>
    ''' Only the three special values are defined here. The public enumeration also lists the fixed
    ''' weights, so a cast from a weight in hundredths of a millimetre gives an unnamed value in
    ''' this stub.
    ''' </summary>
    Public Enum LineWeight
        ByLineWeightDefault = -3
        ByBlock = -2
        ByLayer = -1
    End Enum

    Public Enum Intersect
        OnBothOperands = 0
        ExtendThis = 1
        ExtendArgument = 2
        ExtendBoth = 3
    End Enum

    ''' <summary>
    ''' Only two of the public enumeration's open modes exist here.
    ''' </summary>
    Public Enum FileOpenMode
        OpenForReadAndReadShare = 1
        OpenForReadAndAllShare = 3
    End Enum

    Public Enum DwgVersion
        AC1027 = 31
        Current = 33
    End Enum

    ''' <summary>
    ''' Only these two members exist here. The public enumeration names every drawing unit, such as
    ''' inches and millimetres.
    ''' </summary>
    Public Enum UnitsValue
        Undefined = 0
        Meters = 6
    End Enum

    Public Enum TextHorizontalMode
        TextLeft = 0
        TextCenter = 1
        TextRight = 2
        TextAlign = 3
        TextMid = 4
        TextFit = 5
    End Enum

    Public Enum TextVerticalMode
        TextBase = 0
        TextBottom = 1
        TextVerticalMid = 2
        TextTop = 3
    End Enum

    ''' <summary>
    ''' Only the simple type exists here. The public enumeration also has the curve-fit and
    ''' spline-fit types.
    ''' </summary>
    Public Enum Poly2dType
        SimplePoly = 0
    End Enum

    Public Enum Poly3dType
        SimplePoly = 0
    End Enum

    ''' <summary>
    ''' Only these two members exist here. The public enumeration also has the other cloning
    ''' choices, such as the ones that rename the incoming record.
    ''' </summary>
    Public Enum DuplicateRecordCloning
        Ignore = 1
        Replace = 2
    End Enum
End Namespace
