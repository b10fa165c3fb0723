' Holds UC_ValisMain's shared state (one shared instance, the current ValisDoc, the query mode
' labels and an initialization flag), plus the constructor that builds the designer controls and
' the Dispose override.
#Region "Imports"
Imports System.Runtime.InteropServices

Imports Teigha.Runtime

Imports TORTERIO.HMap.DB2
Imports TORTERIO.HMap.Verknuepfung
Imports TORTERIO.SharedArea
Imports TORTERIO.SharedArea.Xml
Imports TORTERIO.SharedArea.Config
Imports System.Windows.Forms
#End Region

Partial Public Class UC_ValisMain
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer

    Private Shared pSharedInstance As UC_ValisMain = Nothing
    ''' <summary>
    ''' Shared, so one value serves every UC_ValisMain in the process; it starts as Nothing.
    ''' </summary>
    Private Shared pSharedValisDocCurrent As ValisDoc = Nothing

    ''' <summary>
    ''' Six labels: five "Qry:" modes that pair unfiltered and filtered variants, then PlotView.
    ''' </summary>
    Private Shared pQryFunctions() As String = {"Qry:DB gesamt (mit Filter)",
        "Qry:Fenster (ohne Filter)", "Qry:Fenster (mit Filter)", "Qry:Punkt/Abstand (ohne Filter)", "Qry:Punkt/Abstand (mit Filter)",
        "PlotView"}

    ''' <summary>
    ''' Starts True; Friend lets other code in the assembly read or clear it.
    ''' </summary>
    Friend Shared pIsInitializing As Boolean = True

    Public Sub New()
        InitializeComponent()
    End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Dispose run even if disposing the components throws.
        Try
            ' Components are released only on an explicit Dispose call, not from a finalizer, and
            ' only if the designer created them.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
