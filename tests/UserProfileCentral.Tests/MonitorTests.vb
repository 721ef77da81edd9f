''' <summary>
''' The monitor over the store \\srv6\share\UPCstore: PC6A's backup and PC6B's restore of today,
''' pending in c:\programdata\UPCentral\backups and \restores as a started run leaves them.
''' </summary>
Public Class MonitorTests
    Inherits UpcTestBase

    ''' <summary>
    ''' The registry holds this UNC form of the store. The tests write the same folders through the
    ''' /srv6 paths below.
    ''' </summary>
    Private Const StoreUnc As String = "\\srv6\share\UPCstore"
    ''' <summary>
    ''' Run folders under each PC are named by date in yyyy-MM-dd form, so today's run folder is
    ''' this string.
    ''' </summary>
    Private ReadOnly Today As String = Now.ToString("yyyy-MM-dd")
    Private ReadOnly Backup As String = "/srv6/share/UPCstore/UPC-PC6A/" & Today
    ''' <summary>
    ''' A restore's logs sit in a restored subfolder of the target PC's dated folder, unlike a
    ''' backup's.
    ''' </summary>
    Private ReadOnly Restore As String = "/srv6/share/UPCstore/UPC-PC6B/" & Today & "/restored"
    ''' <summary>
    ''' Folder of the pending files. Each one, named after its PC, holds the UNC folder of a run to
    ''' watch.
    ''' </summary>
    Private ReadOnly Pending As String = Path.Combine(WorkFolder, "c:/programdata/UPCentral")

    Public Sub New()
        Directory.CreateDirectory(Backup)
        Directory.CreateDirectory(Restore)
        Directory.CreateDirectory(Pending & "/backups")
        Directory.CreateDirectory(Pending & "/restores")
        File.WriteAllText(Pending & "/backups/PC6A.txt", StoreUnc & "\UPC-PC6A\" & Today)
        File.WriteAllText(Pending & "/restores/PC6B.txt", StoreUnc & "\UPC-PC6B\" & Today)
        SetInstalled()
        Registry.SetValue(Key, "UPCStoreFolder", StoreUnc)
    End Sub

    ''' <summary>
    ''' The base cleanup runs first, then the /srv6 tree the tests made is removed.
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        Directory.Delete("/srv6", True)
    End Sub

    ''' <summary>Writes the logs of a run folder (name, text; Nothing deletes) as the run would.</summary>
    Private Shared Sub Logs(folder As String, ParamArray nameText As String())
        ' Arguments come in pairs of name and text, read with Step 2. An odd count throws when the
        ' last name has no text.
        For i = 0 To nameText.Length - 1 Step 2
            If nameText(i + 1) Is Nothing Then File.Delete(folder & "/" & nameText(i)) Else File.WriteAllText(folder & "/" & nameText(i), nameText(i + 1))
        Next
    End Sub

    ''' <summary>One tick of the monitor's timer; returns the backup and restore status lines.</summary>
    Private Function Tick() As String
        ' Calls the private timer handler directly instead of waiting for the timer. Each list's
        ' lines are joined with "|" and the two lists with " || ". For example, "PC6A - Backup
        ' Initializing || PC6B - Restore Initializing".
        CallPrivate(Main, "TimerMonitorRunning_Tick", Main.TimerMonitorRunning, EventArgs.Empty)
        Return String.Join("|", Main.ListBoxBackupStatus.Items.Cast(Of String)()) & " || " & String.Join("|", Main.ListBoxRestoreStatus.Items.Cast(Of String)())
    End Function

    Private Function ReadLog(name As String) As String
        ' A missing log reads as "", so Contains and Split checks still work before anything is
        ' recorded.
        Return If(File.Exists(Pending & "/" & name), File.ReadAllText(Pending & "/" & name), "")
    End Function

    <Fact>
    Public Sub AtStartOfflineRunsAreRecordedAndTodaysAreWatched()
        ' A backup of an earlier day that ended while the program was closed: its date is the
        ' seventh part of the path in its pending file.
        File.WriteAllText(Pending & "/backups/PC6B.txt", StoreUnc & "\UPC-PC6B\2026-01-02")
        Directory.CreateDirectory("/srv6/share/UPCstore/UPC-PC6B/2026-01-02")
        ' Success.log in that day's folder marks the run as finished.
        Logs("/srv6/share/UPCstore/UPC-PC6B/2026-01-02", "Success.log", "Success")
        StartMain()
        ' Listed PCs carry a trailing space after the name.
        Assert.Equal({"PC6A "}, Main.ListBoxBackups.Items.Cast(Of String)())
        Assert.Equal({"PC6B "}, Main.ListBoxRestores.Items.Cast(Of String)())
        Assert.True(Main.GroupBoxMonitor.Enabled)
        ' The earlier day's run is shown as completed and recorded in Backups.log with its issue
        ' date. Its pending file is removed, while today's runs stay listed for watching.
        Assert.Equal({"PC6B - Backup, issued on 2026-01-02 Completed"}, Main.ListBoxBackupStatus.Items.Cast(Of String)())
        Assert.Contains(" PC6B Backup, issued on 2026-01-02 Completed", ReadLog("Backups.log"))
        Assert.False(File.Exists(Pending & "/backups/PC6B.txt"))
    End Sub

    <Fact>
    Public Sub TheMonitorShowsEachStageAndRecordsAFinishedRunOnce()
        StartMain()
        ' Progress.log stages map to status text. ScanState or LoadState gives "Initializing".
        ' MigrationManager gives "Extraction running" for a backup and "Restore running" for a
        ' restore.
        Logs(Backup, "Progress.log", "ScanState running")
        Logs(Restore, "Progress.log", "LoadState running")
        Assert.Equal("PC6A - Backup Initializing || PC6B - Restore Initializing", Tick())
        Logs(Backup, "Progress.log", "MigrationManager running")
        Logs(Restore, "Progress.log", "MigrationManager running")
        Assert.Equal("PC6A - Extraction running || PC6B - Restore running", Tick())
        ' USMTprog.log lines are comma separated. totalPercentageCompleted gives the 42%, the
        ' presence of C_VHDbackup.VHD adds "VHD disk backup running!!", and VHDended.log later
        ' turns it to "ended".
        Logs(Backup, "USMTprog.log", "PC6A, detectedUser, CORP\alice, includedInMigration, Yes" & vbCrLf & "PC6A, totalPercentageCompleted, 42", "C_VHDbackup.VHD", "")
        Logs(Restore, "USMTprog.log", "PC6B, totalPercentageCompleted, 55")
        Assert.Equal("PC6A - USMT Backup running at 42%. VHD disk backup running!! || PC6B - Restore running at 55%", Tick())
        Logs(Backup, "VHDended.log", "")
        Assert.StartsWith("PC6A - USMT Backup running at 42%. VHD disk backup ended ||", Tick())
        ' errorCode 0 with numberOfIgnoredErrors 0 is a clean finish. The VHD file and its end
        ' marker are deleted first, so the backup line has no VHD part.
        Logs(Backup, "C_VHDbackup.VHD", Nothing, "VHDended.log", Nothing, "USMTprog.log", "PC6A, detectedUser, CORP\alice, includedInMigration, Yes" & vbCrLf & "PC6A, errorCode, 0, numberOfIgnoredErrors, 0")
        Logs(Restore, "USMTprog.log", "PC6B, errorCode, 0, numberOfIgnoredErrors, 0")
        Assert.Equal("PC6A - USMT Backup completed Succesfully. || PC6B - Restore completed Succesfully", Tick())
        ' A second tick after completion must not record the run again, so each log holds exactly
        ' one matching line. The restore line ends with a space.
        Tick()
        Assert.Single(ReadLog("Backups.log").Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries), Function(l) l.EndsWith(" PC6A Backup Completed"))
        Assert.Single(ReadLog("Restores.log").Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries), Function(l) l.EndsWith(" PC6B Restore Completed "))
        ' Recording a finished run also deletes its pending file and the backup's Progress.log.
        Assert.False(File.Exists(Pending & "/backups/PC6A.txt") Or File.Exists(Pending & "/restores/PC6B.txt") Or File.Exists(Backup & "/Progress.log"))
        ' numberOfIgnoredErrors 2 with errorCode 0 gives "completed but with errors" for both
        ' kinds.
        Logs(Backup, "USMTprog.log", "PC6A, detectedUser, CORP\alice, includedInMigration, Yes" & vbCrLf & "PC6A, errorCode, 0, numberOfIgnoredErrors, 2")
        Logs(Restore, "USMTprog.log", "PC6B, errorCode, 0, numberOfIgnoredErrors, 2")
        Assert.Equal("PC6A - Backup completed but with errors. Check Log! || PC6B - Restore completed but with errors. Check Log!", Tick())
        ' A user marked includedInMigration No, with no Yes line, means the backup matched no
        ' users.
        Logs(Backup, "Progress.log", "ScanState running", "USMTprog.log", "PC6A, detectedUser, CORP\alice, includedInMigration, No")
        Assert.StartsWith("PC6A - Backup failed. NO matching users! ||", Tick())
        ' UPCrunUSMT could not run the migration and wrote the reason into Error.log.
        Logs(Backup, "USMTprog.log", Nothing, "Success.log", Nothing, "Error.log", "cmd.exe was not found")
        Assert.StartsWith("PC6A - Backup failed - Error: cmd.exe was not found ||", Tick())
        Tick()
        ' After one more tick, Backups.log holds exactly two lines, and the last one is this
        ' failure with the text from Error.log.
        Assert.Equal(2, ReadLog("Backups.log").Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Length)
        Assert.EndsWith(" PC6A Backup failed - Error: cmd.exe was not found" & vbCrLf, ReadLog("Backups.log"))
    End Sub

    <Fact>
    Public Sub AnEmptyLogTakesNoResultFromTheRunBeforeIt()
        ' PC6C's backup and PC6D's restore have just started: their USMT logs are still empty.
        Dim emptyBackup As String = "/srv6/share/UPCstore/UPC-PC6C/" & Today
        Dim emptyRestore As String = "/srv6/share/UPCstore/UPC-PC6D/" & Today & "/restored"
        Directory.CreateDirectory(emptyBackup)
        Directory.CreateDirectory(emptyRestore)
        Logs(emptyBackup, "USMTprog.log", "")
        Logs(emptyRestore, "USMTprog.log", "")
        Logs(Backup, "USMTprog.log", "PC6A, detectedUser, CORP\alice, includedInMigration, Yes" & vbCrLf & "PC6A, errorCode, 0, numberOfIgnoredErrors, 0")
        Logs(Restore, "USMTprog.log", "PC6B, errorCode, 0, numberOfIgnoredErrors, 0")
        StartMain()
        ' Each finished run is watched just before the one that has just started.
        Main.ListBoxBackups.Items.Clear()
        ' PC6C and PC6D have empty USMT logs. The status lists must show only PC6A and PC6B, so an
        ' empty log gets no result carried over from the entry before it.
        Main.ListBoxBackups.Items.AddRange({"PC6A ", "PC6C "})
        Main.ListBoxRestores.Items.Clear()
        Main.ListBoxRestores.Items.AddRange({"PC6B ", "PC6D "})
        Assert.Equal("PC6A - USMT Backup completed Succesfully. || PC6B - Restore completed Succesfully", Tick())
        ' No Success.log is written for the just-started runs, and neither is recorded in the
        ' logs.
        Assert.False(File.Exists(emptyBackup & "/Success.log") Or File.Exists(emptyRestore & "/Success.log"))
        Assert.DoesNotContain("PC6C", ReadLog("Backups.log"))
        Assert.DoesNotContain("PC6D", ReadLog("Restores.log"))
    End Sub

    <Fact>
    Public Sub DoubleClickCopiesTheLogAndTheClearButtonsDropFailedAndSuccessfulRuns()
        ' Error.log makes the backup a failure, and USMTscan.log is the log a double click opens.
        Logs(Backup, "Progress.log", "ScanState running", "Error.log", "cmd.exe was not found", "USMTscan.log", "scan log of PC6A")
        Logs(Restore, "USMTprog.log", "PC6B, errorCode, 0, numberOfIgnoredErrors, 0")
        StartMain()
        Assert.Equal("PC6A - Backup failed - Error: cmd.exe was not found || PC6B - Restore completed Succesfully", Tick())
        Main.ListBoxBackupStatus.SelectedIndex = 0
        Dim opened = DocumentOpener.Record()
        ' OnDoubleClick is protected, so it is called through CallPrivate on the list box while
        ' the first status line is selected.
        CallPrivate(Main.ListBoxBackupStatus, "OnDoubleClick", EventArgs.Empty)
        ' The scan log is copied to tmplogs under the name "PC-date.log", and that copy is the
        ' document opened.
        Assert.Equal("scan log of PC6A", File.ReadAllText(Path.Combine(WorkFolder, "c:/UPCtools/tmplogs/PC6A-" & Today & ".log")))
        Assert.True(MsgBoxCloser.WaitFor(Function() File.Exists(opened)))
        Assert.Equal("scan log of PC6A", File.ReadAllText(opened))
        ' Clear failed drops the failed backup from both the status list and the watched list, and
        ' the successful restore stays. Clear success then drops the restore.
        Main.ButtonClearFailed.PerformClick()
        Assert.Equal(" || PC6B - Restore completed Succesfully", Tick())
        Assert.Empty(Main.ListBoxBackups.Items)
        Main.ButtonClearSuccess.PerformClick()
        Assert.Empty(Main.ListBoxRestoreStatus.Items)
        Assert.Empty(Main.ListBoxRestores.Items)
    End Sub
End Class
