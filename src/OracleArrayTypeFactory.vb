' Supplies the array factories that the Oracle data provider uses to build arrays for two Oracle
' collection types, mapped by attribute to Integer and Double element arrays. The generic base
' does all the array creation, and each subclass only fixes the element type and its mapping name.
Imports Oracle.DataAccess.Types

Public MustInherit Class OracleArrayTypeFactoryBase(Of T)
    Implements IOracleArrayTypeFactory

    Public Function CreateArray(ByVal numElems As Integer) As Array Implements IOracleArrayTypeFactory.CreateArray
        ' VB takes the upper bound: 3 elements means T(2), zero means T(-1); less than zero still yields one.
        If (numElems >= 0) Then
            Return New T(numElems - 1) {}
        End If
        Return New T(0) {}
    End Function

    Public Function CreateStatusArray(ByVal numElems As Integer) As Array Implements IOracleArrayTypeFactory.CreateStatusArray
        ' No status array is supplied, so callers always get Nothing here.
        Return Nothing
    End Function

    Public Overrides Function ToString() As String
        Return ""
    End Function

End Class

<OracleCustomTypeMapping("VARRAY_LONG")> _
Public Class VARRAY_LONG
    Inherits OracleArrayTypeFactoryBase(Of Integer)

    Public Overrides Function ToString() As String
        Return ""
    End Function

End Class

<OracleCustomTypeMapping("VARRAY_DOUBLE")> _
Public Class VARRAY_DOUBLE
    Inherits OracleArrayTypeFactoryBase(Of Double)

    Public Overrides Function ToString() As String
        Return ""
    End Function

End Class
