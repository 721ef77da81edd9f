''' <summary>
''' Runs Tranxition mode against a target PC reached through its c$ share: an extraction into a
''' dated store folder, an injection from an older extraction set with the domain moved, and a
''' refusal to start when the tool is missing from the store. The tests that run the tool first
''' place it in the store with PutMigrationManager, switch mode with the Trans menu item, and pick
''' PCs and users. They then check the built command line, the files copied to the target, and the
''' logs and status lines read by Monitorrunning.
''' </summary>
Public Class TranxitionTests
    Inherits RestoreTestBase

    ''' <summary>
    ''' The folder on the target that both command lines name for the tool and its XMLs, compared
    ''' literally with its trailing backslash.
    ''' </summary>
    Private Const ToolFolder As String = "c:\programdata\UPCentral\MigrationManager\"

    ''' <summary>The licensed tool as the user copies it into the store: its stand-in and two configurations.</summary>
    Private Sub PutMigrationManager()
        ' The executable comes from the test output folder, and both XMLs get only a minimal root
        ' element.
        Directory.CreateDirectory(Store & "/MigrationManager")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MigrationManager/MigrationManager.exe"), Store & "/MigrationManager/MigrationManager.exe")
        For Each name In {"Configuration.xml", "Custom.xml"}
            File.WriteAllText(Store & "/MigrationManager/" & name, "<Configuration />")
        Next
    End Sub

    <Fact>
    Public Sub ExtractionAndInjectionCommandLinesAndTheInjectionLog()
        PutMigrationManager()
        Dim extraction = Archive("PC5R2", "2024-05-02", "TranxitionXML.txt", "Success.log", "PC5R2_Ext/PC5R2_Inj.log")
        ' The set names Custom.xml as its configuration, the same file chosen during extraction
        ' below, so the injection line expects Custom.xml.
        File.WriteAllText(extraction & "/TranxitionXML.txt", "Custom.xml" & vbCrLf)
        ' A folder named DOMAIN_user under the PC's _Ext folder is what the user list shows as
        ' CORP\alice; its document is later read back from the target.
        Directory.CreateDirectory(extraction & "/PC5R2_Ext/CORP_alice/Documents")
        File.WriteAllText(extraction & "/PC5R2_Ext/CORP_alice/Documents/notes.txt", "notes of alice")
        StartMain()
        PassLicence()
        Main.TransToolStripMenuItem.PerformClick()
        Assert.True(Main.TransToolStripMenuItem.Checked)
        Assert.False(Main.USMTToolStripMenuItem.Checked)
        Assert.Equal({"Extractions", "Injections", "Extract users from", "Inject users from", "Extraction date"},
                     {Main.LabelBackups.Text, Main.LabelRestores.Text, Main.RadioButtonBackup.Text, Main.RadioButtonRestore.Text, Main.LabelBackupSet.Text})
        Assert.Equal("1", Registry.GetValue(Key, "TranxitionChecked", Nothing))

        ' Extraction: the tool's XMLs, Configuration.xml first; the one chosen is remembered.
        Main.RadioButtonBackup.PerformClick()
        ' Choosing index 1 stores XMLdefaultSelected, and clearing and retyping the PC name brings
        ' back that choice rather than the first item.
        Main.ComboBoxPCs.Text = "PC5R1"
        Assert.Equal({"Configuration.xml", "Custom.xml"}, Items(Main.ComboBoxTranxitionXMLs.Items))
        Assert.Equal("Configuration.xml", Main.ComboBoxTranxitionXMLs.Text)
        Main.ComboBoxTranxitionXMLs.SelectedIndex = 1
        Assert.Equal("Custom.xml", Registry.GetValue(Key, "XMLdefaultSelected", Nothing))
        Main.ComboBoxPCs.Text = ""
        Main.ComboBoxPCs.Text = "PC5R1"
        Assert.Equal("Custom.xml", Main.ComboBoxTranxitionXMLs.Text)
        CheckUser(0)
        ' For example, the store UNC plus \UPC-PC5R1\ and today's date becomes the quoted
        ' DATASTORE, and /AllUsers ends with a space.
        Assert.Equal("Start /WAIT " & ToolFolder & "MigrationManager.exe /AUTOEXTRACT /config " & ToolFolder & "Custom.xml /DATASTORE """ & StoreUnc & "\UPC-PC5R1\" & Today & """ /AllUsers ",
                     Main.TextBoxUSMTCommandLine.Text)

        ' Injection right after a new start, which comes up in Tranxition mode: users from the
        ' extraction's folders, the domain moved.
        Restart()
        ' Restart keeps the registry, so TranxitionChecked brings this mode back.
        Assert.True(Main.TransToolStripMenuItem.Checked)
        Main.RadioButtonRestore.PerformClick()
        Main.ComboBoxBackedUpPCs.SelectedIndex = 0
        Main.ComboBoxBackupSet.SelectedIndex = 0
        Assert.Equal({"CORP\alice"}, Items(Main.CheckedListBoxUsers.Items))
        CheckUser(0)
        ' The MD box maps the old domain to NEWDOM, which appears as /Domain CORP:NEWDOM after the
        ' user list.
        Main.CheckBoxMD.Checked = True
        Main.TextBoxMD.Text = "NEWDOM"
        Main.ComboBoxPcToRestoreTo.Text = "PC5R1"
        Main.ButtonCheckTargetPC.PerformClick()
        ' DATASTORE points at the chosen extraction set, each checked user adds a quoted
        ' /INCLUDEUSER, and two spaces separate that from /Domain.
        Dim commandLine = "Start /WAIT " & ToolFolder & "MigrationManager.exe /AUTOINJECT /config " & ToolFolder & "Custom.xml /DATASTORE """ & StoreUnc & "\UPC-PC5R2\2024-05-02"" /INCLUDEUSER ""CORP\alice""  /Domain CORP:NEWDOM "
        Assert.Equal(commandLine, Main.TextBoxUSMTCommandLine.Text)
        ' Queued before the click so that the confirmation box is answered Yes.
        Boxes.Answers.Enqueue(DialogResult.Yes)
        Main.ButtonStartRestore.PerformClick()
        Assert.True(MsgBoxCloser.WaitFor(Function() Boxes.All.Contains("has been started."), 30000), Boxes.All)
        Assert.Equal("Injection of users to 'PC5R1' has been started.", Boxes.Texts.Last())
        ' The target's c$ share is the folder /PC5R1/c$, and the tool and its configuration are
        ' copied under programdata\UPCentral there.
        Dim pc = "/PC5R1/c$/programdata/UPCentral/"
        Assert.True(File.Exists(pc & "MigrationManager/Configuration.xml"))
        Assert.True(File.Exists(pc & "UPCrunUSMT.exe"))
        Dim restored = Store & "/UPC-PC5R1/" & Today & "/restored"
        ' The script changes to the tool folder and runs the command line, then writes either the
        ' error level to Error.log or Success.log into the dated restored folder in the store.
        Assert.Equal("cd\ & cd ""programdata\UPCentral\""" & vbCrLf & commandLine & vbCrLf &
                     "IF ERRORLEVEL 1 (@echo %errorlevel% > """ & StoreUnc & "\UPC-PC5R1\" & Today & "\restored\Error.log"") else (echo Migration Succeeded > """ & StoreUnc & "\UPC-PC5R1\" & Today & "\restored\Success.log"")",
                     File.ReadAllText(pc & "USMTRun.cmd"))
        ' The restoredfrom file for the target PC records which extraction folder its users came
        ' from.
        Assert.Equal(StoreUnc & "\UPC-PC5R2\2024-05-02\PC5R2_Ext", File.ReadAllText("c:/programdata/UPCentral/restoredfrom/PC5R1.txt"))

        ' The tool injected alice on the PC; the monitor records the run and fetches its newest
        ' injection log.
        Assert.True(MsgBoxCloser.WaitFor(Function() File.Exists(restored & "/Success.log"), 30000))
        Assert.Equal("notes of alice", File.ReadAllText("/PC5R1/c$/Users/alice/Documents/notes.txt"))
        ' Called directly so that the status list and logs are updated within the test.
        Main.Monitorrunning()
        Assert.Equal({"PC5R1 - Injection completed Succesfully"}, Items(Main.ListBoxRestoreStatus.Items))
        Assert.Contains("Injected CORP\alice as NEWDOM\alice", File.ReadAllText(restored & "/Tranxition.log"))
        Assert.Contains("PC5R1 Injection Completed", File.ReadAllText("c:/programdata/UPCentral/Restores.log"))
    End Sub

    <Fact>
    Public Sub AnExtractionRunsOnThePcAndItsLogIsFetched()
        PutMigrationManager()
        StartMain()
        PassLicence()
        Main.TransToolStripMenuItem.PerformClick()
        Main.RadioButtonBackup.PerformClick()
        Main.ComboBoxPCs.Text = "PC5R1"
        CheckUser(0)
        Main.ButtonStartBackup.PerformClick()
        Assert.True(MsgBoxCloser.WaitFor(Function() Boxes.All.Contains("has been started."), 30000), Boxes.All)
        ' Extractions go into UPC-<PC>\<today's date> in the store.
        Dim extraction = Store & "/UPC-PC5R1/" & Today
        Assert.True(MsgBoxCloser.WaitFor(Function() File.Exists(extraction & "/Success.log"), 30000))
        ' The per-user folder follows the same DOMAIN_user layout that the injection test reads.
        Assert.True(File.Exists(extraction & "/PC5R1_Ext/CORP_alice/NTUSER.DAT"))
        Main.Monitorrunning()
        Assert.Equal({"PC5R1 - Extraction completed Succesfully"}, Items(Main.ListBoxBackupStatus.Items))
        Assert.Contains("Extracted CORP\alice", File.ReadAllText(extraction & "/Tranxition.log"))
        Assert.Contains("PC5R1 Extraction Completed", File.ReadAllText("c:/programdata/UPCentral/Backups.log"))
    End Sub

    <Fact>
    Public Sub WithoutMigrationManagerInTheStoreNothingStarts()
        Dim extraction = Archive("PC5R2", "2024-05-02", "TranxitionXML.txt", "Success.log")
        File.WriteAllText(extraction & "/TranxitionXML.txt", "Configuration.xml" & vbCrLf)
        Directory.CreateDirectory(extraction & "/PC5R2_Ext/CORP_alice")
        StartMain()
        PassLicence()
        Main.TransToolStripMenuItem.PerformClick()
        Main.RadioButtonBackup.PerformClick()
        Main.ComboBoxPCs.Text = "PC5R1"
        ' With no tool in the store, picking a PC reports the missing Configuration.xml path and
        ' offers no XMLs.
        Assert.StartsWith(StoreUnc & "\MigrationManager\Configuration.xml not found", Boxes.Texts.Last())
        Assert.Empty(Main.ComboBoxTranxitionXMLs.Items)
        ' Its configuration alone is not enough for an injection.
        Main.ComboBoxPCs.Text = ""
        Directory.CreateDirectory(Store & "/MigrationManager")
        File.WriteAllText(Store & "/MigrationManager/Configuration.xml", "")
        Main.RadioButtonRestore.PerformClick()
        Main.ComboBoxBackedUpPCs.SelectedIndex = 0
        Main.ComboBoxBackupSet.SelectedIndex = 0
        CheckUser(0)
        Main.ComboBoxPcToRestoreTo.Text = "PC5R1"
        Main.ButtonCheckTargetPC.PerformClick()
        ' The start is refused with the copy instruction, nothing reaches the target's
        ' programdata, and the mode menu stays enabled.
        Main.ButtonStartRestore.PerformClick()
        Assert.StartsWith("To utilize Tranxition Migration Manager, please copy", Boxes.Texts.Last())
        Assert.False(Directory.Exists("/PC5R1/c$/programdata"))
        Assert.True(Main.ModeToolStripMenuItem.Enabled)
    End Sub
End Class
