' The part of UC_ValisMain.DataRowWrapper that its users need and no first-commit file declares:
' the wrapped row (pRow, read by DbRow) and the constructor New(Row). Each column of the row
' becomes a property of the grid object, named and labelled by the column name (the grid's
' change handler in UC_ValisMain.4 writes the changed value back to the row's column of that
' label), valued by the row, in the row table's category. Columns whose values a property grid
' can't edit (arrays, geometry objects) and the ID are read-only.
Partial Public Class UC_ValisMain

    Partial Public Class DataRowWrapper

        Private ReadOnly pRow As System.Data.DataRow

        Public Sub New(ByRef Row As System.Data.DataRow)
            MyBase.New(GetType(DataRowWrapper))
            pRow = Row
            If Row Is Nothing Then Return
            For Each col As System.Data.DataColumn In Row.Table.Columns
                Dim value As Object = Row(col)
                If value Is DBNull.Value Then value = Nothing
                Dim editable As Boolean = (col.DataType.IsPrimitive OrElse col.DataType Is GetType(String) OrElse
                                           col.DataType Is GetType(Decimal) OrElse col.DataType Is GetType(Date))
                Dim isReadOnly As Boolean = col.ReadOnly OrElse Not editable OrElse col.ColumnName.ToUpper = "ID"
                AddProperty(col.ColumnName, col.ColumnName, If(editable, col.DataType, GetType(String)),
                            col.ColumnName, If(editable OrElse value Is Nothing, value, value.ToString),
                            Row.Table.TableName, Nothing, Nothing, isReadOnly)
            Next
        End Sub

    End Class

End Class
