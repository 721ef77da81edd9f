Imports System.Reflection

Public Class FirstRunTests
    Inherits UpcTestBase

    Public Sub New()
        ' The program's folder ends with a separator, as in a plain start of the exe (FirstRun copies
        ' from App_Path() & "Tools\"); the runner's test domain gives it without one.
        Dim setup = CType(GetType(AppDomain).GetProperty("SetupInformationNoCopy", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(AppDomain.CurrentDomain), AppDomainSetup)
        ' The slash is appended only when missing, so a base that already ends with "/" is left as
        ' is.
        If Not setup.ApplicationBase.EndsWith("/") Then setup.ApplicationBase &= "/"
    End Sub

    Private Function ShownFirstRun() As UserProfileCentral.FirstRun
        ' MsgBoxCloser.WaitFor polls until a visible FirstRun form is open and fails the test if
        ' that does not happen. The first open FirstRun is then returned.
        Assert.True(MsgBoxCloser.WaitFor(Function() Application.OpenForms.OfType(Of UserProfileCentral.FirstRun)().Any(Function(f) f.Visible)))
        Return Application.OpenForms.OfType(Of UserProfileCentral.FirstRun)().First()
    End Function

    <Fact>
    Public Sub InstallCopiesToolsAndUsmtWithProgressAndSavesTheDefaults()
        StartMain()
        Dim first = ShownFirstRun()
        ' The licence link opens Tools\Syseula.txt beside the program.
        Dim opened = DocumentOpener.Record()
        ' The click handler is private, so it is called through CallPrivate with event args for
        ' the label's first link.
        Dim link As New LinkLabelLinkClickedEventArgs(first.LinkLabel1.Links(0))
        CallPrivate(first, "LinkLabel1_LinkClicked", first.LinkLabel1, link)
        ' Record deleted the OPENED file beforehand, so a non-empty file there proves this click
        ' opened the document.
        Assert.True(MsgBoxCloser.WaitFor(Function() File.Exists(opened) AndAlso New FileInfo(opened).Length > 0))
        Assert.StartsWith("Stand-in for Syseula.txt", File.ReadAllText(opened))
        ' The link has been clicked but the serial has not passed, so Install stays disabled.
        Assert.False(first.ButtonInstall.Enabled)
        ' Past the serial check, as a valid serial leaves it.
        SetField(first, "serialOK", True)
        ' enableInstallButton re-evaluates the flags after serialOK is set. The tools path box
        ' then shows the default C:\UPCtools.
        first.enableInstallButton()
        Assert.Equal("C:\UPCtools", first.TextBoxToolsPath.Text)

        ' A 50 ms interval makes the timer-driven install steps run quickly.
        first.TimerInstall.Interval = 50
        Dim progress As New List(Of Integer)
        first.ButtonInstall.PerformClick()
        ' The lambda samples the progress bar on each poll and records each new value once, until
        ' the install form disposes itself. Comparing to the ordered list fails on a missing,
        ' extra or out-of-order step.
        Assert.True(MsgBoxCloser.WaitFor(Function()
                                             If Not progress.Contains(first.ProgressBar1.Value) Then progress.Add(first.ProgressBar1.Value)
                                             Return first.IsDisposed
                                         End Function))
        Assert.Equal({0, 5, 10, 20, 30, 40, 60, 80, 100}, progress)
        Assert.StartsWith("Tools installed sucessfully.", Boxes.All)
        ' Files from the Tools folder and from both USMT architectures must all land under
        ' c:\UPCtools.
        For Each copied In {"Tools\psexec.exe", "Tools\UPCGetUsers.exe", "Tools\Syseula.txt", "Tools\USMTab\USMTafterburner.exe", "USMT_x64_v10\MigApp.xml", "USMT_x86_v10\MigUser.xml"}
            Assert.True(File.Exists("c:\UPCtools\" & copied), copied)
        Next
        ' The saved defaults are the first-run marker, the running version, the tools path, the
        ' checked XML files and the encrypted-files option. The main form stays open with PC
        ' selection enabled.
        Assert.Equal(1, Registry.GetValue(Key, "NotFirstRun", Nothing))
        Assert.Equal(Main.UPCver, Registry.GetValue(Key, "UPCver", Nothing))
        Assert.Equal("C:\UPCtools", Registry.GetValue(Key, "UPCtoolsPath", Nothing))
        Assert.Equal("MIGAPP.XML MIGUSER.XML WIN10.XML EXCLUDESYSTEMFOLDERS.XML", Registry.GetValue(Key, "CheckedXMLfiles", Nothing))
        Assert.Equal("/efs:decryptcopy", Registry.GetValue(Key, "ComboBoxEncryptedfilesDefault", Nothing))
        Assert.False(Main.IsDisposed)
        Assert.True(Main.GroupBoxSelectPC.Enabled)
        Assert.Contains("MigApp.xml", Main.CheckedListBoxXML.CheckedItems.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub AFailedCopyStopsTheInstallWithOneMessageAndOffersCancel()
        StartMain()
        Dim first = ShownFirstRun()
        ' Both flags are set directly, so Install enables without a serial or a link click.
        SetField(first, "serialOK", True)
        SetField(first, "linkClicked", True)
        first.enableInstallButton()
        ' A file stands where the tools folder would be made.
        Directory.CreateDirectory("c:")
        ' A plain file named Blocked occupies the path, so making the folder C:\Blocked fails.
        File.WriteAllText("c:/Blocked", "")
        first.TextBoxToolsPath.Text = "C:\Blocked"
        first.TimerInstall.Interval = 50
        first.ButtonInstall.PerformClick()
        ' Waits for the first box, then waits one more second on a condition that never holds. A
        ' second error box would arrive in that time and fail the single-message check.
        Assert.True(MsgBoxCloser.WaitFor(Function() Boxes.Texts.Count > 0))
        MsgBoxCloser.WaitFor(Function() False, 1000)
        Assert.Equal({"Error occurred while copying tools to the selected Tools folder 'C:\Blocked'"}, Boxes.Texts)
        ' After the failure the timer is stopped, and Cancel, Install and the path box are enabled
        ' again for another try.
        Assert.False(first.TimerInstall.Enabled)
        Assert.True(first.ButtonCancel.Enabled And first.ButtonInstall.Enabled And first.TextBoxToolsPath.Enabled)
    End Sub

    <Fact>
    Public Sub CancelClosesTheProgram()
        StartMain()
        ' The form is kept before Cancel, because the check is that this same instance gets
        ' disposed.
        Dim mainWindow = Main
        ShownFirstRun().ButtonCancel.PerformClick()
        Application.DoEvents()
        Assert.True(mainWindow.IsDisposed)
        ' Cancel stores no NotFirstRun value, so the next start runs the setup again.
        Assert.Null(Registry.GetValue(Key, "NotFirstRun", Nothing))
    End Sub

    <Fact>
    Public Sub AChangedVersionUpdatesTheToolsFolderAndKeepsTheOldOneAsBackup()
        SetInstalled()
        ' A stored version that differs from Main.UPCver makes start update the tools folder.
        Registry.SetValue(Key, "UPCver", "2.0")
        Directory.CreateDirectory("c:/UPCtools/USMT_x64_v10")
        ' A custom file in the old tools folder shows whether the old tree moves into the backup
        ' rather than staying in the new folder.
        File.WriteAllText("c:\UPCtools\USMT_x64_v10\Custom.xml", "<migration/>")
        ' A backup of the same version from an earlier try gives way to the new one.
        Directory.CreateDirectory("c:/UPCtoolsBackup_2.0/Old")
        ' The backup folder for this version already exists with an Old subfolder. After start,
        ' Old must be gone and the custom file present, so the earlier backup is replaced.
        StartMain()
        Assert.Contains("UPC needs to update the UPCtools folder: 'c:\UPCtools\'", Boxes.All)
        Assert.Contains("from the backup 'c:\UPCtoolsBackup_2.0'", Boxes.All)
        Assert.True(File.Exists("c:\UPCtoolsBackup_2.0\USMT_x64_v10\Custom.xml"))
        Assert.False(Directory.Exists("c:\UPCtoolsBackup_2.0\Old"))
        Assert.False(File.Exists("c:\UPCtools\USMT_x64_v10\Custom.xml"))
        Assert.True(File.Exists("c:\UPCtools\Tools\psexec.exe"))
        Assert.True(File.Exists("c:\UPCtools\USMT_x86_v10\MigApp.xml"))
        ' After the update, the stored version is the running one.
        Assert.Equal(Main.UPCver, Registry.GetValue(Key, "UPCver", Nothing))
    End Sub
End Class

''' <summary>
''' The copy of the document that the program opens next: the tests' opener (WINHOST_OPEN of
''' scripts/test.sh) writes it to $OPENED.
''' </summary>
Friend Module DocumentOpener
    ''' <summary>
    ''' OPENED must be set. The file it names is deleted and its path returned, so a later
    ''' File.Exists proves a new open happened after this call.
    ''' </summary>
    Function Record() As String
        Dim opened As String = Environment.GetEnvironmentVariable("OPENED")
        File.Delete(opened)
        Return opened
    End Function
End Module
