' HMapValisDbConnector (the maker's VALIS database library, written from its callers): base of the
' program's Oracle object classes (SdoPoint, SdoGeometry). A subclass maps its properties to the
' object's attributes in MapFromCustomObject/MapToCustomObject with SetValue/GetValue; the base is
' the class's own factory for the custom-type mapping.
Imports Oracle.DataAccess.Client
Imports Oracle.DataAccess.Types

Public MustInherit Class OracleCustomTypeBase(Of T As {OracleCustomTypeBase(Of T), New})
    Implements IOracleCustomType, IOracleCustomTypeFactory

    Private pCon As OracleConnection
    Private pUdt As IntPtr

    Public Function CreateObject() As IOracleCustomType Implements IOracleCustomTypeFactory.CreateObject
        Return New T()
    End Function

    Public Sub FromCustomObject(con As OracleConnection, pUdt As IntPtr) Implements IOracleCustomType.FromCustomObject
        pCon = con
        Me.pUdt = pUdt
        Try
            MapFromCustomObject()
        Finally
            Me.pUdt = IntPtr.Zero
        End Try
    End Sub

    Public Sub ToCustomObject(con As OracleConnection, pUdt As IntPtr) Implements IOracleCustomType.ToCustomObject
        pCon = con
        Me.pUdt = pUdt
        Try
            MapToCustomObject()
        Finally
            Me.pUdt = IntPtr.Zero
        End Try
    End Sub

    ''' <summary>Writes the properties into the Oracle object (SetValue per attribute).</summary>
    Public MustOverride Sub MapFromCustomObject()

    ''' <summary>Reads the properties from the Oracle object (GetValue per attribute).</summary>
    Public MustOverride Sub MapToCustomObject()

    ''' <summary>Sets an attribute; Nothing leaves it NULL.</summary>
    Protected Sub SetValue(attributeName As String, value As Object)
        If value IsNot Nothing Then OracleUdt.SetValue(pCon, pUdt, attributeName, value)
    End Sub

    ''' <summary>An attribute's value; a NULL gives Nothing (the type's default).</summary>
    Protected Function GetValue(Of TValue)(attributeName As String) As TValue
        If OracleUdt.IsDBNull(pCon, pUdt, attributeName) Then Return Nothing
        Return CType(OracleUdt.GetValue(pCon, pUdt, attributeName), TValue)
    End Function

End Class
