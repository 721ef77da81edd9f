''' <summary>
''' Covers the first two kinds of start: with an empty registry the FirstRun form opens over the
''' visible main window and no message box appears, and once SetInstalled marks the program
''' installed, the missing serial is reported instead; PC selection stays disabled either way.
''' </summary>
Public Class StartTests
    Inherits UpcTestBase

    <Fact>
    Public Sub FirstRunOpensOverTheMainWindowWithACleanRegistry()
        StartMain()
        Assert.True(Main.Visible)
        Assert.True(MsgBoxCloser.WaitFor(Function() Application.OpenForms.OfType(Of UserProfileCentral.FirstRun)().Any(Function(f) f.Visible)))
        Assert.False(Main.GroupBoxSelectPC.Enabled)
        Assert.Empty(Boxes.Texts)
    End Sub

    <Fact>
    Public Sub WithoutASerialTheMainWindowKeepsPcSelectionDisabled()
        SetInstalled()
        StartMain()
        Assert.True(Main.Visible)
        Assert.False(Application.OpenForms.OfType(Of UserProfileCentral.FirstRun)().Any())
        Assert.StartsWith("No Activation Serial found.", Boxes.Texts(0))
        Assert.False(Main.GroupBoxSelectPC.Enabled)
        Assert.Equal("User Profile Central Management Center " & Main.UPCver, Main.Text)
    End Sub
End Class
