Imports System.Reflection

''' <summary>
''' Form1 as the program starts it: LOCALAPPDATA and APPDATA point at folders of a fresh temporary
''' folder, with the backup list and backups each test writes.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so every test gets its own unique
    ''' root folder, and Dispose deletes that folder with all it holds.
    ''' </summary>
    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "usmtab-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Local As String = Path.Combine(Root, "Local")
    Private ReadOnly Roaming As String = Path.Combine(Root, "Roaming")
    ''' <summary>
    ''' The closer is created with the instance, so its timer already runs when Form1 shows its
    ''' first box, and every box the tests assert on is recorded in Texts.
    ''' </summary>
    Private ReadOnly Boxes As New MsgBoxCloser()
    Private Form As Form1

    Public Sub New()
        Directory.CreateDirectory(Local)
        Directory.CreateDirectory(Roaming)
        ' The variables are set before any Form1 is built, so the form reads its backup list and
        ' copies files under the temporary folders instead of the real profile.
        Environment.SetEnvironmentVariable("LOCALAPPDATA", Local)
        Environment.SetEnvironmentVariable("APPDATA", Roaming)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Form is still Nothing when a test fails before building it, and it is already disposed
        ' when the form closed itself.
        If Form IsNot Nothing AndAlso Not Form.IsDisposed Then Form.Dispose()
        Boxes.Dispose()
        Directory.Delete(Root, True)
    End Sub

    ''' <summary>
    ''' The parent folders are made first, so a test can write a deep marker such as
    ''' Packages\Mail\started.dat in one call; the default text keeps the file from being empty.
    ''' </summary>
    Private Sub WriteFile(path As String, Optional text As String = "x")
        Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
        File.WriteAllText(path, text)
    End Sub

    ''' <summary>A backup list with a comment, a DIRECTORY item, a FILE item, Legacy Sticky Notes
    ''' and an item whose backup is missing; the backups of the first three exist.</summary>
    Private Sub WriteBackups()
        ' Each line has six ';' fields in the order of the header comment. Paths are relative to
        ' LOCALAPPDATA, except the legacy Sticky Notes backup, which is written under APPDATA
        ' (Roaming). The Maps backup folder is never written, so Maps is the item whose backup is
        ' missing.
        WriteFile(Path.Combine(Local, "USMTModernAppsBackup", "ModernAppSettingsBackup.lst"), String.Join(vbCrLf,
            "<!-- item;app;started file;backup;restore;type -->",
            "Photos;Microsoft Photos;\Packages\Photos\started.dat;\USMTModernAppsBackup\Photos;\Packages\Photos\LocalState;DIRECTORY",
            "Mail;Mail and Calendar;\Packages\Mail\started.dat;\USMTModernAppsBackup\mail.dat;\Packages\Mail\mail.dat;FILE",
            "Legacy Sticky Notes;Sticky Notes;\Packages\Sticky\plum.sqlite;\Microsoft\Sticky Notes\StickyNotes.snt;\Packages\Sticky\Legacy\ThresholdNotes.snt;FILE",
            "Maps;Windows Maps;\Packages\Maps\started.dat;\USMTModernAppsBackup\Maps;\Packages\Maps\LocalState;DIRECTORY"))
        WriteFile(Path.Combine(Local, "USMTModernAppsBackup", "Photos", "settings.dat"), "photos")
        WriteFile(Path.Combine(Local, "USMTModernAppsBackup", "mail.dat"), "mail")
        WriteFile(Path.Combine(Roaming, "Microsoft", "Sticky Notes", "StickyNotes.snt"), "notes")
    End Sub

    Private Sub Start()
        Form = New Form1()
        Form.Show()
        ' Loading counts as finished once Timer1 is disabled. The DoEvents after it runs any
        ' messages posted meanwhile, before the test reads the list.
        Assert.True(MsgBoxCloser.WaitFor(Function() Not Form.Timer1.Enabled))
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The selection is reset to -1 first, so selecting the item always counts as a change, even
    ''' when it was already selected. This way each call drives the form's check of that item.
    ''' </summary>
    Private Sub Check(item As String)
        Dim index = Form.CheckedListBoxBackups.Items.IndexOf(item)
        Form.CheckedListBoxBackups.SetItemChecked(index, True)
        Form.CheckedListBoxBackups.SelectedIndex = -1
        Form.CheckedListBoxBackups.SelectedIndex = index
    End Sub

    <Fact>
    Public Sub ListsTheItemsWhoseBackupExistsAndSkipsComments()
        WriteBackups()
        Start()
        ' Maps is left out because its backup folder does not exist, and the comment line does not
        ' become an item.
        Assert.Equal({"Photos", "Mail", "Legacy Sticky Notes"}, Form.CheckedListBoxBackups.Items.Cast(Of String)())
        Assert.False(Form.ButtonRestoreSettings.Enabled)
        Assert.Empty(Boxes.Texts)
    End Sub

    <Fact>
    Public Sub ClosesOnAnotherWindowsVersion()
        WriteBackups()
        Form = New Form1()
        ' osInfo is replaced before Show, so the version check sees version 6.1 rather than
        ' Windows 10.
        GetType(Form1).GetField("osInfo", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(Form, New OperatingSystem(PlatformID.Win32NT, New Version(6, 1)))
        Form.Show()
        ' Either closing or hiding the form is accepted as the form giving up.
        Assert.True(MsgBoxCloser.WaitFor(Function() Form.IsDisposed OrElse Not Form.Visible))
        Assert.StartsWith("OS version is not Windows 10", Boxes.All)
        Assert.Empty(Form.CheckedListBoxBackups.Items)
    End Sub

    <Fact>
    Public Sub ClosesWhenThereIsNoBackupList()
        ' No WriteBackups here, so ModernAppSettingsBackup.lst does not exist.
        Form = New Form1()
        Form.Show()
        Assert.True(MsgBoxCloser.WaitFor(Function() Form.IsDisposed OrElse Not Form.Visible))
        Assert.StartsWith("Backup not found.", Boxes.All)
    End Sub

    <Fact>
    Public Sub CheckingWarnsAboutAppsNeverStartedAndStickyNotesAlreadyStarted()
        WriteBackups()
        ' plum.sqlite is the started file of the legacy Sticky Notes item, so its presence makes
        ' the form refuse that item. The started files of Photos and Mail are still missing.
        WriteFile(Local & "\Packages\Sticky\plum.sqlite")
        Start()

        Check("Photos")
        Assert.Contains("Please start AND close " & vbCrLf & "'Microsoft Photos'", Boxes.All)
        ' A refused item is unchecked again, so nothing stays checked and restoring stays
        ' disabled.
        Assert.Empty(Form.CheckedListBoxBackups.CheckedItems)
        Assert.False(Form.ButtonRestoreSettings.Enabled)

        Check("Legacy Sticky Notes")
        Assert.Contains("'Sticky Notes' has already been started", Boxes.All)
        Assert.Empty(Form.CheckedListBoxBackups.CheckedItems)

        WriteFile(Local & "\Packages\Mail\started.dat")
        Check("Mail")
        ' Mail's started file now exists, so checking it adds no box and the count stays at the
        ' two warnings.
        Assert.Equal(2, Boxes.Texts.Count)
        Assert.Equal({"Mail"}, Form.CheckedListBoxBackups.CheckedItems.Cast(Of String)())
        Assert.True(Form.ButtonRestoreSettings.Enabled)
    End Sub

    <Fact>
    Public Sub RestoreCopiesEachCheckedBackupOverItsRestorePath()
        WriteBackups()
        WriteFile(Local & "\Packages\Photos\started.dat")
        WriteFile(Local & "\Packages\Mail\started.dat")
        ' The old content lets the test prove that the restore overwrites an existing file.
        WriteFile(Local & "\Packages\Mail\mail.dat", "old")
        Start()
        Check("Photos")
        Check("Mail")
        Check("Legacy Sticky Notes")
        ' No box is shown: all started files exist and plum.sqlite does not.
        Assert.Empty(Boxes.Texts)

        Form.ButtonRestoreSettings.PerformClick()

        ' The DIRECTORY item copies the folder's contents into its restore folder, while each FILE
        ' item replaces one file.
        Assert.Equal("photos", File.ReadAllText(Local & "/Packages/Photos/LocalState/settings.dat"))
        Assert.Equal("mail", File.ReadAllText(Local & "/Packages/Mail/mail.dat"))
        Assert.Equal("notes", File.ReadAllText(Local & "/Packages/Sticky/Legacy/ThresholdNotes.snt"))
        Assert.StartsWith("Congratulations.", Boxes.All)
    End Sub

    <Fact>
    Public Sub AFailedCopyNamesTheAppAndStops()
        WriteBackups()
        WriteFile(Local & "\Packages\Mail\started.dat")
        WriteFile(Local & "\Packages\Photos\started.dat")
        ' The restore folder of Photos is a file, so its copy fails.
        WriteFile(Local & "\Packages\Photos\LocalState")
        Start()
        Check("Photos")
        Check("Mail")

        Form.ButtonRestoreSettings.PerformClick()

        ' Only one box appears because the failure at Photos stops the run before Mail, which
        ' comes after it in the list, is copied.
        Assert.Single(Boxes.Texts)
        Assert.StartsWith("Settings were not copied. Please check that 'Microsoft Photos' is closed.", Boxes.All)
        Assert.False(File.Exists(Local & "/Packages/Mail/mail.dat"))
    End Sub
End Class
