' HMapValis2.HMapValis_ObjectData, which UC_ValisObjectCreate shows in its data grid and no
' first-commit file declares: the object data of a new VALIS object of one object table, as a
' grid object whose properties are the table's columns (empty values, typed by the column; ID and
' the geometry are left to the database and not shown).
Partial Public Class HMapValis2

    Public Class HMapValis_ObjectData
        Inherits TORTERIO.TORTERIOTools.TORTERIOTypeDescriptor.TORTERIOTypeDesc

        Private ReadOnly pTableName As String = ""

        ''' <summary>Reads the columns of the table (e.g. "V_1_LEITUNG"); a name that is no plain
        ''' table name, or a failed query, gives an object without properties.</summary>
        Public Sub New(ByVal TableName As String)
            MyBase.New(GetType(HMapValis_ObjectData))
            pTableName = If(TableName, "").Trim
            If Not System.Text.RegularExpressions.Regex.IsMatch(pTableName, "^[A-Za-z][A-Za-z0-9_$#]*$") Then Return
            Dim tb As DataTable = ValisDbConnect.getData("SELECT * FROM " & pTableName & " WHERE 1 = 0", False, True, pTableName, False, False, True)
            If tb Is Nothing Then Return
            For Each col As DataColumn In tb.Columns
                Dim name As String = col.ColumnName.ToUpper
                If name = "ID" OrElse name = "SDO" Then Continue For
                Dim colType As Type = If(col.DataType.IsArray, GetType(String), col.DataType)
                AddProperty(col.ColumnName, col.ColumnName, colType, col.ColumnName, Nothing, pTableName, Nothing, Nothing, False)
            Next
        End Sub

        Public ReadOnly Property TableName As String
            Get
                Return pTableName
            End Get
        End Property

    End Class

End Class
