''' <summary>
''' Backup from the remote PCs PC5A (two profiles, 64-bit) and PC5B (no profiles) to the store
''' \\srv5\share\UPC store (a folder name with a space); NOPC5 is a name that does not resolve.
''' </summary>
Public Class BackupTests
    Inherits UpcTestBase

    ''' <summary>
    ''' The space in the folder name is why the expected command lines quote the store path.
    ''' </summary>
    Private Const Store As String = "\\srv5\share\UPC store"
    ''' <summary>
    ''' Backups go to one folder per PC and day, named Store\UPC-&lt;pc&gt;\&lt;yyyy-MM-dd&gt;.
    ''' </summary>
    Private ReadOnly Today As String = Date.Today.ToString("yyyy-MM-dd")

    Public Sub New()
        ' Folders left by an earlier failed run are removed first, so every test starts from the
        ' same layout.
        For Each made In {"/PC5A", "/PC5B", "/srv5"}
            If Directory.Exists(made) Then Directory.Delete(made, True)
        Next
        ' Only alice and bob get NTUSER.DAT, so Public is not counted as a profile and listing
        ' PC5A gives exactly two users.
        For Each profile In {"alice", "bob", "Public"}
            Directory.CreateDirectory("/PC5A/c$/Users/" & profile)
            If profile <> "Public" Then File.WriteAllText("/PC5A/c$/Users/" & profile & "/NTUSER.DAT", "")
        Next
        Directory.CreateDirectory("/PC5A/c$/programdata")
        ' SysWOW64 is what marks PC5A as 64-bit; the VHD test expects disk2vhd64.exe because of
        ' it.
        Directory.CreateDirectory("/PC5A/c$/Windows/SysWOW64")
        ' PC5B has an empty Users folder, which leads to the "0 user profiles found" case.
        Directory.CreateDirectory("/PC5B/c$/Users")
        Directory.CreateDirectory("/PC5B/c$/programdata")
        Directory.CreateDirectory("/srv5/share/UPC store")
        ' The tools folder as FirstRun's Install leaves it, from the program's shipped folders.
        Dim shipped As String = AppDomain.CurrentDomain.BaseDirectory
        ' Only files inside subfolders of the base directory pass the filter, because their
        ' relative path still holds a '/'. They are copied to c:/UPCtools under the same relative
        ' paths.
        For Each shippedFile In Directory.GetFiles(shipped, "*", SearchOption.AllDirectories).Where(Function(f) f.Substring(shipped.Length).TrimStart("/"c).Contains("/"))
            Dim copy As String = "c:/UPCtools/" & shippedFile.Substring(shipped.Length).TrimStart("/"c)
            Directory.CreateDirectory(Path.GetDirectoryName(copy))
            File.Copy(shippedFile, copy)
        Next
        SetInstalled()
        ' The settings are written before StartMain so the form starts with them; the password is
        ' stored reversed.
        Registry.SetValue(Key, "Radiobutton", "2")
        Registry.SetValue(Key, "DomainLocalUsername", "admin")
        Registry.SetValue(Key, "DomainLocalPassword", StrReverse("Secret1"))
        Registry.SetValue(Key, "UPCStoreFolder", Store)
        StartMain()
        PassLicence()
        Main.RadioButtonBackup.Checked = True
        ' Single() fails unless exactly one box appeared during start. The first 27 characters are
        ' exactly the activation message, and the list is cleared so each test counts only its own
        ' boxes.
        Assert.Equal("No Activation Serial found.", Boxes.Texts.Single().Substring(0, 27))
        Boxes.Texts.Clear()
    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        For Each made In {"/PC5A", "/PC5B", "/srv5"}
            If Directory.Exists(made) Then Directory.Delete(made, True)
        Next
    End Sub

    Private Sub ListUsers(pc As String)
        Main.ComboBoxPCs.Text = pc
        Main.ButtonListUsers.PerformClick()
    End Sub

    Private Sub Check(index As Integer)
        ' Unlike the Form1Tests helper there is no reset to -1, so the selection only changes when
        ' another item is chosen.
        Main.CheckedListBoxUsers.SetItemChecked(index, True)
        Main.CheckedListBoxUsers.SelectedIndex = index
    End Sub

    Private Function StartBackup(startedOrCanceled As String) As String
        ' Only boxes after this count are searched and returned, joined by LF, which lets the
        ' caller compare the whole text exactly. The failure message shows every text.
        Dim before As Integer = Boxes.Texts.Count
        Main.ButtonStartBackup.PerformClick()
        Assert.True(MsgBoxCloser.WaitFor(Function() Boxes.Texts.Skip(before).Any(Function(t) t.Contains(startedOrCanceled)), 40000), Boxes.All)
        ' The start's messages come from the form's thread.
        Assert.Empty(Boxes.OffThread)
        ' A started run ends when ScanState, started on the PC by USMTRun.cmd, ends its progress log.
        If startedOrCanceled = "has been started" Then Assert.True(MsgBoxCloser.WaitFor(Function() ProgressLog().Contains("errorCode"), 30000), ProgressLog())
        Return String.Join(vbLf, Boxes.Texts.Skip(before))
    End Function

    Private Function ProgressLog() As String
        Dim log As String = "/srv5/share/UPC store/UPC-PC5A/" & Today & "/USMTprog.log"
        Return If(File.Exists(log), File.ReadAllText(log), "")
    End Function

    <Fact>
    Public Sub UsersListedFromThePcAreBackedUpThroughPsExec()
        Main.ComboBoxPCs.Text = "PC5A"
        Main.ButtonCheckBackupPCavailability.PerformClick()
        ' A green button means the PC answered the availability check.
        Assert.Equal(Drawing.Color.Green, Main.ButtonCheckBackupPCavailability.ForeColor)
        Main.ButtonListUsers.PerformClick()
        ' Listing users completes asynchronously, so the test waits up to 20 s for both items.
        Assert.True(MsgBoxCloser.WaitFor(Function() Main.CheckedListBoxUsers.Items.Count = 2, 20000), Boxes.All)
        Assert.Equal({"CORP\alice", "CORP\bob"}, Main.CheckedListBoxUsers.Items.Cast(Of String)())
        Assert.Contains("2 user profiles found", File.ReadAllText("/PC5A/c$/programdata/UPCentral/RunStatus.log"))
        Check(0)
        Dim line As String = Main.TextBoxUSMTCommandLine.Text
        Assert.StartsWith("scanstate """ & Store & "\UPC-PC5A\" & Today & """ /i:", line)
        For Each xmlFile In {"ExcludeSystemFolders.xml", "MigApp.xml", "MigUser.xml", "Win10.xml"}
            Assert.Contains(" /i:""" & xmlFile & """ ", line)
        Next
        ' /ue:*\* leaves out every user, but /ui: is tested first in Detected, so alice is
        ' included and bob gets includedInMigration "No".
        Assert.EndsWith(" /vsc /o /localonly /c /ue:*\* /ui:""CORP\alice"" /efs:decryptcopy", line)
        Assert.False(Main.ButtonSelectedUserDefaults.Visible)

        Assert.Contains("Backup of users from 'PC5A' has been started.", StartBackup("has been started"))
        Dim onPc As String = "/PC5A/c$/programdata/UPCentral/USMT_v10/"
        ' LF is turned into CRLF and doubled CRs are collapsed, so the script compares equal
        ' whether it was written with LF or CRLF line ends.
        Assert.Equal("cd\ & cd ""programdata\UPCentral\USMT_v10\""" & vbCrLf & "start /min " & line & vbCrLf, File.ReadAllText(onPc & "USMTRun.cmd").Replace(vbLf, vbCrLf).Replace(vbCr & vbCr, vbCr))
        Assert.True(File.Exists(onPc & "MigApp.xml"))
        Assert.True(File.Exists(onPc & "UPCrunUSMT.exe"))
        Assert.True(File.Exists("/PC5A/c$/users/public/documents/UPCentral/USMTab/USMTafterburner.exe"))
        Dim backup As String = "/srv5/share/UPC store/UPC-PC5A/" & Today & "/"
        Assert.Equal("CORP\alice", File.ReadAllText(backup & "USMTuserlist.txt").Trim())
        Assert.True(File.Exists(backup & "MigUser.xml"))
        Assert.Contains("PC5A Backup started", File.ReadAllText("c:/programdata/UPCentral/Backups.log"))
        ' PC5A.txt holds the path of the running backup; the monitor deletes it once it records
        ' completion.
        Assert.Equal(Store & "\UPC-PC5A\" & Today, File.ReadAllText("c:/programdata/UPCentral/backups/PC5A.txt"))
        Assert.Contains("PC5A ", Main.ListBoxBackups.Items.Cast(Of String)())
        ' PsExec ran UPCrunUSMT on the PC, which ran USMTRun.cmd: ScanState packed alice's profile.
        Assert.Contains("detectedUser, CORP\bob, includedInMigration, No", ProgressLog())
        Assert.Contains("errorCode, 0, numberOfIgnoredErrors, 0", ProgressLog())
        Using archive = IO.Compression.ZipFile.OpenRead(backup & "USMT/USMT.MIG")
            ' alice's profile holds only NTUSER.DAT, stored under the entry name
            ' DOMAIN/user/relative path.
            Assert.Equal({"CORP/alice/NTUSER.DAT"}, archive.Entries.Select(Function(entry) entry.FullName))
        End Using
        Assert.Contains("CORP\alice", File.ReadAllText(backup & "USMTscan.log"))
        ' UPCrunUSMT got the store's path whole.
        Assert.Equal("ScanState running", File.ReadAllText(backup & "Progress.log"))
        ' The monitor's next pass records the finished backup.
        Main.Monitorrunning()
        Assert.Equal({"PC5A - USMT Backup completed Succesfully."}, Main.ListBoxBackupStatus.Items.Cast(Of String)())
        Assert.Contains("PC5A Backup Completed", File.ReadAllText("c:/programdata/UPCentral/Backups.log"))
        Assert.False(File.Exists("c:/programdata/UPCentral/backups/PC5A.txt"))
    End Sub

    <Fact>
    Public Sub APcThatDoesNotAnswerIsReportedAtEachStep()
        Main.ComboBoxPCs.Text = "NOPC5"
        Main.ButtonCheckBackupPCavailability.PerformClick()
        Main.ButtonListUsers.PerformClick()
        Check(0)
        Main.ButtonStartBackup.PerformClick()
        ' Each of the three steps shows exactly one ping failure box and goes no further.
        Assert.Equal(3, Boxes.Texts.Count)
        Assert.All(Boxes.Texts, Sub(t) Assert.Matches("^The PC 'NOPC5' (Does not answer|failed) a ping request$", t))
        Assert.NotEqual(Drawing.Color.Green, Main.ButtonCheckBackupPCavailability.ForeColor)
        Assert.True(Main.ButtonListUsers.Enabled)
        ' No store folder is created for a PC that never answered.
        Assert.False(Directory.Exists("/srv5/share/UPC store/UPC-NOPC5"))
    End Sub

    <Fact>
    Public Sub ListingUsersNeedsTheToolsFolderAndThePcShare()
        Main.TextboxUPCToolsFolder.Text = "c:\NoTools"
        ListUsers("PC5A")
        ' The helper is looked for under the Tools subfolder of the tools folder, so a wrong root
        ' is reported with that full path.
        Assert.Contains("does not have access to the UPC Tools Folder, or the path is wrong 'c:\NoTools\Tools\UPCGetUsers.exe'", Boxes.All)
        Main.TextboxUPCToolsFolder.Text = "c:\UPCtools"
        ' Without programdata on PC5B the share check fails, and its message is the second box,
        ' after the tools error.
        Directory.Delete("/PC5B/c$/programdata")
        ListUsers("PC5B")
        Assert.Contains("'admin' does not have file share access to the remote PC '\\PC5B\c$'.", Boxes.Texts(1))
        Assert.True(Main.ButtonListUsers.Enabled)
    End Sub

    <Fact>
    Public Sub APcWithNoProfilesTimesOutWithItsRunStatusLog()
        ' The path returned here is expected to receive a copy of the PC's RunStatus.log, which is
        ' checked below for "0 user profiles found".
        Dim opened = DocumentOpener.Record()
        ListUsers("PC5B")
        Assert.True(MsgBoxCloser.WaitFor(Function() File.Exists("/PC5B/c$/programdata/UPCentral/RunStatus.log")))
        ' Near the end of the 100 s that the helper is given.
        SetField(Main, "TimerWaitCount", 98)
        ' With the counter set close to its limit, the timeout box comes within the 5 s waited
        ' here.
        Assert.True(MsgBoxCloser.WaitFor(Function() Boxes.Texts.Count > 0, 5000))
        Assert.StartsWith("'PC5B' did not finish processing users within the time limit " & vbCrLf & "or no users found.", Boxes.Texts(0))
        Assert.True(MsgBoxCloser.WaitFor(Function() File.Exists(opened) AndAlso New FileInfo(opened).Length > 0))
        Assert.Contains("0 user profiles found", File.ReadAllText(opened))
        Assert.Empty(Main.CheckedListBoxUsers.Items)
        Assert.True(Main.ButtonListUsers.Enabled)
    End Sub

    <Fact>
    Public Sub AllUsersTakesOneTimeLimitAndItsSavedDefault()
        Main.ComboBoxPCs.Text = "PC5A"
        ' These entries are selection rules rather than users; checking /ExcludeLocal also checks
        ' /AllUsers.
        Assert.Equal({"/AllUsers", "/ExcludeLocal", "/ExcludeNotLoggedIn 10 days", "/ExcludeNotLoggedIn 30 days", "/ExcludeNotLoggedIn 60 days"}, Main.CheckedListBoxUsers.Items.Cast(Of String)())
        Check(1)
        Assert.True(Main.CheckedListBoxUsers.GetItemChecked(0))
        Check(3)
        ' /ExcludeNotLoggedIn 30 days adds /uel:30, and /ExcludeLocal adds /ue:%computername%\*.
        Assert.EndsWith(" /vsc /o /localonly /c  /ue:%computername%\* /uel:30 /efs:decryptcopy", Main.TextBoxUSMTCommandLine.Text)
        Main.ButtonSelectedUserDefaults.PerformClick()
        Check(2)
        Assert.Equal("Please only select one 'last logged in' time limit..", Boxes.All)
        ' The second time limit is refused, and the 30-day one is unchecked as well, so /uel:
        ' leaves the command line.
        Assert.Equal({0, 1}, Main.CheckedListBoxUsers.CheckedIndices.Cast(Of Integer)())
        Assert.DoesNotContain("/uel:", Main.TextBoxUSMTCommandLine.Text)
        ' The saved selection comes back when the PC is chosen again.
        Main.ComboBoxPCs.Text = ""
        Main.ComboBoxPCs.Text = "PC5A"
        Assert.Equal({0, 1, 3}, Main.CheckedListBoxUsers.CheckedIndices.Cast(Of Integer)())
    End Sub

    <Fact>
    Public Sub XmlClashRulesEfsAndVhdShapeTheBackup()
        Main.ComboBoxPCs.Text = "PC5A"
        Check(0)
        Dim xmls = Main.CheckedListBoxXML
        For Each clash In {"MigDocs.xml", "MigAppO2019.xml"}
            Dim index As Integer = xmls.Items.IndexOf(clash)
            xmls.SetItemChecked(index, True)
            xmls.SelectedIndex = index
            ' Each clashing XML is unchecked again with a box naming the XML it conflicts with.
            Assert.False(xmls.GetItemChecked(index), clash)
        Next
        Assert.StartsWith("Do not use 'MigUser.xml', 'MigUser_Including_Downloads.xml'", Boxes.Texts(0))
        Assert.StartsWith("Do not use 'MigApp.xml' and the Beta 'MigAppO2019.xml'", Boxes.Texts(1))
        ' Encryption without a key is dropped, though the remote credentials' password is filled.
        Main.CheckBoxEncrypt.Checked = True
        Main.ComboBoxEncryptedfiles.SelectedItem = "/efs:copyraw"
        Assert.EndsWith(" /efs:copyraw", Main.TextBoxUSMTCommandLine.Text)
        Assert.DoesNotContain("/encrypt", Main.TextBoxUSMTCommandLine.Text)
        Assert.False(Main.CheckBoxEncrypt.Checked)
        Main.CheckBoxVHDbackup.Checked = True
        Assert.StartsWith("Checking the 'Create full VHD disk backup'", Boxes.Texts(2))
        ' Starting a backup with VHD checked writes a script that maps the store's share and runs
        ' the imager.
        StartBackup("has been started")
        Dim script As String = File.ReadAllText("/PC5A/c$/programdata/UPCentral/USMT_v10/USMTRun.cmd")
        Assert.Contains("Net use T: ""\\srv5\share""", script)
        Assert.Contains("disk2vhd64 -accepteula s: c: -h ""T:\UPC store\UPC-PC5A\" & Today & "\C_VHDbackup.vhd""", script)
        Assert.EndsWith("echo ended > """ & Store & "\UPC-PC5A\" & Today & "\VHDended.log""", script)
        Assert.True(File.Exists("/PC5A/c$/programdata/UPCentral/disk2vhd64.exe"))
        Dim backup As String = "/srv5/share/UPC store/UPC-PC5A/" & Today & "/"
        ' The user list file is not expected when the VHD backup is checked.
        Assert.False(File.Exists(backup & "USMTuserlist.txt"))
        ' The image runs on the PC beside ScanState, onto the store's share mapped as T:.
        Assert.True(MsgBoxCloser.WaitFor(Function() File.Exists(backup & "VHDended.log"), 30000))
        Assert.True(File.Exists(backup & "C_VHDbackup.vhd"))
        Main.Monitorrunning()
        Assert.Equal({"PC5A - USMT Backup completed Succesfully. VHD disk backup ended"}, Main.ListBoxBackupStatus.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub TheStoreMustBeWritableAndTodaysBackupIsOverwrittenOnlyOnYes()
        Main.ComboBoxPCs.Text = "PC5A"
        Check(0)
        Main.TextBoxUPCStoreFolder.Text = "\\srv5\share\Missing"
        ' The missing store folder fails the write check, so the start is cut short with that box.
        Assert.Contains("does not have write access to the 'Network User Profile Store root Folder'", StartBackup("write access"))
        Main.TextBoxUPCStoreFolder.Text = Store
        Dim mig As String = "/srv5/share/UPC store/UPC-PC5A/" & Today & "/USMT/USMT.mig"
        Directory.CreateDirectory(Path.GetDirectoryName(mig))
        File.WriteAllText(mig, "")
        ' A queued No answers the overwrite question, so the existing store is left as it was and
        ' the start button stays enabled.
        Boxes.Answers.Enqueue(DialogResult.No)
        Assert.Equal("Backup from today Is already present. Continue?" & vbLf & "Backup from 'PC5A' is canceled.", StartBackup("is canceled"))
        Assert.True(File.Exists(mig))
        Assert.True(Main.ButtonStartBackup.Enabled)
        ' No answer is queued this time, so the closer presses Yes. The /o on the command line
        ' then lets ScanState replace the empty USMT.mig with a real archive.
        StartBackup("has been started")
        Assert.NotEqual(0, New FileInfo(mig).Length)
        Assert.True(File.Exists("/srv5/share/UPC store/UPC-PC5A/" & Today & "/MigApp.xml"))
    End Sub
End Class
