Imports System.Drawing

''' <summary>
''' Store folders, advanced USMT settings, the menus, About and dark mode, from the main window of
''' an installed program (tools folder c:\UPCtools; stores under \\srv6\share).
''' </summary>
Public Class SettingsTests
    Inherits UpcTestBase

    ''' <summary>
    ''' Path.Combine returns its second argument alone when the platform treats it as rooted, and
    ''' otherwise puts it under WorkFolder; CopyUsmt and the Custom6.xml step both write through
    ''' this one path.
    ''' </summary>
    Private ReadOnly Tools As String = Path.Combine(WorkFolder, "c:/UPCtools")

    ''' <summary>
    ''' Runs after the base constructor has deleted the UPcentral key, so every test here starts
    ''' from an installed program with tools folder c:\UPCtools and four XML files saved as checked.
    ''' </summary>
    Public Sub New()
        SetInstalled()
    End Sub

    ''' <summary>
    ''' The base Dispose closes the forms and deletes WorkFolder, but the share tree sits at the
    ''' drive root outside it, so it is removed here; the Themes key written by the dark-mode theory
    ''' is deleted without error when absent.
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        If Directory.Exists("/srv6") Then Directory.Delete("/srv6", True)
        Registry.CurrentUser.DeleteSubKeyTree("Software\Microsoft\Windows\CurrentVersion\Themes", False)
    End Sub

    ''' <summary>
    ''' Setting Text alone triggers no check, because the folder is validated when the box is left;
    ''' no focus moves in a test, so the protected OnLeave is invoked by reflection.
    ''' </summary>
    Private Sub TypeStore(path As String)
        Main.TextBoxUPCStoreFolder.Text = path
        CallPrivate(Main.TextBoxUPCStoreFolder, "OnLeave", EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub StoreFoldersAreCheckedKeptSwitchedAndRemoved()
        ' NoStore is left uncreated so that its access check fails.
        Directory.CreateDirectory("/srv6/share/UPCstore")
        Directory.CreateDirectory("/srv6/share/UPCstore2")
        StartMain()
        PassLicence()
        Main.EnableToolStripMenuItem1.PerformClick()
        ' A drive-letter path is refused with the UNC message before any access check.
        TypeStore("c:\store")
        Assert.Contains("MUST use UNC path", Boxes.All)
        ' An unreachable UNC path is reported with the path quoted and is not added to the combo.
        TypeStore("\\srv6\share\NoStore")
        Assert.Contains("does not have access to the UPC Storage Folder, or the path is wrong '\\srv6\share\NoStore'", Boxes.All)
        Assert.Empty(Main.ComboBoxUPCStoreFolder.Items)
        ' Each accepted folder is appended to UPCStoreFolderList in the order typed, each followed
        ' by a semicolon, and the last one typed becomes the selected item.
        TypeStore("\\srv6\share\UPCstore2")
        TypeStore("\\srv6\share\UPCstore")
        Assert.Equal("\\srv6\share\UPCstore2;\\srv6\share\UPCstore;", CStr(Registry.GetValue(Key, "UPCStoreFolderList", "")))
        Assert.Equal("\\srv6\share\UPCstore", Main.ComboBoxUPCStoreFolder.SelectedItem)
        ' Choosing index 0 writes that folder back into the text box and into UPCStoreFolder.
        Main.ComboBoxUPCStoreFolder.SelectedIndex = 0
        Assert.Equal("\\srv6\share\UPCstore2", Main.TextBoxUPCStoreFolder.Text)
        Assert.Equal("\\srv6\share\UPCstore2", CStr(Registry.GetValue(Key, "UPCStoreFolder", "")))
        ' Remove acts on the selected entry, here index 0, and drops it from both the registry
        ' list and the combo.
        Main.ButtonRemoveStoragelocation.PerformClick()
        Assert.Equal("\\srv6\share\UPCstore;", CStr(Registry.GetValue(Key, "UPCStoreFolderList", "")))
        Assert.DoesNotContain("\\srv6\share\UPCstore2", Main.ComboBoxUPCStoreFolder.Items.Cast(Of String)())
    End Sub

    ''' <summary>The tools folder's USMT XMLs, from the program's shipped folder.</summary>
    Private Sub CopyUsmt()
        ' File.Copy without overwrite throws on an existing file, so this runs at most once per
        ' test.
        Directory.CreateDirectory(Tools & "/USMT_x64_v10")
        For Each xmlFile In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "USMT_x64_v10"))
            File.Copy(xmlFile, Tools & "/USMT_x64_v10/" & Path.GetFileName(xmlFile))
        Next
    End Sub

    ''' <summary>A click on an item of a check-on-click list: its check flips, then it is selected.</summary>
    Private Shared Sub ClickItem(list As CheckedListBox, name As String)
        ' IndexOf gives -1 for a name that matches no item exactly, and SetItemChecked then
        ' throws.
        Dim i = list.Items.IndexOf(name)
        list.SetItemChecked(i, Not list.GetItemChecked(i))
        list.SelectedIndex = i
    End Sub

    ''' <summary>
    ''' Upper-cased and sorted so that a comparison ignores case and check order; for example,
    ''' checked MigUser.xml and MigApp.xml give "MIGAPP.XML MIGUSER.XML".
    ''' </summary>
    Private Shared Function Checked(list As CheckedListBox) As String
        Return String.Join(" ", list.CheckedItems.Cast(Of String)().Select(Function(x) x.ToUpper()).OrderBy(Function(x) x))
    End Function

    <Fact>
    Public Sub AdvancedUsmtSettingsKeepClashRulesSaveResetReloadAndClose()
        CopyUsmt()
        StartMain()
        PassLicence()
        ' Show opens the defaults group and disables PC selection until the group is closed.
        Main.ShowToolStripMenuItem.PerformClick()
        Assert.True(Main.GroupBoxGroupMigrationDefaults.Visible)
        Assert.False(Main.GroupBoxSelectPC.Enabled)
        Dim list = Main.CheckedListBoxXMLdefault
        Assert.Equal("EXCLUDESYSTEMFOLDERS.XML MIGAPP.XML MIGUSER.XML WIN10.XML", Checked(list))
        ' Each of these three clicks is refused with a "Do not use" message, so the checked set
        ' stays the same and three such messages are counted.
        ClickItem(list, "MigDocs.xml")
        ClickItem(list, "MigAppO2019.xml")
        ClickItem(list, "Win7and8toWin10StickyNotes.xml")
        Assert.Equal("EXCLUDESYSTEMFOLDERS.XML MIGAPP.XML MIGUSER.XML WIN10.XML", Checked(list))
        Assert.Equal(3, Boxes.Texts.Where(Function(t) t.StartsWith("Do not use")).Count())
        ' Win10.xml is not refused, so this click unchecks it and only three files are saved.
        ClickItem(list, "Win10.xml")
        Main.CheckBoxContinueOnErrors.Checked = False
        Main.CheckBoxIgnoreNetworkDrives.Checked = False
        Main.CheckBoxFullVHDdefault.Checked = True
        Main.CheckBoxEncrypt.Checked = True
        Main.TextBoxEncryptPassword.Text = "Key6"
        Main.ComboBoxEncryptedfilesDefault.SelectedItem = "/efs:skip"
        Main.ButtonSaveUPCUSMTsettings.PerformClick()
        ' The saved names are split on spaces and sorted, since only their set is asserted, not
        ' their order.
        Assert.Equal("EXCLUDESYSTEMFOLDERS.XML MIGAPP.XML MIGUSER.XML", String.Join(" ", CStr(Registry.GetValue(Key, "CheckedXMLfiles", "")).Split({" "c}, StringSplitOptions.RemoveEmptyEntries).OrderBy(Function(x) x)))
        Assert.Equal({"0", "0", "1", "1", "/efs:skip"}, {"CheckBoxContinueOnErrors", "CheckBoxIgnoreNetworkDrives", "CheckBoxFullVHD", "CheckBoxEncrypt", "ComboBoxEncryptedfilesDefault"}.Select(Function(n) CStr(Registry.GetValue(Key, n, ""))))
        ' The encryption password is stored protected and loaded back as it was typed.
        Assert.DoesNotContain("Key6", CStr(Registry.GetValue(Key, "Encryptpassword", "")))
        Assert.Equal("Key6", Main.TextBoxEncryptPassword.Text)
        ' Saving also copies the defaults into the main window's own list and combo, then closes
        ' the group and enables PC selection again.
        Assert.Equal("EXCLUDESYSTEMFOLDERS.XML MIGAPP.XML MIGUSER.XML", Checked(Main.CheckedListBoxXML))
        Assert.Equal("/efs:skip", Main.ComboBoxEncryptedfiles.SelectedItem)
        Assert.False(Main.GroupBoxGroupMigrationDefaults.Visible)
        Assert.True(Main.GroupBoxSelectPC.Enabled)

        Main.ShowToolStripMenuItem.PerformClick()
        Main.ButtonUPCfactoryDefaults.PerformClick()
        Assert.Equal("EXCLUDESYSTEMFOLDERS.XML MIGAPP.XML MIGUSER.XML WIN10.XML", Checked(list))
        Assert.True(Main.CheckBoxContinueOnErrors.Checked And Main.CheckBoxIgnoreNetworkDrives.Checked)
        Assert.Equal("/efs:decryptcopy", Main.ComboBoxEncryptedfilesDefault.SelectedItem)
        ' A file added to the USMT folder appears after Reload without a restart.
        File.WriteAllText(Tools & "/USMT_x64_v10/Custom6.xml", "<migration urlid=""http://www.microsoft.com/migration/1.0/migxmlext/custom6""/>")
        Main.ButtonReloadXMLfiles.PerformClick()
        Assert.Contains("Custom6.xml", list.Items.Cast(Of String)())
        ' Hide and Cancel both close the group, and Cancel also enables PC selection again.
        Main.HideToolStripMenuItem.PerformClick()
        Assert.False(Main.GroupBoxGroupMigrationDefaults.Visible)
        Main.ShowToolStripMenuItem.PerformClick()
        Main.ButtonUSMTdefaultCancel.PerformClick()
        Assert.False(Main.GroupBoxGroupMigrationDefaults.Visible)
        Assert.True(Main.GroupBoxSelectPC.Enabled)
    End Sub

    <Fact>
    Public Sub WithoutSavedXmlFilesTheDefaultPairIsCheckedAndAReloadNeedsTheUsmtFolder()
        CopyUsmt()
        ' The value exists only because the constructor's SetInstalled wrote it; deleting it gives
        ' an installed program with no saved XML choice.
        Registry.CurrentUser.OpenSubKey("SOFTWARE\UPcentral", True).DeleteValue("CheckedXMLfiles")
        StartMain()
        Assert.DoesNotContain("Error loading USMT settings", Boxes.All)
        ' Without a saved choice, the list falls back to MigApp.xml and MigUser.xml, and no load
        ' error is shown.
        Assert.Equal("MIGAPP.XML MIGUSER.XML", Checked(Main.CheckedListBoxXML))
        Assert.True(Main.CheckBoxContinueOnErrors.Checked)
        ' With a tools folder that does not exist, Reload reports the tools folder plus
        ' "\USMT_x64_v10\" as missing in two messages, and the defaults list keeps its checks.
        Main.TextboxUPCToolsFolder.Text = "c:\NoTools"
        Main.ShowToolStripMenuItem.PerformClick()
        Main.ButtonReloadXMLfiles.PerformClick()
        Assert.Equal(2, Boxes.Texts.Where(Function(t) t.StartsWith("The USMT folder")).Count())
        Assert.Contains("The USMT folder 'c:\NoTools\USMT_x64_v10\' was not found.", Boxes.All)
        Assert.Equal("MIGAPP.XML MIGUSER.XML", Checked(Main.CheckedListBoxXMLdefault))
    End Sub

    <Fact>
    Public Sub MenusSwitchGroupsHeightLogsHistoryModeAndAbout()
        StartMain()
        PassLicence()
        ' The two Enable items, and then the two Disable items, switch both groups and both info
        ' labels together.
        Main.EnableToolStripMenuItem.PerformClick()
        Main.EnableToolStripMenuItem1.PerformClick()
        Assert.True(Main.GroupBoxRemoteCon.Enabled And Main.LabelRemoteAdminINFO.Visible And Main.GroupBoxFileLocations.Enabled And Main.LabelFileLocationINFO.Visible)
        Main.DisableToolStripMenuItem.PerformClick()
        Main.DisableToolStripMenuItem1.PerformClick()
        Assert.False(Main.GroupBoxRemoteCon.Enabled Or Main.LabelRemoteAdminINFO.Visible Or Main.GroupBoxFileLocations.Enabled Or Main.LabelFileLocationINFO.Visible)
        ' The height toggles by 85 pixels, from 705 to 790, and Hide brings it back exactly.
        Assert.Equal(705, Main.Height)
        Main.ShowToolStripMenuItem1.PerformClick()
        Assert.Equal(790, Main.Height)
        Main.HideToolStripMenuItem1.PerformClick()
        Assert.Equal(705, Main.Height)

        Dim logs = Path.Combine(WorkFolder, "c:/programdata/UPCentral")
        ' Cleared so that the two missing-file messages are the only texts.
        Boxes.Texts.Clear()
        Main.BackupLogToolStripMenuItem.PerformClick()
        Main.RestoreLogToolStripMenuItem.PerformClick()
        Assert.Equal({"File Does Not Exist", "File Does Not Exist"}, Boxes.Texts)
        File.WriteAllText(logs & "/Backups.log", "2026/01/02 10:00:00 PC6A Backup started")
        ' Record gives the path that the next opened document is written to; the wait allows for
        ' it to appear after the click returns, and no further message box follows.
        Dim opened = DocumentOpener.Record()
        Main.BackupLogToolStripMenuItem.PerformClick()
        Assert.True(MsgBoxCloser.WaitFor(Function() File.Exists(opened)))
        Assert.Equal("2026/01/02 10:00:00 PC6A Backup started", File.ReadAllText(opened))
        Assert.Equal(2, Boxes.Texts.Count)
        File.WriteAllText(logs & "/backups/PC6A.txt", "")
        File.WriteAllText(logs & "/restores/PC6B.txt", "")
        Main.ClearCachedBackupHistoryToolStripMenuItem.PerformClick()
        Assert.Empty(Directory.GetFiles(logs & "/backups"))
        Assert.NotEmpty(Directory.GetFiles(logs & "/restores"))
        Main.ClearCachedRestoreHistoryToolStripMenuItem.PerformClick()
        Assert.Empty(Directory.GetFiles(logs & "/restores"))

        ' The mode items relabel the status headings and store TranxitionChecked as "1" or "0".
        Main.TransToolStripMenuItem.PerformClick()
        Assert.Equal({"Extractions", "Injections", "1"}, {Main.LabelBackups.Text, Main.LabelRestores.Text, CStr(Registry.GetValue(Key, "TranxitionChecked", ""))})
        Main.USMTToolStripMenuItem.PerformClick()
        Assert.Equal({"Backups", "Restores", "0"}, {Main.LabelBackups.Text, Main.LabelRestores.Text, CStr(Registry.GetValue(Key, "TranxitionChecked", ""))})
        Main.AboutToolStripMenuItem.PerformClick()
        Assert.True(MyProject.Forms.UPCAbout.Visible)
    End Sub

    <Fact>
    Public Sub AboutShowsTheSerialStatusChecksASerialAndOkEnablesPcSelection()
        StartMain()
        ' Each pair is a serial to store (Nothing stores none) and the status About should show;
        ' the unset case must come first, because UPCSerial is never removed between passes.
        For Each serialStatus In {({Nothing, "No Serial registered. Contact PrireLio."}), ({"12345678-12345678", "Serial mismatch. Contact PrireLio."}), ({"12345678", "Serial format error. Contact PrireLio."})}
            If serialStatus(0) IsNot Nothing Then Registry.SetValue(Key, "UPCSerial", serialStatus(0))
            Main.AboutToolStripMenuItem.PerformClick()
            Assert.Equal(serialStatus(1), MyProject.Forms.UPCAbout.LabelExpirationDate.Text)
            Assert.False(MyProject.Forms.UPCAbout.ButtonOK.Enabled)
            MyProject.Forms.UPCAbout.ButtonCancel.PerformClick()
        Next
        Main.AboutToolStripMenuItem.PerformClick()
        Dim about = MyProject.Forms.UPCAbout
        Boxes.Texts.Clear()
        ' A padded serial of the two-part shape gives a mismatch and a one-part one a format
        ' error, and neither replaces the stored 12345678.
        about.TextBoxSerial.Text = " 11111111-22222222 "
        about.Button1.PerformClick()
        about.TextBoxSerial.Text = "11111111"
        about.Button1.PerformClick()
        Assert.Equal({"Serial mismatch. Contact PrireLio.", "Serial format error. Contact PrireLio."}, Boxes.Texts)
        Assert.Equal("12345678", CStr(Registry.GetValue(Key, "UPCSerial", "")))
        Assert.False(about.ButtonOK.Enabled Or Main.GroupBoxSelectPC.Enabled)
        ' OK as a passing serial leaves it.
        about.ButtonOK.Enabled = True
        about.ButtonOK.PerformClick()
        Assert.True(Main.GroupBoxSelectPC.Enabled)
        Assert.False(about.Visible)
    End Sub

    <Theory>
    <InlineData(0, True)>
    <InlineData(1, False)>
    <InlineData(Nothing, False)>
    Public Sub TheWindowFollowsTheSystemTheme(lightTheme As Object, dark As Boolean)
        ' Written only when given, so the Nothing case has no SystemUsesLightTheme value; 0
        ' expects dark colours, while 1 and absent keep the designer colours.
        If lightTheme IsNot Nothing Then Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Themes\Personalize", "SystemUsesLightTheme", lightTheme, RegistryValueKind.DWord)
        StartMain()
        Using designed As New UserProfileCentral.UPCmain()
            ' Colours are compared through ToArgb because Color equality also weighs whether a
            ' colour is named, so equal ARGB values from FromHtml and the designer could still
            ' differ.
            Assert.Equal(If(dark, ColorTranslator.FromHtml("#292423"), designed.BackColor).ToArgb(), Main.BackColor.ToArgb())
            Assert.Equal(If(dark, ColorTranslator.FromHtml("#3a3939"), designed.ListBoxBackupStatus.BackColor).ToArgb(), Main.ListBoxBackupStatus.BackColor.ToArgb())
        End Using
    End Sub
End Class
