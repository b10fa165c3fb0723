' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices): typed values, result buffers and
' group codes, as the in-memory drawing keeps them for XData, Xrecords and selection filters.
Namespace Teigha.DatabaseServices

    ''' <summary>
    ''' Only a few group codes are named here, while the public enumeration has many more. A code
    ''' missing from this list can still be passed as a number to TypedValue.
    ''' </summary>
    Public Enum DxfCode
        Start = 0
        Text = 1
        XTextString = 1
        BlockName = 2
        LayerName = 8
        Real = 40
        Int32 = 90
        LayoutName = 410
        ExtendedDataAsciiString = 1000
        ExtendedDataRegAppName = 1001
        ExtendedDataHandle = 1005
        ExtendedDataReal = 1040
        ExtendedDataInteger16 = 1070
        ExtendedDataInteger32 = 1071
    End Enum

    ''' <summary>One group code with its value.</summary>
    Public Structure TypedValue
        Private ReadOnly mCode As Short
        Private ReadOnly mValue As Object

        Public Sub New(typeCode As Integer)
            mCode = CShort(typeCode)
        End Sub

        Public Sub New(typeCode As Integer, value As Object)
            mCode = CShort(typeCode)
            mValue = value
        End Sub

        Public ReadOnly Property TypeCode As Short
            Get
                Return mCode
            End Get
        End Property

        Public ReadOnly Property Value As Object
            Get
                Return mValue
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return "(" & mCode & "," & If(mValue Is Nothing, "", mValue.ToString()) & ")"
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If Not TypeOf obj Is TypedValue Then Return False
            Dim o = DirectCast(obj, TypedValue)
            Return o.mCode = mCode AndAlso Object.Equals(o.mValue, mValue)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return mCode.GetHashCode() Xor If(mValue Is Nothing, 0, mValue.GetHashCode())
        End Function

        Public Shared Operator =(a As TypedValue, b As TypedValue) As Boolean
            Return a.Equals(b)
        End Operator

        Public Shared Operator <>(a As TypedValue, b As TypedValue) As Boolean
            Return Not a.Equals(b)
        End Operator
    End Structure

    ''' <summary>A list of typed values (XData, Xrecord data, filters).</summary>
    Public Class ResultBuffer
        Inherits Teigha.Runtime.DisposableWrapper
        Implements IEnumerable(Of TypedValue)

        Private ReadOnly mValues As New List(Of TypedValue)

        Public Sub New()
        End Sub

        Public Sub New(ParamArray values As TypedValue())
            If values IsNot Nothing Then mValues.AddRange(values)
        End Sub

        Friend Sub New(values As IEnumerable(Of TypedValue))
            If values IsNot Nothing Then mValues.AddRange(values)
        End Sub

        Public Sub Add(value As TypedValue)
            mValues.Add(value)
        End Sub

        Public Sub Add(value As Object)
            mValues.Add(DirectCast(value, TypedValue))
        End Sub

        Public Function AsArray() As TypedValue()
            Return mValues.ToArray()
        End Function

        Public Function GetEnumerator() As IEnumerator(Of TypedValue) Implements IEnumerable(Of TypedValue).GetEnumerator
            Return mValues.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mValues.GetEnumerator()
        End Function

        Public Overrides Function ToString() As String
            Return "(" & String.Join(",", mValues.Select(Function(v) v.ToString())) & ")"
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim o = TryCast(obj, ResultBuffer)
            Return o IsNot Nothing AndAlso o.mValues.SequenceEqual(mValues)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return mValues.Count
        End Function
    End Class
End Namespace
