''' <summary>
''' A store \\srv5r\share\UPCstore with archives as a backup or an extraction leaves them, target
''' PCs PC5R1 (with profile alice) and NOPC5R (no share), the shipped tools beside the program and
''' the remote credentials of an earlier run.
''' </summary>
Public MustInherit Class RestoreTestBase
    Inherits UpcTestBase

    ''' <summary>
    ''' Store is the local path through which the tests write into the store the program reads as
    ''' StoreUnc.
    ''' </summary>
    Protected Const StoreUnc As String = "\\srv5r\share\UPCstore"
    Protected Const Store As String = "/srv5r/share/UPCstore"
    Protected ReadOnly Today As String = Now.ToString("yyyy-MM-dd")

    Protected Sub New()
        ' Target PC5R1's admin share holds a profile folder with NTUSER.DAT. The restore reports
        ' that profile as already existing.
        Directory.CreateDirectory("/PC5R1/c$/Users/alice")
        File.WriteAllText("/PC5R1/c$/Users/alice/NTUSER.DAT", "")
        Directory.CreateDirectory("/PC5R1/c$/Windows/SysWOW64")
        Directory.CreateDirectory(Store)
        ' The tools path is the test program's folder without its trailing slash, so the tools
        ' shipped there are the ones copied to a target.
        SetInstalled(AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c))
        Registry.SetValue(Key, "UPCStoreFolder", StoreUnc)
        Registry.SetValue(Key, "Radiobutton", "2")
        Registry.SetValue(Key, "DomainLocalUsername", "admin")
        ' The password in the older stored layout (reversed).
        Registry.SetValue(Key, "DomainLocalPassword", StrReverse("Secret1"))
    End Sub

    ''' <summary>Makes the folder of one archive of PC in the store and returns it.</summary>
    Protected Function Archive(pc As String, setName As String, ParamArray files As String()) As String
        ' The folder is store/UPC-pc/setName. setName may hold a subpath, as in Today &
        ' "/restored".
        Dim folder = Store & "/UPC-" & pc & "/" & setName
        For Each name In files
            ' Parent folders are made per file, so names like "USMT/USMT.MIG" work. The
            ' CreateDirectory after the loop makes the folder when no files are given.
            Directory.CreateDirectory(Path.GetDirectoryName(folder & "/" & name))
            File.WriteAllText(folder & "/" & name, "")
        Next
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Protected Sub StartInRestoreMode()
        StartMain()
        PassLicence()
        ' Restore mode is chosen only after the licence has been passed.
        Main.RadioButtonRestore.PerformClick()
    End Sub

    ''' <summary>Checks a listed user by clicking it.</summary>
    Protected Sub CheckUser(index As Integer)
        ' The item is checked first and then selected, so the selection handling sees it already
        ' checked.
        Main.CheckedListBoxUsers.SetItemChecked(index, True)
        Main.CheckedListBoxUsers.SelectedIndex = index
    End Sub

    Protected Shared Function Items(list As IEnumerable) As String()
        ' Turns list items into strings with ToString for comparison with string arrays.
        Return list.Cast(Of Object).Select(Function(o) o.ToString()).ToArray()
    End Function

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        ' /NOPC5R may be a file, since one test writes it as a plain file, so both a folder and a
        ' file are removed.
        For Each folder In {"/srv5r", "/PC5R1", "/NOPC5R"}
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
            If File.Exists(folder) Then File.Delete(folder)
        Next
    End Sub
End Class

Public Class RestoreTests
    Inherits RestoreTestBase

    <Fact>
    Public Sub RestoreOfABackupSetStartsOnTheTargetPc()
        ' Success.log marks a finished backup. Its two XML files are offered in the restore XML
        ' list, both checked.
        Dim backup = Archive("PC5R2", "2024-05-02", "Success.log", "MigApp.xml", "MigUser.xml")
        ' USMTuserlist.txt names the archive's users, one per line.
        File.WriteAllText(backup & "/USMTuserlist.txt", "CORP\alice" & vbCrLf)
        ' The migration store as ScanState packs it: a folder DOMAIN/user a profile.
        Directory.CreateDirectory(backup & "/USMT")
        ' The migration store is a zip at USMT/USMT.MIG holding one file in the user's Documents.
        Using store = IO.Compression.ZipFile.Open(backup & "/USMT/USMT.MIG", IO.Compression.ZipArchiveMode.Create)
            Using notes As New StreamWriter(store.CreateEntry("CORP/alice/Documents/notes.txt").Open())
                notes.Write("notes of alice")
            End Using
        End Using
        ' An earlier restore already left today's restored folder with a log. The new restore's
        ' log must no longer contain that text.
        Dim restored = Archive("PC5R1", Today & "/restored")
        File.WriteAllText(restored & "/USMTload.log", "log of an earlier restore")
        StartInRestoreMode()
        ' PC5R1's folder holds only a restore folder and is not offered as a backed-up PC.
        Assert.Equal({"PC5R2"}, Items(Main.ComboBoxBackedUpPCs.Items))
        Main.ComboBoxBackedUpPCs.SelectedIndex = 0
        Assert.Equal({"2024-05-02"}, Items(Main.ComboBoxBackupSet.Items))
        Main.ComboBoxBackupSet.SelectedIndex = 0
        Assert.Equal({"CORP\alice"}, Items(Main.CheckedListBoxUsers.Items))
        Assert.Equal({"MigApp.xml", "MigUser.xml"}, Items(Main.CheckedListBoxRestoreXML.CheckedItems))
        CheckUser(0)
        Main.ButtonShowRestoreXMLs.PerformClick()
        Assert.True(Main.GroupboxMigrationrestoreXMLfiles.Visible)
        ' Unchecking index 1, MigUser.xml, leaves only MigApp.xml as an /i: argument.
        Main.CheckedListBoxRestoreXML.SetItemChecked(1, False)
        Main.ButtonCloseMigrationRestoreXMLs.PerformClick()
        Assert.False(Main.GroupboxMigrationrestoreXMLfiles.Visible)
        Main.CheckBoxMD.Checked = True
        Main.TextBoxMD.Text = "NEWDOM"
        ' The domain box adds /MD:*:NEWDOM. Creating and enabling the account add /lac and /lae.
        Main.CheckBoxCreateUserAccount.Checked = True
        Main.CheckBoxEnableUserAccount.Checked = True
        Main.ComboBoxPcToRestoreTo.Text = "PC5R1"
        Main.ButtonCheckTargetPC.PerformClick()
        Assert.True(Main.ButtonStartRestore.Enabled)
        ' Expected order: the quoted source archive, one /i: per checked XML, /lac /lae, then
        ' /progress into the target's today/restored/USMTprog.log.
        Dim commandLine = "loadstate """ & StoreUnc & "\UPC-PC5R2\2024-05-02"" /i:""MigApp.xml"" /lac /lae /progress:""" & StoreUnc & "\UPC-PC5R1\" & Today & "\restored\USMTprog.log"" "
        Assert.StartsWith(commandLine, Main.TextBoxUSMTCommandLine.Text)
        ' /ue:*\* excludes every user, then /ui: includes the checked one back.
        Assert.Contains(" /c /MD:*:NEWDOM /ue:*\* /ui:""CORP\alice""", Main.TextBoxUSMTCommandLine.Text)

        ' Yes answers the existing-profile question so the restore goes on.
        Boxes.Answers.Enqueue(DialogResult.Yes)
        Main.ButtonStartRestore.PerformClick()
        Assert.True(MsgBoxCloser.WaitFor(Function() Boxes.All.Contains("has been started."), 30000), Boxes.All)
        Assert.Contains("The User Profile 'alice' already exists on the Target PC.", Boxes.All)
        Assert.Equal("Restore of users to 'PC5R1' has been started.", Boxes.Texts.Last())
        ' No message box may come from a background thread.
        Assert.Empty(Boxes.OffThread)
        ' The tools are copied into the target's programdata. USMTRun.cmd starts the same
        ' loadstate command minimized.
        Dim usmt = "/PC5R1/c$/programdata/UPCentral/USMT_v10/"
        Assert.True(File.Exists(usmt & "UPCrunUSMT.exe"))
        Assert.True(File.Exists(usmt & "MigDocs.xml"))
        Assert.Contains("start /min " & commandLine, File.ReadAllText(usmt & "USMTRun.cmd"))
        ' Starting writes a line to the local Restores.log and a pending file holding the target's
        ' UNC run folder. The target is then added to the watched restores.
        Assert.Contains("PC5R1 Restore started", File.ReadAllText("c:/programdata/UPCentral/Restores.log"))
        Assert.Equal(StoreUnc & "\UPC-PC5R1\" & Today, File.ReadAllText("c:/programdata/UPCentral/restores/PC5R1.txt"))
        Assert.Equal({"PC5R1 "}, Items(Main.ListBoxRestores.Items))
        ' PsExec ran the launcher on the PC, which reports into the restored folder.
        Assert.True(MsgBoxCloser.WaitFor(Function() File.Exists(restored & "/Progress.log"), 30000))
        Assert.Equal("LoadState running", File.ReadAllText(restored & "/Progress.log"))
        ' The launcher ran USMTRun.cmd: LoadState put alice's files on the target PC, in the new domain.
        Assert.True(MsgBoxCloser.WaitFor(Function() File.Exists(restored & "/USMTprog.log") AndAlso File.ReadAllText(restored & "/USMTprog.log").Contains("errorCode"), 30000))
        ' The file from the migration store must arrive in the existing profile, mapped to the new
        ' domain in the load log.
        Assert.Equal("notes of alice", File.ReadAllText("/PC5R1/c$/Users/alice/Documents/notes.txt"))
        Assert.Contains("Restoring CORP\alice as NEWDOM\alice", File.ReadAllText(restored & "/USMTload.log"))
        Assert.DoesNotContain("earlier restore", File.ReadAllText(restored & "/USMTload.log"))
        ' Monitorrunning is called directly once to read the finished result and record it.
        Main.Monitorrunning()
        Assert.Equal({"PC5R1 - Restore completed Succesfully"}, Items(Main.ListBoxRestoreStatus.Items))
        Assert.Contains("PC5R1 Restore Completed", File.ReadAllText("c:/programdata/UPCentral/Restores.log"))
    End Sub

    <Fact>
    Public Sub UsersComeFromTheProgressLogWithoutAListAndAnArchiveWithNoUsersIsRefused()
        ' Without USMTuserlist.txt, users come from the detectedUser lines of USMTprog.log. NT
        ' AUTHORITY\SYSTEM and users with includedInMigration No are left out, and OldDomain takes
        ' the kept user's domain part.
        Dim withLog = Archive("PC5R2", "2024-05-01", "USMT/USMT.MIG", "Success.log")
        File.WriteAllLines(withLog & "/USMTprog.log", {
            "01 May 2024, 10:00:01 +02:00, 00:00:01, detectedUser, NT AUTHORITY\SYSTEM, includedInMigration, Yes",
            "01 May 2024, 10:00:01 +02:00, 00:00:01, detectedUser, OLDDOM\bob, includedInMigration, Yes",
            "01 May 2024, 10:00:01 +02:00, 00:00:01, detectedUser, PC5R2\carl, includedInMigration, No"})
        ' This set has neither a user list nor a progress log, so selecting it empties the list
        ' and shows the failure message.
        Archive("PC5R2", "2024-05-02", "USMT/USMT.MIG", "Success.log")
        StartInRestoreMode()
        Main.ComboBoxBackedUpPCs.SelectedIndex = 0
        Main.ComboBoxBackupSet.SelectedIndex = 0
        Assert.Equal({"OLDDOM\bob"}, Items(Main.CheckedListBoxUsers.Items))
        Assert.Equal("OLDDOM", GetField(Main, "OldDomain"))
        Main.ComboBoxBackupSet.SelectedIndex = 1
        Assert.Empty(Main.CheckedListBoxUsers.Items)
        Assert.StartsWith("Retrieving the userlist for archive '" & StoreUnc & "\UPC-PC5R2\2024-05-02' failed.", Boxes.Texts.Last())
    End Sub

    <Fact>
    Public Sub ChangeUserNeedsMoveDomainAndItsNameIsCheckedOnTheTarget()
        ' A profile for the new user name already exists on the target.
        Directory.CreateDirectory("/PC5R1/c$/Users/bob")
        File.WriteAllText("/PC5R1/c$/Users/bob/NTUSER.DAT", "")
        Dim backup = Archive("PC5R2", "2024-05-02", "USMT/USMT.MIG", "Success.log", "MigUser.xml")
        File.WriteAllText(backup & "/USMTuserlist.txt", "CORP\alice" & vbCrLf)
        StartInRestoreMode()
        Main.ComboBoxBackedUpPCs.SelectedIndex = 0
        Main.ComboBoxBackupSet.SelectedIndex = 0
        CheckUser(0)
        ' The change-user group appears once a user is checked. Checking it also checks move
        ' domain and fills "New User".
        Assert.True(Main.GroupboxCU.Visible)
        Main.CheckBoxCU.Checked = True
        Assert.True(Main.CheckBoxMD.Checked)
        Assert.Equal("New User", Main.TextBoxCU.Text)
        Main.TextBoxMD.Text = "NEWDOM"
        ' The "/" is refused with a message and removed, leaving "bob".
        Main.TextBoxCU.Text = "bob/"
        Assert.Contains("Not allowed character", Boxes.All)
        Assert.Equal("bob", Main.TextBoxCU.Text)
        Main.ComboBoxPcToRestoreTo.Text = "PC5R1"
        Main.ButtonCheckTargetPC.PerformClick()
        ' /MU:"old":"new" carries the domain change, so no separate /MD: is written.
        Assert.Contains(" /c /MU:""CORP\alice"":""NEWDOM\bob"" /ue:*\* ", Main.TextBoxUSMTCommandLine.Text)
        Assert.DoesNotContain("/MD:", Main.TextBoxUSMTCommandLine.Text)
        ' The new name's profile exists on the target: No stops the restore before any copy.
        Boxes.Answers.Enqueue(DialogResult.No)
        ' Answering No stops the restore before anything is copied.
        Main.ButtonStartRestore.PerformClick()
        Assert.StartsWith("The User Profile 'bob' already exists on the Target PC.", Boxes.Texts.Last())
        ' No programdata folder on the target means nothing was copied, and the target group is
        ' enabled again.
        Assert.False(Directory.Exists("/PC5R1/c$/programdata"))
        Assert.True(Main.GroupBoxPCtoRestoreTo.Enabled)
        ' Unchecking move domain also unchecks change user and clears its name.
        Main.CheckBoxMD.Checked = False
        Assert.False(Main.CheckBoxCU.Checked)
        Assert.Equal("", Main.TextBoxCU.Text)
    End Sub

    <Fact>
    Public Sub ATargetThatDoesNotAnswerOrHasNoShareIsRefused()
        Dim backup = Archive("PC5R2", "2024-05-02", "USMT/USMT.MIG", "Success.log")
        File.WriteAllText(backup & "/USMTuserlist.txt", "CORP\alice" & vbCrLf)
        StartInRestoreMode()
        Main.ComboBoxBackedUpPCs.SelectedIndex = 0
        Main.ComboBoxBackupSet.SelectedIndex = 0
        CheckUser(0)
        ' The .invalid name cannot resolve, so the ping fails and Start stays disabled.
        Main.ComboBoxPcToRestoreTo.Text = "NOPC5R.invalid"
        Main.ButtonCheckTargetPC.PerformClick()
        Assert.Contains("The PC 'NOPC5R.invalid' failed a ping request", Boxes.All)
        Assert.False(Main.ButtonStartRestore.Enabled)
        ' It answers a ping, but its share can't be reached (a file stands where it would be).
        File.WriteAllText("/NOPC5R", "")
        Main.ComboBoxPcToRestoreTo.Text = "NOPC5R"
        Main.ButtonCheckTargetPC.PerformClick()
        ' The check passes on the ping alone, and the share is found unreachable only at Start.
        Assert.True(Main.ButtonStartRestore.Enabled, Boxes.All)
        Main.ButtonStartRestore.PerformClick()
        Assert.StartsWith("The user 'admin' does not have file share access to the remote PC '\\NOPC5R\c$'.", Boxes.Texts.Last())
        Assert.True(Main.GroupBoxPCtoRestoreTo.Enabled)
        ' No Restores.log line is written, so the refused restore is not recorded.
        Assert.False(File.Exists("c:/programdata/UPCentral/Restores.log"))
    End Sub
End Class
