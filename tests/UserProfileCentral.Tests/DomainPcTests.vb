''' <summary>The domain's computers in the PC lists at start, and the "At startup" menu's choice.</summary>
Public Class DomainPcTests
    Inherits UpcTestBase

    ''' <summary>
    ''' Every test starts installed, with valid option 2 credentials stored, so start passes
    ''' credential validation and goes on to load the domain's PCs.
    ''' </summary>
    Public Sub New()
        SetInstalled()
        StoreCredentials("2", "admin", "Secret1")
    End Sub

    <Fact>
    Public Sub DomainPcsFillBothPcListsAtStart()
        Start()
        ' Both the backup and the restore PC lists get the same three names.
        Assert.Equal({"PC01", "PC02", "PC03"}, Main.ComboBoxPCs.Items.Cast(Of Object).Select(Function(i) CStr(i)))
        Assert.Equal({"PC01", "PC02", "PC03"}, Main.ComboBoxPcToRestoreTo.Items.Cast(Of Object).Select(Function(i) CStr(i)))
        Assert.Equal("Select PC to backup from", Main.GroupBoxBackupPC.Text)
        Assert.True(Main.RadioButtonBackup.Enabled)
    End Sub

    <Fact>
    Public Sub WithoutDomainPcsThePcIsAskedFor()
        ' An empty computers file leaves no domain PCs. A message is shown, the backup PC must be
        ' typed and the restore list stays empty.
        Using New AdFile("computers.txt", "", replace:=True)
            Start()
        End Using
        Assert.Contains("No Domain PCs found", Boxes.Texts)
        Assert.Equal("Enter PC name or IP", Main.GroupBoxBackupPC.Text)
        Assert.Empty(Main.ComboBoxPcToRestoreTo.Items)
        Assert.True(Main.RadioButtonBackup.Enabled AndAlso Main.GroupBoxBackupPC.Enabled)
    End Sub

    <Fact>
    Public Sub TheAtStartupChoiceIsSavedAndReadAtTheNextStart()
        Start()
        ' Choosing not to load writes LoadDomainPCs "0". At the next start the menu shows that
        ' choice, the list stays empty and no "not found" message appears, because no lookup is
        ' made.
        Main.DoNOTLoadDomainPCsToolStripMenuItem.PerformClick()
        Assert.Equal("0", Registry.GetValue(Key, "LoadDomainPCs", Nothing))

        Restart()
        Assert.True(Main.DoNOTLoadDomainPCsToolStripMenuItem.Checked)
        Assert.False(Main.LoadDomainPCsToolStripMenuItem.Checked)
        Assert.Empty(Main.ComboBoxPCs.Items)
        Assert.Equal("Enter PC name or IP", Main.GroupBoxBackupPC.Text)
        Assert.DoesNotContain("No Domain PCs found", Boxes.Texts)

        ' Switching back writes "1", and the next start fills the list with the three PCs again.
        Main.LoadDomainPCsToolStripMenuItem.PerformClick()
        Assert.Equal("1", Registry.GetValue(Key, "LoadDomainPCs", Nothing))
        Restart()
        Assert.True(Main.LoadDomainPCsToolStripMenuItem.Checked)
        Assert.Equal(3, Main.ComboBoxPCs.Items.Count)
    End Sub


    Private Sub Start()
        StartMain()
        PassLicence()
    End Sub
End Class
