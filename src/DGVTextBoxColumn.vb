''' <summary>
''' A DataGridView text column built from a DataColumn: header and binding take the column's name,
''' array-typed columns are flagged, and the default cell style is a lazily cloned base style with a
''' light gray background.
''' </summary>
Public Class DGVTextBoxColumn
    Inherits DataGridViewTextBoxColumn
    Private pHasArr As Boolean = False   'no array
    Private pCellStyle As DataGridViewCellStyle = Nothing
    Public Sub New(ByRef Col As DataColumn)

        MyClass.HeaderText = Col.ColumnName
        MyClass.DataPropertyName = Col.ColumnName
        If Col.DataType.IsArray Then pHasArr = True
        ' MyClass calls this class's getter, so the gray clone is created here and handed to the
        ' base style as well.
        MyBase.DefaultCellStyle = MyClass.DefaultCellStyle

    End Sub


    Public Overrides Property CellTemplate As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(value As DataGridViewCell)
            MyBase.CellTemplate = value
        End Set
    End Property

    Public Overrides Property DefaultCellStyle As DataGridViewCellStyle
        Get
            If pCellStyle Is Nothing Then
                pCellStyle = MyBase.DefaultCellStyle.Clone
                pCellStyle.BackColor = Color.LightGray
            End If
            Return pCellStyle
        End Get
        Set(value As DataGridViewCellStyle)
            pCellStyle = value
        End Set
    End Property


End Class
