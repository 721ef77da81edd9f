Partial Public Class UPCmain
    Inherits Form

#Region "migration check status functions"

    ''' <summary>
    ''' Scans the per-computer marker files under MigrationsLogFolder\backups and \restores and
    ''' sorts each computer into one of two displays. A marker whose text contains dateStr puts its
    ''' computer in the in-progress list. For any other marker, the USMT progress log under the
    ''' stored path is read; on completion a status line is added, a history line is appended and
    ''' the marker is deleted so later scans skip that computer. Each marker file is named after its
    ''' computer and holds a storage folder path.
    ''' </summary>
    Private Sub CheckOfflineMigrationStatus()
        Dim BackupsFiles As String()
        Dim RestoreFiles As String()
        Dim computerName, MProgLastLine, TranxStoragePath, backupCurrentLine, restoreCurrentLine,
            EachLogFile, StoragePath, SuccessFile As String

        ' The three folders are created before any impersonation begins, so they are made under
        ' the process's own account; a failure only shows a message and the scan still goes on.
        Try
            ' ensure existence of "migrations in progress" folders
            If My.Computer.FileSystem.DirectoryExists(MigrationsLogFolder & "\backups") = False Then
                My.Computer.FileSystem.CreateDirectory(MigrationsLogFolder & "\backups")
            End If

            If My.Computer.FileSystem.DirectoryExists(MigrationsLogFolder & "\restores") = False Then
                My.Computer.FileSystem.CreateDirectory(MigrationsLogFolder & "\restores")
            End If

            If My.Computer.FileSystem.DirectoryExists(MigrationsLogFolder & "\restoredfrom") = False Then
                My.Computer.FileSystem.CreateDirectory(MigrationsLogFolder & "\restoredfrom")
            End If
        Catch ex As Exception
            MsgBox("Error creating folders :" & vbCrLf & MigrationsLogFolder & "\backups and" & vbCrLf &
                   MigrationsLogFolder & "\restores" & vbCrLf & ex.Message)
        End Try

        ' GetFiles sits outside the Try blocks, so an exception from reading the backups folder
        ' leaves this method.
        BackupsFiles = System.IO.Directory.GetFiles(MigrationsLogFolder & "\backups")

        MProgLastLine = ""
        TranxStoragePath = ""
        ' The impersonator is always built from Domain, the username box and the password box, but
        ' its session starts only for the second and third remote-credential options. The matching
        ' check after the loops ends it, so both conditions must stay in step.
        Dim remoteImpersonator = New Impersonator(Domain & "\" & TextBoxUsername.Text, TextBoxPassword.Text)

        If RadioRemoteCred2.Checked Or RadioRemoteCred3.Checked Then
            remoteImpersonator.BeginImpersonation()
        End If

        ' Any exception in either loop lands in the empty Catch at the end, skips all remaining
        ' files and then falls through to ending the impersonation. This includes a marker text
        ' with fewer than seven backslash-separated parts, which makes TextParts(6) throw.
        Try
            For Each FILE In BackupsFiles
                computerName = IO.Path.GetFileNameWithoutExtension(FILE)
                EachLogFile = IO.File.ReadAllText(FILE)
                ' TextParts(6) is the seventh backslash-separated piece of the marker text and is
                ' used as the "issued on" label; for a text "a\b\c\d\e\f\g" it is "g".
                Dim TextParts() As String = EachLogFile.Split(Convert.ToChar("\"))

                If EachLogFile.Contains(dateStr) Then
                    ' The computer name is added with one trailing space, and the Contains test
                    ' keeps repeated scans from adding it twice; ClearRuns removes entries by
                    ' rebuilding exactly this form, so both must change together.
                    If Not ListBoxBackups.Items.Contains(computerName & " ") Then
                        ListBoxBackups.Items.Add(computerName & " ")
                        If GroupBoxMonitor.Enabled = False Then
                            GroupBoxMonitor.Enabled = True
                        End If
                    End If
                Else
                    ' gather information to be checked
                    StoragePath = EachLogFile.Trim
                    ' When USMTprog.log is absent, only an existing Success.log in the storage
                    ' folder marks the run as done (the Else branch below).
                    If My.Computer.FileSystem.FileExists(StoragePath & "\USMTprog.log") Then
                        ' CopyFile here does not overwrite, so a leftover USMTcheck.log must be
                        ' deleted first or the copy would throw and end the whole scan.
                        If My.Computer.FileSystem.FileExists(StoragePath & "\USMTcheck.log") Then
                            My.Computer.FileSystem.DeleteFile(StoragePath & "\USMTcheck.log")
                        End If

                        ' get the USMT logs 
                        My.Computer.FileSystem.CopyFile(StoragePath & "\USMTprog.log", StoragePath & "\USMTcheck.log")

                        ' The loop overwrites MProgLastLine on every read, so afterwards it holds
                        ' only the log's last line with vbCrLf appended.
                        Dim reader As New IO.StreamReader(StoragePath & "\USMTcheck.log")
                        Do While reader.Peek <> -1
                            MProgLastLine = reader.ReadLine() & vbCrLf
                        Loop
                        reader.Close()

                        ' A last line without "totalPercentageCompleted" counts as finished.
                        ' "errorCode, 0" together with "numberOfIgnoredErrors, 0" means a clean
                        ' completion, and "errorCode, 0" alone means completed with errors. Any
                        ' other last line adds nothing and leaves the marker for the next scan.
                        If InStr(1, MProgLastLine, "totalPercentageCompleted") = 0 Then
                            If InStr(1, MProgLastLine, "errorCode, 0") <> 0 And InStr(1, MProgLastLine, "numberOfIgnoredErrors, 0") <> 0 Then
                                ' The status line is added on every scan that reaches here, while
                                ' the history line and marker deletion below run only once because
                                ' they are guarded by Success.log.
                                ListBoxBackupStatus.Items.Add(computerName.Trim & " - Backup, issued on " & TextParts(6) & " Completed")
                                If My.Computer.FileSystem.FileExists(StoragePath & "\Progress.log") Then
                                    My.Computer.FileSystem.DeleteFile(StoragePath & "\Progress.log")
                                End If
                                ' Success.log acts as the once-only flag: only the scan that
                                ' creates it appends to Backups.log and deletes the marker, so a
                                ' rescan cannot write a second history line.
                                If My.Computer.FileSystem.FileExists(StoragePath & "\Success.log") = False Then
                                    My.Computer.FileSystem.WriteAllText(StoragePath & "\Success.log", "Success", False)
                                    ' write backup history and report the success/failure 
                                    backupCurrentLine = Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & computerName & " Backup, issued on " & TextParts(6) & " Completed" & vbCrLf
                                    ' WriteAllText with append True adds one line to the shared
                                    ' history file, stamped in 24-hour yyyy/MM/dd HH:mm:ss form
                                    ' followed by the computer name.
                                    My.Computer.FileSystem.WriteAllText(MigrationsLogFolder & "\Backups.log", backupCurrentLine, True, System.Text.Encoding.Default)
                                    ' Deleting the marker removes the computer from future scans
                                    ' of the backups folder.
                                    SuccessFile = MigrationsLogFolder & "\backups\" & computerName.Trim & ".txt"
                                    If My.Computer.FileSystem.FileExists(SuccessFile) Then
                                        My.Computer.FileSystem.DeleteFile(SuccessFile)
                                    End If
                                End If

                            ElseIf InStr(1, MProgLastLine, "errorCode, 0") Then
                                ' Reached when errorCode is 0 but numberOfIgnoredErrors is not;
                                ' the text "Completed with errors" still contains "completed", so
                                ' ClearRuns treats the line as a completed run.
                                ListBoxBackupStatus.Items.Add(computerName.Trim & " - Backup " & TextParts(6) & " Completed with errors. Check Log!")
                                If My.Computer.FileSystem.FileExists(StoragePath & "\Progress.log") Then
                                    My.Computer.FileSystem.DeleteFile(StoragePath & "\Progress.log")
                                End If
                                If My.Computer.FileSystem.FileExists(StoragePath & "\Success.log") = False Then
                                    My.Computer.FileSystem.WriteAllText(StoragePath & "\Success.log", "Success", False)

                                    ' write backup history and report the success/failure 
                                    backupCurrentLine = Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & computerName & " Backup " & TextParts(6) & " Completed with errors" & vbCrLf
                                    My.Computer.FileSystem.WriteAllText(MigrationsLogFolder & "\Backups.log", backupCurrentLine, True, System.Text.Encoding.Default)
                                    SuccessFile = MigrationsLogFolder & "\backups\" & computerName.Trim & ".txt"
                                    If My.Computer.FileSystem.FileExists(SuccessFile) Then
                                        My.Computer.FileSystem.DeleteFile(SuccessFile)
                                    End If
                                End If
                            End If
                        End If


                    Else
                        ' Without a progress log, a Success.log in the storage folder is the only
                        ' sign of completion; this branch has no once-only guard, but it deletes
                        ' the marker, so the next scan no longer sees the computer.
                        If My.Computer.FileSystem.FileExists(StoragePath & "\Success.log") Then
                            ListBoxBackupStatus.Items.Add(computerName.Trim & " - Backup, issued on " & TextParts(6) & " Completed")
                            If My.Computer.FileSystem.FileExists(StoragePath & "\Progress.log") Then
                                My.Computer.FileSystem.DeleteFile(StoragePath & "\Progress.log")
                            End If
                            ' write backup history and report the success/failure 
                            backupCurrentLine = Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & computerName & " Backup, issued on " & TextParts(6) & " Completed" & vbCrLf
                            My.Computer.FileSystem.WriteAllText(MigrationsLogFolder & "\Backups.log", backupCurrentLine, True, System.Text.Encoding.Default)
                            SuccessFile = MigrationsLogFolder & "\backups\" & computerName.Trim & ".txt"
                            If My.Computer.FileSystem.FileExists(SuccessFile) Then
                                My.Computer.FileSystem.DeleteFile(SuccessFile)
                            End If
                        End If
                    End If
                End If
            Next

            ' Restores follow the backup logic, but the logs are looked for in a "restored"
            ' subfolder of the stored path and the history goes to Restores.log.
            RestoreFiles = System.IO.Directory.GetFiles(MigrationsLogFolder & "\restores")

            For Each FILE In RestoreFiles
                computerName = IO.Path.GetFileNameWithoutExtension(FILE)
                EachLogFile = IO.File.ReadAllText(FILE)
                Dim TextParts() As String = EachLogFile.Split(Convert.ToChar("\"))

                ' The restore in-progress list uses the same trailing-space form and duplicate
                ' check as the backups list.
                If EachLogFile.Contains(dateStr) Then
                    If Not ListBoxRestores.Items.Contains(computerName & " ") Then
                        ListBoxRestores.Items.Add(computerName & " ")
                        If GroupBoxMonitor.Enabled = False Then
                            GroupBoxMonitor.Enabled = True
                        End If
                    End If
                Else
                    ' gather information to be checked
                    StoragePath = EachLogFile.Trim & "\restored"

                    ' from restores
                    If My.Computer.FileSystem.FileExists(StoragePath & "\USMTprog.log") Then
                        ' Same delete-before-copy rule as for backups, since CopyFile will not
                        ' replace an existing USMTcheck.log.
                        If My.Computer.FileSystem.FileExists(StoragePath & "\USMTcheck.log") Then
                            My.Computer.FileSystem.DeleteFile(StoragePath & "\USMTcheck.log")
                        End If

                        ' get the USMT logs 
                        My.Computer.FileSystem.CopyFile(StoragePath & "\USMTprog.log", StoragePath & "\USMTcheck.log")

                        Dim reader As New IO.StreamReader(StoragePath & "\USMTcheck.log")
                        Do While reader.Peek <> -1
                            MProgLastLine = reader.ReadLine() & vbCrLf
                        Loop
                        reader.Close()

                        If InStr(1, MProgLastLine, "totalPercentageCompleted") = 0 Then
                            ' Same classification of the last log line as for backups: clean
                            ' completion, completion with ignored errors, or nothing yet.
                            If InStr(1, MProgLastLine, "errorCode, 0") <> 0 And InStr(1, MProgLastLine, "numberOfIgnoredErrors, 0") <> 0 Then
                                ListBoxRestoreStatus.Items.Add(computerName.Trim & " - Restore, issued on " & TextParts(6) & " Completed")
                                If My.Computer.FileSystem.FileExists(StoragePath & "\Progress.log") Then
                                    My.Computer.FileSystem.DeleteFile(StoragePath & "\Progress.log")
                                End If
                                ' write a success.log under the "restored" folder
                                If My.Computer.FileSystem.FileExists(StoragePath & "\Success.log") = False Then
                                    My.Computer.FileSystem.WriteAllText(StoragePath & "\Success.log", "Success", False)

                                    restoreCurrentLine = Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & computerName & " Restore, issued on " & TextParts(6) & " Completed" & vbCrLf
                                    My.Computer.FileSystem.WriteAllText(MigrationsLogFolder & "\Restores.log", restoreCurrentLine, True, System.Text.Encoding.Default)
                                    ' "\Restores\" differs only in case from the scanned
                                    ' "\restores" folder; Windows paths ignore case, so this
                                    ' deletes the same marker.
                                    SuccessFile = MigrationsLogFolder & "\Restores\" & computerName.Trim & ".txt"
                                    If My.Computer.FileSystem.FileExists(SuccessFile) Then
                                        My.Computer.FileSystem.DeleteFile(SuccessFile)
                                    End If

                                End If

                            ElseIf InStr(1, MProgLastLine, "errorCode, 0") Then
                                ListBoxRestoreStatus.Items.Add(computerName.Trim & " - Restore " & TextParts(6) & " Completed with errors. Check Log!")
                                If My.Computer.FileSystem.FileExists(StoragePath & "\Progress.log") Then
                                    My.Computer.FileSystem.DeleteFile(StoragePath & "\Progress.log")
                                End If
                                ' write a success.log under the "restored" folder
                                If My.Computer.FileSystem.FileExists(StoragePath & "\Success.log") = False Then
                                    My.Computer.FileSystem.WriteAllText(StoragePath & "\Success.log", "Success", False)

                                    restoreCurrentLine = Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & computerName & " Restore " & TextParts(6) & " Completed with errors" & vbCrLf
                                    My.Computer.FileSystem.WriteAllText(MigrationsLogFolder & "\Restores.log", restoreCurrentLine, True, System.Text.Encoding.Default)
                                    SuccessFile = MigrationsLogFolder & "\Restores\" & computerName.Trim & ".txt"
                                    If My.Computer.FileSystem.FileExists(SuccessFile) Then
                                        My.Computer.FileSystem.DeleteFile(SuccessFile)
                                    End If

                                End If
                            End If
                        End If


                    Else
                        ' Besides the steps shared with backups, this branch also removes the
                        ' computer's restoredfrom text file.
                        If My.Computer.FileSystem.FileExists(StoragePath & "\Success.log") Then
                            ListBoxRestoreStatus.Items.Add(computerName.Trim & " - Restore, issued on " & TextParts(6) & " Completed")
                            If My.Computer.FileSystem.FileExists(StoragePath & "\Progress.log") Then
                                My.Computer.FileSystem.DeleteFile(StoragePath & "\Progress.log")
                            End If

                            restoreCurrentLine = Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & computerName & " Restore, issued on " & TextParts(6) & " Completed" & vbCrLf
                            My.Computer.FileSystem.WriteAllText(MigrationsLogFolder & "\Restores.log", restoreCurrentLine, True, System.Text.Encoding.Default)
                            SuccessFile = MigrationsLogFolder & "\Restores\" & computerName.Trim & ".txt"
                            If My.Computer.FileSystem.FileExists(SuccessFile) Then
                                My.Computer.FileSystem.DeleteFile(SuccessFile)
                            End If

                            ' also, get rid of the "restoredfrom" log file
                            TranxStoragePath = MigrationsLogFolder & "\restoredfrom\" & computerName.Trim & ".txt"
                            ' The restoredfrom file is removed only in this branch, not after a
                            ' completion found through USMTprog.log.
                            If My.Computer.FileSystem.FileExists(TranxStoragePath) Then
                                My.Computer.FileSystem.DeleteFile(TranxStoragePath)
                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As Exception

        End Try
        ' Ends the session under the same condition that started it; it runs after the Catch, so
        ' it also runs when a file error ended the loops early.
        If RadioRemoteCred2.Checked Or RadioRemoteCred3.Checked Then
            remoteImpersonator.EndImpersonation()
        End If
    End Sub

    ' copy the newest _Inj.log file (from Tranxition) onto the user store location (one location only, for fetching purposes)
    Private Sub getTranxitionlog(PCname As String, StoragePath As String)
        Dim RestoredfromPath, RestoredfromFolder As String

        ' A StoragePath containing "restored" is treated as a restore target: the source folder is
        ' read from the computer's restoredfrom text file and the newest *_Inj.log there is
        ' copied. Any other path takes the store-folder branch with *_Ext.log.
        If StoragePath.Contains("restored") Then
            Try
                ' The computer name is upper-cased in the file name, and this folder path is fixed
                ' rather than built from MigrationsLogFolder.
                RestoredfromPath = "c:\programdata\UPCentral\restoredfrom\" & PCname.ToUpper & ".txt"
                RestoredfromFolder = My.Computer.FileSystem.ReadAllText(RestoredfromPath).Trim

                ' get the latest in the list for that specific user
                Dim di As New IO.DirectoryInfo(RestoredfromFolder)
                Dim aryFi As IO.FileInfo() = Nothing
                Dim fi As IO.FileInfo = Nothing
                Dim Tranxlogs As System.Linq.IOrderedEnumerable(Of System.IO.FileInfo) = Nothing
                Dim Latestlog As String = ""
                aryFi = di.GetFiles("*_Inj.log")

                ' get the list of the .log files ordered by date
                Tranxlogs = From EachFile In aryFi
                            Order By EachFile.CreationTime
                ' Files are sorted by ascending creation time and each pass overwrites Latestlog,
                ' so the newest file wins; of two files created at 09:00 and 10:00 the 10:00 one
                ' is kept. With no matching file Latestlog stays "" and the FileExists test skips
                ' the copy.
                For Each fi In Tranxlogs
                    Latestlog = RestoredfromFolder & "\" & fi.Name
                Next

                ' copy the lastest .log file to it's storage (workstation) location
                If My.Computer.FileSystem.FileExists(Latestlog) Then
                    ' CopyFile without overwrite throws if Tranxition.log already exists; the
                    ' empty Catch then also skips deleting the restoredfrom file below.
                    My.Computer.FileSystem.CopyFile(Latestlog, StoragePath & "\Tranxition.log")
                End If

                ' delete the migration progress log
                My.Computer.FileSystem.DeleteFile(RestoredfromPath)
            Catch ex As Exception
            End Try

        Else
            Try
                ' The trailing backslash of the store folder is trimmed so no doubled separator
                ' appears; store "D:\Store\" and PC "pc1" give "D:\Store\UPC-PC1\" & dateStr &
                ' "\PC1_Ext".
                RestoredfromFolder = TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & PCname.ToUpper & "\" & dateStr & "\" & PCname.ToUpper & "_Ext"

                ' get the latest in the list for that specific user
                Dim di As New IO.DirectoryInfo(RestoredfromFolder)
                Dim aryFi As IO.FileInfo() = Nothing
                Dim Tranxlogs As System.Linq.IOrderedEnumerable(Of System.IO.FileInfo) = Nothing
                Dim Latestlog As String = ""
                aryFi = di.GetFiles("*_Ext.log")

                ' get the list of the .log files ordered by date
                Tranxlogs = From EachFile In aryFi
                            Order By EachFile.CreationTime
                For Each fi As IO.FileInfo In Tranxlogs
                    Latestlog = RestoredfromFolder & "\" & fi.Name
                Next

                ' copy the lastest .log file to it's storage (workstation) location
                If My.Computer.FileSystem.FileExists(Latestlog) Then
                    ' As in the restore branch, an existing Tranxition.log makes the copy throw,
                    ' and the empty Catch hides that and any other error.
                    My.Computer.FileSystem.CopyFile(Latestlog, StoragePath & "\Tranxition.log")
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

#End Region

    Private Sub ButtonClearAll_Click(sender As Object, e As EventArgs)
    End Sub

    Private Sub ButtonClearFailed_Click(sender As Object, e As EventArgs) Handles ButtonClearFailed.Click
        ClearRuns(True)
    End Sub

    Private Sub ButtonClearSuccess_Click(sender As Object, e As EventArgs) Handles ButtonClearSuccess.Click
        ClearRuns(False)
    End Sub

    ' Drops the status lines of the failed (or else the completed) runs and their PCs from the
    ' monitor. A failed run's line tells of a failure or an error, a completed one's of completion.
    Private Sub ClearRuns(failed As Boolean)
        ' Each pair holds a status list and the list of computer names behind it, so removing a
        ' status line can also drop its computer from the monitor.
        For Each lists In {New ListBox() {ListBoxBackupStatus, ListBoxBackups}, New ListBox() {ListBoxRestoreStatus, ListBoxRestores}}
            ' Counting down keeps RemoveAt from shifting lines not yet visited.
            For i = lists(0).Items.Count - 1 To 0 Step -1
                Dim line As String = lists(0).Items(i)
                ' And binds tighter than Or, so a line is failed when it contains " failed"
                ' without "Temporarily locked", or when it contains " - Error: ". "PC1 - Backup
                ' failed" is failed, while a " failed" line that also says "Temporarily locked" is
                ' not.
                Dim isFailed As Boolean = line.Contains(" failed") And Not line.Contains("Temporarily locked") Or line.Contains(" - Error: ")
                ' In completed mode a line must be non-failed and contain "completed" in any case,
                ' which also covers "Completed with errors. Check Log!". A line matching neither
                ' test stays in both modes.
                If If(failed, isFailed, Not isFailed And line.ToLower.Contains("completed")) Then
                    lists(0).Items.RemoveAt(i)
                    ' The name is the text before the first space plus one trailing space,
                    ' matching what CheckOfflineMigrationStatus adds; "PC1 - Restore, issued on X
                    ' Completed" removes "PC1 ".
                    lists(1).Items.Remove(line.Substring(0, line.IndexOf(" ")) & " ")
                End If
            Next
        Next
    End Sub

    ' only one XML at a time can be used, mutually exclusive
    ' to avoid having to include it in the custom config file (alphabetical order), cannot use MigUSER.xml and MigDOCS.xml simultaneously
    Private Sub CheckBoxMigUser_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxMigUser.CheckedChanged
        ' Unchecking MigUser here re-enters this handler with MigUser off, which runs the Else
        ' path and rebuilds the command line before the message shows; Exit Sub then skips a
        ' second rebuild.
        If CheckBoxMigDocs.Checked And CheckBoxMigUser.Checked Then
            CheckBoxMigUser.Checked = False
            MsgBox("To use the 'MigUser.xml' file, please deselect the 'MigDocs.xml")
            Exit Sub
        Else
            ' Keeps at least one of MigUser and MigApp checked: with MigUser off, MigApp is forced
            ' on and disabled so it cannot be cleared too. Setting MigApp.Checked can raise
            ' MigApp's handler, which enables MigUser and rebuilds.
            If CheckBoxMigUser.Checked = False Then
                CheckBoxMigApp.Checked = True
                CheckBoxMigApp.Enabled = False
            Else
                CheckBoxMigApp.Enabled = True
            End If
        End If

        BuildUSMTCommandLine()
    End Sub

    ' only one XML at a time can be used, mutually exclusive
    ' to avoid having to include it in the custom config file (alphabetical order), cannot use MigUSER.xml and MigDOCS.xml simultaneously
    Private Sub CheckBoxMigApp_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxMigApp.CheckedChanged
        ' Mirror of the MigUser rule: with MigApp off, MigUser is forced on and locked, and
        ' checking MigUser this way raises its handler, which runs its own MigDocs check.
        If CheckBoxMigApp.Checked = False Then
            CheckBoxMigUser.Checked = True
            CheckBoxMigUser.Enabled = False
        Else
            CheckBoxMigUser.Enabled = True
        End If

        BuildUSMTCommandLine()
    End Sub

    ' only one XML at a time can be used, mutually exclusive
    ' to avoid having to include it in the custom config file (alphabetical order), cannot use MigUSER.xml and MigDOCS.xml simultaneously
    Private Sub CheckBoxMigDocs_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxMigDocs.CheckedChanged
        ' Unchecking MigDocs re-enters this handler, whose Else branch rebuilds the command line,
        ' so a refused check still leaves the command line rebuilt.
        If CheckBoxMigUser.Checked And CheckBoxMigDocs.Checked Then
            CheckBoxMigDocs.Checked = False
            MsgBox("To use a 'MigDocs.xml' file, running a more strict Doc handling, please deselect the 'MigUser.xml")
            Exit Sub
        Else
            BuildUSMTCommandLine()
        End If
    End Sub

    Private Sub CheckBoxCustom_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxCustom.CheckedChanged
        If CheckBoxCustom.Checked Then
            ' Both the x64 and x86 USMT folders must hold Custom.xml, and And evaluates both
            ' tests. If either file is missing the box is cleared, which re-enters this handler
            ' and rebuilds, and the rebuild below then runs again.
            If Not (My.Computer.FileSystem.FileExists(TextboxUPCToolsFolder.Text.TrimEnd("\"c) & "\USMT_x64_v10\Custom.xml") And
                My.Computer.FileSystem.FileExists(TextboxUPCToolsFolder.Text.TrimEnd("\"c) & "\USMT_x86_v10\Custom.xml")) Then
                MsgBox("To use a 'Custom.xml' file, please place it at the 'UPC Tools USMT folder' locations:" & vbCrLf &
                       TextboxUPCToolsFolder.Text.TrimEnd("\"c) & "\USMT_x64_v10\" & vbCrLf &
                       TextboxUPCToolsFolder.Text.TrimEnd("\"c) & "\USMT_x86_v10\")
                CheckBoxCustom.Checked = False
            End If
        End If

        ' Runs on both check and uncheck, so the command line always follows the box's final
        ' state.
        BuildUSMTCommandLine()
    End Sub

    Private Sub CheckBoxConfig_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxConfig.CheckedChanged
        If CheckBoxConfig.Checked Then
            ' Same rule as Custom.xml: Config.xml must exist in both the x64 and x86 folders, or
            ' the box is cleared again.
            If Not (My.Computer.FileSystem.FileExists(TextboxUPCToolsFolder.Text.TrimEnd("\"c) & "\USMT_x64_v10\Config.xml") And
                My.Computer.FileSystem.FileExists(TextboxUPCToolsFolder.Text.TrimEnd("\"c) & "\USMT_x86_v10\Config.xml")) Then
                MsgBox("To use a 'Config.xml' file, please place it at the 'UPC Tools USMT folder' locations:" & vbCrLf &
                       TextboxUPCToolsFolder.Text.TrimEnd("\"c) & "\USMT_x64_v10\" & vbCrLf &
                       TextboxUPCToolsFolder.Text.TrimEnd("\"c) & "\USMT_x86_v10\")
                CheckBoxConfig.Checked = False
            End If
        End If

        BuildUSMTCommandLine()
    End Sub

    Private Sub ButtonUPCfactoryDefaults_Click(sender As Object, e As EventArgs) Handles ButtonUPCfactoryDefaults.Click
        ' An item is checked when its upper-cased text occurs anywhere inside this string, a
        ' substring test rather than a whole-name match; "MigUser.xml" matches, "MigDocs.xml" does
        ' not.
        Dim CheckedItems As String = "MIGAPP.XML" & " " & "MIGUSER.XML" & " "
        ' One counter indexes both lists, so CheckedListBoxXMLdefault must have at least as many
        ' items as CheckedListBoxXML, or Items.Item throws.
        For tmpCounter As Integer = 0 To CheckedListBoxXML.Items.Count - 1
            If CheckedItems.ToUpper.IndexOf(CheckedListBoxXML.Items.Item(tmpCounter).ToString.ToUpper) <> -1 Then
                CheckedListBoxXML.SetItemChecked(tmpCounter, True)
            Else
                CheckedListBoxXML.SetItemChecked(tmpCounter, False)
            End If

            If CheckedItems.ToUpper.IndexOf(CheckedListBoxXMLdefault.Items.Item(tmpCounter).ToString.ToUpper) <> -1 Then
                CheckedListBoxXMLdefault.SetItemChecked(tmpCounter, True)
            Else
                CheckedListBoxXMLdefault.SetItemChecked(tmpCounter, False)
            End If
        Next

        ' The stored list names four files, two more than the loop above checks. All values are
        ' strings, with "1" for on, and LoadUSMTsettings runs only after these writes.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckedXMLfiles", "MIGAPP.XML MIGUSER.XML WIN10.XML EXCLUDESYSTEMFOLDERS.XML ")
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckBoxContinueOnErrors", "1")
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckBoxIgnoreNetworkDrives", "1")
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "ComboBoxEncryptedfilesDefault", "/efs:decryptcopy")

        LoadUSMTsettings()
    End Sub

    Private Sub ButtonSaveUPCUSMTsettings_Click(sender As Object, e As EventArgs) Handles ButtonSaveUPCUSMTsettings.Click
        ' Starts with a space and adds each checked name upper-cased plus a space, so MigApp.xml
        ' and MigUser.xml give " MIGAPP.XML MIGUSER.XML ".
        Dim CheckedItems As String = " "

        For Each aCheckedItem In CheckedListBoxXMLdefault.CheckedItems
            CheckedItems = CheckedItems & aCheckedItem.ToString.ToUpper & " "

        Next
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckedXMLfiles", CheckedItems)

        ' save the checkbox settings
        If CheckBoxContinueOnErrors.Checked Then
            ' Checkbox states are stored as "1" or "0" strings under the same key the factory
            ' defaults write.
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckBoxContinueOnErrors", "1")
        Else
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckBoxContinueOnErrors", "0")
        End If

        If CheckBoxIgnoreNetworkDrives.Checked Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckBoxIgnoreNetworkDrives", "1")
        Else
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckBoxIgnoreNetworkDrives", "0")
        End If

        If CheckBoxFullVHDdefault.Checked Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckBoxFullVHD", "1")
        Else
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckBoxFullVHD", "0")
        End If

        ' full encrypt setting
        If CheckBoxEncrypt.Checked Then
            ' Encryption is stored as on only with a non-empty password, and the stored password
            ' is ProtectPassword's result, not the typed text. When off or empty only the flag
            ' becomes "0", and any earlier Encryptpassword value stays in the registry.
            If TextBoxEncryptPassword.Text <> "" Then
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckBoxEncrypt", "1")
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "Encryptpassword", ProtectPassword(TextBoxEncryptPassword.Text))
            Else
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckBoxEncrypt", "0")
            End If
        Else
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckBoxEncrypt", "0")
        End If

        ' The combo's current text is stored as it stands, with no check against its item list.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "ComboBoxEncryptedfilesDefault", ComboBoxEncryptedfilesDefault.Text)

        ' reload settings into checkboxes and comboboxes
        LoadUSMTsettings()

        ' update the migration xml / CMD line accordingly
        If GroupMigrationXML.Visible Then
            ' setupGroupMigrationXML runs only while the migration XML group is shown, whereas
            ' BuildUSMTCommandLine below runs in every case.
            setupGroupMigrationXML()
        End If
        BuildUSMTCommandLine()

        ' close the USMT settings double check
        GroupBoxGroupMigrationDefaults.Visible = False
        ' Hiding the defaults panel and re-enabling the computer selection ends the settings edit
        ' and returns the form to normal use.
        GroupBoxSelectPC.Enabled = True
    End Sub

End Class
