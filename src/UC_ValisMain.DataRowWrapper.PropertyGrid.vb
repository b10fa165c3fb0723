' Wraps a DataRow in a type-descriptor object so a PropertyGrid can show it, and gives access to
' the wrapped row. setPGSelectedObject puts a row into a grid and opens only its visible top-level
' groups.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Teigha.Colors

Partial Public Class UC_ValisMain

    Partial Public Class DataRowWrapper
        Inherits TORTERIOTools.TORTERIOTypeDescriptor.TORTERIOTypeDesc

        Public ReadOnly Property DbRow As System.Data.DataRow
            Get
                Return pRow
            End Get
        End Property

        ''' <summary>
        ''' Shows the row in the grid, collapses everything, then climbs from the selected item to
        ''' the root in at most 99 steps. It expands each top-level group except those labelled
        ''' "hidden". With a grid but no row, the selection is cleared.
        ''' </summary>
        Public Shared Sub setPGSelectedObject(ByRef PG As PropertyGrid, ByRef Row As DataRow)
            If PG IsNot Nothing AndAlso Row IsNot Nothing Then
                ' Layout is suspended while the selection and expansion change, and it is resumed
                ' only in this branch.
                PG.SuspendLayout()
                Dim DRW As New DataRowWrapper(Row)
                PG.SelectedObject = DRW
                PG.CollapseAllGridItems()
                Dim gridItem As GridItem = PG.SelectedGridItem
                Dim c As Int32
                Dim bMaxLevel As Int32 = 99
                For c = 0 To bMaxLevel - 1
                    If gridItem.Parent Is Nothing Then Exit For
                    gridItem = gridItem.Parent()
                Next
                For Each cg As GridItem In gridItem.GridItems
                    If cg.Label = "hidden" Then Continue For
                    cg.Expanded = True
                Next

                PG.ResumeLayout()
            Else
                PG.SelectedObject = Nothing
            End If


        End Sub

    End Class

End Class
