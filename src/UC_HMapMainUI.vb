Imports TORTERIOBricsCADConn
Imports TORTERIOBricsCADConn.LayerPlayOffError
Imports TORTERIOTypeDescriptor
Imports BricscadApp
Imports HMapVerkDB2

Partial Public Class UC_HMapMainUI
  Inherits System.Windows.Forms.UserControl

  'Required by the Windows Form Designer

  Private pPrevSize As System.Drawing.Size = New System.Drawing.Size(0, 0)

  ''' <summary>
  ''' Shared, so this one flag holds for every instance of the control, not for each panel.
  ''' </summary>
  Private Shared pComboListIsCurrentlyFilling As Boolean = False
  Friend Shared BreakLineTypeStr As String = ""

    ''' <summary>
    ''' Konstructor der auch die Komponenten initialisiert
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
    ' Dieser Aufruf ist für den Designer erforderlich.
    InitializeComponent()

  End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      ' Managed components are released only on an explicit Dispose; when called from a finalizer
      ' they may already be collected.
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
      MyBase.Dispose(disposing)
    End Sub

End Class
