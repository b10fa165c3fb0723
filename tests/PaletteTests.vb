' The palette that the plug-in builds once its licence check has passed.
Imports TORTERIO.HMap

''' <summary>
''' Checks the palette set that InitializeValues_UserInterface builds, read back from a shared field
''' of HMapLoad.
''' </summary>
Public Class PaletteTests

    <Fact>
    Public Sub UserInterface_BuildsThePaletteWithItsTabs()
        ' A drawing is opened first, so that a document exists when the user interface is built.
        TestHost.NewDrawing()
        HMapLoad.HMapInitialize.InitializeValues_UserInterface()

        ' The palette set is read from HMapLoad's shared field pHMapPaletteSet.
        Dim ps As Bricscad.Windows.PaletteSet = TestHost.SharedField(GetType(HMapLoad), "pHMapPaletteSet")
        Assert.NotNull(ps)
        Dim names As New List(Of String)
        ' The tab names are collected by index, so the order of the tabs can be checked.
        For i As Integer = 0 To ps.Count - 1
            names.Add(ps(i).Name)
        Next
        Assert.Equal("HMap", names(0))
        Assert.Contains("AsciiInOut", names)
        Assert.Contains("Einstellungen", names)
        Assert.Contains("DevEnv", names)
        ' The stored index must point at the AsciiInOut tab, not merely at some tab.
        Assert.Equal("AsciiInOut", names(HMapLoad.pHMapAsciiInOutUI_Index))
    End Sub

End Class
