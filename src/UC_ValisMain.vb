' Partial user control that holds two lists of table names, a data table and a constant flag fixed
' at True.
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class UC_ValisMain
    Inherits System.Windows.Forms.UserControl

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Neither list is created where it is declared, so each is Nothing until assigned.
    ''' </summary>
    Private pTableNames_Gis As List(Of String)
    Private pTableNames_Objects As List(Of String)

    Private pTBObjectTypeAndFields As DataTable

    ''' <summary>
    ''' Being a Const, this value is fixed at compile time and cannot change at run time.
    ''' </summary>
    Const createEEDfromRowData As Boolean = True

End Class
