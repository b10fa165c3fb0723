' Stand-in for Oracle.DataAccess.Types (ODP.NET): the custom-type attributes and interfaces that the
' program's Oracle object types use (OracleCustomTypeMapping, OracleObjectMapping, IOracleCustomType,
' IOracleCustomTypeFactory, IOracleArrayTypeFactory, OracleUdt). The object values live in
' PostgreSQL composite types (see oracle_compat.sql); OracleUdt hands their attributes to and from
' the program's classes through a handle, as ODP.NET does.
Imports System.Runtime.InteropServices

Namespace Oracle.DataAccess.Types

    ''' <summary>Marks a class as the factory of the Oracle object or collection type UdtTypeName
    ''' (e.g. "MDSYS.SDO_GEOMETRY").</summary>
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False, Inherited:=False)>
    Public NotInheritable Class OracleCustomTypeMappingAttribute
        Inherits Attribute
        Public ReadOnly Property UdtTypeName As String
        Public Sub New(udtTypeName As String)
            Me.UdtTypeName = udtTypeName
        End Sub
    End Class

    ''' <summary>Names the Oracle object attribute that a property or field stands for.</summary>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)>
    Public NotInheritable Class OracleObjectMappingAttribute
        Inherits Attribute
        Public ReadOnly Property AttributeName As String
        Public Sub New(attributeName As String)
            Me.AttributeName = attributeName
        End Sub
    End Class

    Public Interface IOracleCustomType
        ''' <summary>Writes the object's attributes into the Oracle object pUdt (OracleUdt.SetValue).</summary>
        Sub FromCustomObject(con As Global.Oracle.DataAccess.Client.OracleConnection, pUdt As IntPtr)
        ''' <summary>Reads the object's attributes from the Oracle object pUdt (OracleUdt.GetValue).</summary>
        Sub ToCustomObject(con As Global.Oracle.DataAccess.Client.OracleConnection, pUdt As IntPtr)
    End Interface

    Public Interface IOracleCustomTypeFactory
        Function CreateObject() As IOracleCustomType
    End Interface

    Public Interface IOracleArrayTypeFactory
        Function CreateArray(numElems As Integer) As Array
        Function CreateStatusArray(numElems As Integer) As Array
    End Interface

    ''' <summary>Access to the attributes of an Oracle object during FromCustomObject/ToCustomObject.</summary>
    Public NotInheritable Class OracleUdt
        Private Sub New()
        End Sub

        Private Shared Function attributes(pUdt As IntPtr) As Dictionary(Of String, Object)
            If pUdt = IntPtr.Zero Then Throw New ArgumentException("Invalid Oracle object handle", NameOf(pUdt))
            Return CType(GCHandle.FromIntPtr(pUdt).Target, Dictionary(Of String, Object))
        End Function

        Public Shared Function GetValue(con As Global.Oracle.DataAccess.Client.OracleConnection, pUdt As IntPtr, attrName As String) As Object
            Dim v As Object = Nothing
            If attributes(pUdt).TryGetValue(attrName, v) AndAlso v IsNot Nothing Then Return v
            Return DBNull.Value
        End Function

        Public Shared Function IsDBNull(con As Global.Oracle.DataAccess.Client.OracleConnection, pUdt As IntPtr, attrName As String) As Boolean
            Dim v As Object = GetValue(con, pUdt, attrName)
            Return v Is DBNull.Value
        End Function

        Public Shared Sub SetValue(con As Global.Oracle.DataAccess.Client.OracleConnection, pUdt As IntPtr, attrName As String, value As Object)
            attributes(pUdt)(attrName) = If(value Is DBNull.Value, Nothing, value)
        End Sub
    End Class

End Namespace
