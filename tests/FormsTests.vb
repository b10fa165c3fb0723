' Every form, user control and palette tab of the program opens: built (its designer reads its
' resources), shown without a modal loop (its Load runs), then closed, with no exception on the way.
' Forms that a job test opens and closes (F_BenuetzungsArten, F_Eigentuemer, F_GmlToDXF,
' F_HMapScaleListEdit, UC_ValisMain) are left to those tests.
Imports System.Windows.Forms
Imports TORTERIO.HMap

Public Class FormsTests

    <Theory>
    <InlineData("F_AsciiImport_PntSelect")>
    <InlineData("F_ValisEnvironment")>
    <InlineData("F_ValisObjectCreate")>
    <InlineData("F_ValisObjectTypeSelect")>
    <InlineData("F_SqlStatement")>
    <InlineData("F_IDtoNameSelect")>
    <InlineData("F_HMapAG_About")>
    <InlineData("UC_HMapAGMainUI")>
    <InlineData("UC_HMapAG01")>
    <InlineData("UC_ValisObjectCreate")>
    <InlineData("UC_HMapMainUI")>
    <InlineData("UC_HMapDrawUI")>
    <InlineData("UC_HMapAsciiInOut")>
    <InlineData("UC_HMapConfig")>
    <InlineData("UC_HMapDevEnv")>
    Public Sub FormOrTab_OpensAndClosesWithoutError(typeName As String)
        ' as after HMapLoad: the palette's controls exist and the document handler is set
        TestHost.NewDrawing()
        If HMapLoad.HMapMainUI Is Nothing Then
            Dim before As Long = TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID()
            HMapLoad.HMapInitialize.InitializeValues_UserInterface()
            Assert.False(TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesErrOccured(before), "the palette was not built")
        End If
        AppGlobal.AcadDocHandler = New AcadDocHandler(Bricscad.ApplicationServices.Application.DocumentManager)

        ' the VALIS tab's Load makes itself the shared instance: the palette's one is put back after
        Dim valisShared As Reflection.FieldInfo = GetType(UC_ValisMain).GetField("pSharedInstance", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim valisBefore As Object = valisShared.GetValue(Nothing)
        ' exceptions of Load and Close handlers reach the message loop, not the caller
        Dim errors As New List(Of Exception)
        Dim onError As Threading.ThreadExceptionEventHandler = Sub(s, e) errors.Add(e.Exception)
        AddHandler Application.ThreadException, onError
        Try
            Dim t As Type = GetType(HMapLoad).Assembly.GetType("TORTERIO.HMap." & typeName, True)
            Dim ctl As Control
            Try
                ctl = CType(Activator.CreateInstance(t), Control)
            Catch ex As Reflection.TargetInvocationException
                Throw ex.InnerException    ' e.g. MissingManifestResourceException from InitializeComponent
            End Try
            Dim frm As Form = TryCast(ctl, Form)
            If frm Is Nothing Then
                frm = New Form() With {.Size = New Drawing.Size(450, 900)}
                ctl.Dock = DockStyle.Fill
                frm.Controls.Add(ctl)
            End If
            frm.Show()
            Application.DoEvents()
            Assert.True(ctl.Created, typeName & " was not shown")
            frm.Close()
            Application.DoEvents()
            frm.Dispose()
        Finally
            RemoveHandler Application.ThreadException, onError
            valisShared.SetValue(Nothing, valisBefore)
        End Try
        Assert.True(errors.Count = 0, typeName & ": " & String.Join(Environment.NewLine, errors.Select(Function(e) e.ToString())))
    End Sub

End Class
