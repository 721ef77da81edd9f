' Polls the shared store folder for each pending backup and restore listed on the form, and
' rebuilds the two status list boxes from the files each job leaves there. For each entry it takes
' the user name from the text before the first space and builds that job's folder under the store
' path. It then picks a status by checking, in a fixed order, a USMT progress log, Progress.log,
' Success.log and Error.log. The first time it sees a completion or failure, it appends a line to
' Backups.log or Restores.log and deletes the user's pending .txt. Success.log, or the deletion of
' Progress.log, keeps that from happening again. The checks can run under impersonation, begun
' before both passes and ended after them.
Imports System.IO
Imports System.IO.File
Imports System.IO.FileStream
Imports System.IO.Compression

Partial Public Class UPCmain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on the form's thread and blocks it while every job folder is checked. Errors inside the
    ''' two passes are caught per job or by the outer Catch, so the label hiding and flag reset at
    ''' the end still run when a pass fails.
    ''' </summary>
    Sub Monitorrunning()

        Dim BackUpRootfolder As String
        Dim BackupStatus As Boolean = False ' This will be checkec to false for each user. If any BackupProgress lines show valid match then set to true
        ' Set when any "detectedUser" line appears in the log. Together with BackupStatus still
        ' False, it marks a scan that saw users but included none of them.
        Dim UserDetected As Boolean = False

        Dim Username As String
        Dim EntryRaw As String
        Dim Logstring As String = ""
        Dim backupstring As String = ""

        EntryRaw = ""

        Dim impersonationContext As Impersonator

        ' The Impersonator is built from the form's credential fields on every call. Impersonation
        ' only starts for the two remote-credential radio choices; otherwise the file checks run
        ' as the current account.
        impersonationContext = New Impersonator(Domain & "\" & TextBoxUsername.Text, TextBoxPassword.Text)

        If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
            impersonationContext.BeginImpersonation()
        End If

        LabelCheckRunning.Visible = True
        ' Forces the label to paint now. The rest of the method holds the UI thread, so without
        ' this the label would not appear before it is hidden again at the end.
        Refresh()
        Try

            ' An empty pending list leaves the previous status lines in place, because Clear only
            ' runs inside this check.
            If ListBoxBackups.Items.Count > 0 Then ' Check if ANY backups are pending.
                ListBoxBackupStatus.Items.Clear() ' Clear the listbox

                For Each foundbackup In ListBoxBackups.Items
                    BackupStatus = False  ' This will be checkec to false for each user. If any BackupProgress lines show valid match then set to true
                    UserDetected = False

                    ' Takes the text before the first space, so "user1 pending" gives "user1". An
                    ' entry with no space makes IndexOf return -1 and Substring throw. That
                    ' happens outside the per-job Try, so the outer Catch ends both the backup and
                    ' the restore pass.
                    Username = foundbackup.Substring(0, foundbackup.IndexOf(" "))

                    ' TrimEnd drops trailing backslashes, so "D:\Store\" and "D:\Store" both give
                    ' "D:\Store\UPC-user1\" followed by dateStr.
                    BackUpRootfolder = TextBoxUPCStoreFolder.Text.TrimEnd(New Char() {"\"c}) & "\UPC-" & Username.Trim & "\" & dateStr


                    Try
                        ' The USMT log only counts when the USMT menu item is checked. Otherwise
                        ' an existing USMTprog.log is ignored and the Progress/Success/Error file
                        ' chain below decides the status.
                        If My.Computer.FileSystem.FileExists(BackUpRootfolder & "\USMTprog.log") And USMTToolStripMenuItem.Checked = True Then
                            If My.Computer.FileSystem.FileExists(BackUpRootfolder & "\USMTcheck.log") Then
                                ' My.Computer.FileSystem.CopyFile without the overwrite flag
                                ' throws if the target exists, so the previous poll's copy is
                                ' removed first.
                                My.Computer.FileSystem.DeleteFile(BackUpRootfolder & "\USMTcheck.log")
                            End If
                            ' Reading a copy means the StreamReader below never opens USMTprog.log
                            ' itself. If the copy fails, the per-job Catch reports the log as
                            ' temporarily locked.
                            My.Computer.FileSystem.CopyFile(BackUpRootfolder & "\USMTprog.log", BackUpRootfolder & "\USMTcheck.log")

                            Dim myLogCheck As System.IO.StreamReader = New System.IO.StreamReader(BackUpRootfolder & "\USMTcheck.log")
                            ' After this loop EntryRaw holds the log's last line, and only that
                            ' line decides the status below. The detectedUser lines only set the
                            ' two flags. An empty log leaves it empty, not at another run's line.
                            EntryRaw = ""
                            ' Peek returns -1 at end of file, so every line is read and EntryRaw
                            ' ends on the last one.
                            Do While myLogCheck.Peek() <> -1
                                EntryRaw = myLogCheck.ReadLine()
                                'Responses to collect
                                'Check if "detectedUser" exists, and for it "includedInMigration, Yes". If so set BackupStatus to true
                                'totalPercentageCompleted
                                If EntryRaw.Contains("detectedUser") Then
                                    UserDetected = True

                                    ' BackupStatus latches. Once any detectedUser line contains
                                    ' "includedInMigration, Yes", later lines cannot reset it to
                                    ' False for this user.
                                    If BackupStatus = False And EntryRaw.Contains("includedInMigration, Yes") Then
                                        BackupStatus = True
                                    End If

                                End If

                            Loop
                            myLogCheck.Close()

                            ' InStr returns a 1-based position or 0, and a nonzero value converts
                            ' to True. In "totalPercentageCompleted, 45" the last ", " sits at
                            ' position 25, and Substring(26) skips the comma and space to give
                            ' "45".
                            If InStr(1, EntryRaw, "totalPercentageCompleted") Then
                                ' The VHD suffix depends on two files. C_VHDbackup.VHD plus
                                ' VHDended.log means the disk backup ended; the VHD file alone
                                ' means it is still running; no VHD file means no suffix.
                                If My.Computer.FileSystem.FileExists(BackUpRootfolder & "\C_VHDbackup.VHD") And My.Computer.FileSystem.FileExists(BackUpRootfolder & "\VHDended.log") Then
                                    ListBoxBackupStatus.Items.Add(Username.Trim & " - USMT Backup running at " & EntryRaw.Substring(InStrRev(EntryRaw, ", ") + 1) & "%. VHD disk backup ended")
                                ElseIf My.Computer.FileSystem.FileExists(BackUpRootfolder & "\C_VHDbackup.VHD") Then
                                    ListBoxBackupStatus.Items.Add(Username.Trim & " - USMT Backup running at " & EntryRaw.Substring(InStrRev(EntryRaw, ", ") + 1) & "%. VHD disk backup running!!")
                                Else
                                    ListBoxBackupStatus.Items.Add(Username.Trim & " - USMT Backup running at " & EntryRaw.Substring(InStrRev(EntryRaw, ", ") + 1) & "%")
                                End If
                            ElseIf InStr(1, EntryRaw, "errorCode, 0") > 0 And InStr(1, EntryRaw, "numberOfIgnoredErrors, 0") > 0 Then
                                ' Reached when the last line has both "errorCode, 0" and
                                ' "numberOfIgnoredErrors, 0". This test must stay ahead of the
                                ' plain "errorCode, 0" branch, which would match the same line. If
                                ' BackupStatus is False, the run finished but no detected user was
                                ' included.
                                If BackupStatus = True Then
                                    If My.Computer.FileSystem.FileExists(BackUpRootfolder & "\C_VHDbackup.VHD") And My.Computer.FileSystem.FileExists(BackUpRootfolder & "\VHDended.log") Then
                                        ListBoxBackupStatus.Items.Add(Username.Trim & " - USMT Backup completed Succesfully. VHD disk backup ended")
                                    ElseIf My.Computer.FileSystem.FileExists(BackUpRootfolder & "\C_VHDbackup.VHD") Then
                                        ListBoxBackupStatus.Items.Add(Username.Trim & " - USMT Backup completed Succesfully. VHD disk backup still running!!")
                                    Else
                                        ListBoxBackupStatus.Items.Add(Username.Trim & " - USMT Backup completed Succesfully.")
                                    End If
                                Else
                                    ListBoxBackupStatus.Items.Add(Username.Trim & " - Backup completed Succesfully. But NO matching users were included!")
                                End If

                                ' With Progress.log gone, a later poll made with the USMT item
                                ' unchecked falls to the Success.log branch, and that branch
                                ' writes no log line when Progress.log is missing.
                                If My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Progress.log") Then My.Computer.FileSystem.DeleteFile(BackUpRootfolder & "\Progress.log")

                                ' Success.log is the once-only marker. The first poll that sees
                                ' completion writes it, appends to Backups.log and deletes the
                                ' pending .txt; later polls still show the status but skip these
                                ' steps.
                                If Not My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Success.log") Then
                                    My.Computer.FileSystem.WriteAllText(BackUpRootfolder & "\Success.log", "Success", False)
                                    ' Timestamp uses a 24-hour clock, for example "2000/01/31
                                    ' 14:05:09 user1 Backup Completed". WriteAllText with append
                                    ' True adds it as a new line.
                                    Logstring = Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & Username & " Backup Completed" & vbCrLf
                                    My.Computer.FileSystem.WriteAllText(MigrationsLogFolder & "\Backups.log", Logstring, True, System.Text.Encoding.Default)

                                    backupstring = MigrationsLogFolder & "\backups\" & Username.Trim & ".txt"
                                    If My.Computer.FileSystem.FileExists(backupstring) Then My.Computer.FileSystem.DeleteFile(backupstring)

                                End If
                            ElseIf InStr(1, EntryRaw, "errorCode, 0") Then
                                ' Matches a last line that has "errorCode, 0" but lacks
                                ' "numberOfIgnoredErrors, 0". It keeps the same Success.log
                                ' marker, so the run still counts as finished.
                                If BackupStatus = True Then
                                    If My.Computer.FileSystem.FileExists(BackUpRootfolder & "\C_VHDbackup.VHD") And My.Computer.FileSystem.FileExists(BackUpRootfolder & "\VHDended.log") Then
                                        ListBoxBackupStatus.Items.Add(Username.Trim & " - USMT Backup completed but with errors. VHD disk backup ended")
                                    ElseIf My.Computer.FileSystem.FileExists(BackUpRootfolder & "\C_VHDbackup.VHD") Then
                                        ListBoxBackupStatus.Items.Add(Username.Trim & " - USMT Backup completed but with errors. VHD disk backup still running!!")
                                    Else
                                        ListBoxBackupStatus.Items.Add(Username.Trim & " - Backup completed but with errors. Check Log!")
                                    End If
                                Else
                                    ListBoxBackupStatus.Items.Add(Username.Trim & " - Backup completed. But NO matching users were included")
                                End If

                                If My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Progress.log") Then My.Computer.FileSystem.DeleteFile(BackUpRootfolder & "\Progress.log")

                                If Not My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Success.log") Then
                                    My.Computer.FileSystem.WriteAllText(BackUpRootfolder & "\Success.log", "Success", False)
                                    Logstring = Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & Username & " Backup Completed with errors" & vbCrLf
                                    My.Computer.FileSystem.WriteAllText(MigrationsLogFolder & "\Backups.log", Logstring, True, System.Text.Encoding.Default)

                                    backupstring = MigrationsLogFolder & "\backups\" & Username.Trim & ".txt"
                                    If My.Computer.FileSystem.FileExists(backupstring) Then My.Computer.FileSystem.DeleteFile(backupstring)
                                End If
                            ElseIf My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Progress.log") Then
                                ' Reached when the last log line is neither a progress nor a
                                ' completion line. If users were detected but none included while
                                ' ScanState is still reported, the job counts as failed. Its
                                ' pending .txt is removed, but nothing goes to Backups.log.
                                If My.Computer.FileSystem.ReadAllText(BackUpRootfolder & "\Progress.log").Contains("ScanState running") And BackupStatus = False And UserDetected = True Then
                                    ListBoxBackupStatus.Items.Add(Username.Trim & " - Backup failed. NO matching users!")
                                    backupstring = MigrationsLogFolder & "\backups\" & Username.Trim & ".txt"
                                    If My.Computer.FileSystem.FileExists(backupstring) Then My.Computer.FileSystem.DeleteFile(backupstring)
                                ElseIf My.Computer.FileSystem.ReadAllText(BackUpRootfolder & "\Progress.log").Contains("ScanState running") Then
                                    ' Any other Progress.log content adds no status line for this
                                    ' user in this branch.
                                    ListBoxBackupStatus.Items.Add(Username.Trim & " - Backup Initializing")
                                End If
                            End If

                        ElseIf My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Progress.log") And Not (My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Success.log") Or My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Error.log")) Then
                            ' Without a usable USMT log, Progress.log is only read while neither
                            ' Success.log nor Error.log exists. Once the USMT subfolder exists, a
                            ' ScanState line falls through to the MigrationManager test, and
                            ' otherwise the whole Progress.log text is shown as an error.
                            If My.Computer.FileSystem.ReadAllText(BackUpRootfolder & "\Progress.log").Contains("ScanState running") And Not My.Computer.FileSystem.DirectoryExists(BackUpRootfolder & "\USMT") Then
                                ListBoxBackupStatus.Items.Add(Username.Trim & " - Backup Initializing")

                            ElseIf My.Computer.FileSystem.ReadAllText(BackUpRootfolder & "\Progress.log").Contains("MigrationManager running") Then
                                ListBoxBackupStatus.Items.Add(Username.Trim & " - Extraction running")
                            Else
                                ListBoxBackupStatus.Items.Add(Username.Trim & " - Error: " & My.Computer.FileSystem.ReadAllText(BackUpRootfolder & "\Progress.log"))
                            End If
                        ElseIf My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Success.log") Then
                            ' This wording is shown whatever the Trans menu state; only the text
                            ' written to Backups.log follows that state.
                            ListBoxBackupStatus.Items.Add(Username.Trim & " - Extraction completed Succesfully")

                            backupstring = MigrationsLogFolder & "\backups\" & Username.Trim & ".txt"
                            ' Runs on every poll that reaches this branch; the existence check
                            ' makes repeat deletes harmless.
                            If My.Computer.FileSystem.FileExists(backupstring) Then My.Computer.FileSystem.DeleteFile(backupstring)

                            ' A Progress.log that still exists marks the first poll after success.
                            ' Deleting it last means that if the log write or getTranxitionlog
                            ' throws, the file stays and the next poll repeats these steps.
                            If My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Progress.log") Then
                                If TransToolStripMenuItem.Checked = True Then
                                    Logstring = Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & Username & " Extraction Completed" & vbCrLf
                                Else
                                    Logstring = Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & Username & " Backup Completed" & vbCrLf
                                End If
                                My.Computer.FileSystem.WriteAllText(MigrationsLogFolder & "\Backups.log", Logstring, True, System.Text.Encoding.Default)

                                If TransToolStripMenuItem.Checked = True Then
                                    getTranxitionlog(Username, BackUpRootfolder)
                                End If

                                My.Computer.FileSystem.DeleteFile(BackUpRootfolder & "\Progress.log")
                            End If
                        ElseIf My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Error.log") Then
                            If TransToolStripMenuItem.Checked = True Then
                                ' The Error.log text is shown as it is, so a multi-line error
                                ' appears inside a single list entry.
                                ListBoxBackupStatus.Items.Add(Username.Trim & " - Extraction failed - Error: " & My.Computer.FileSystem.ReadAllText(BackUpRootfolder & "\Error.log"))
                            Else
                                ListBoxBackupStatus.Items.Add(Username.Trim & " - Backup failed - Error: " & My.Computer.FileSystem.ReadAllText(BackUpRootfolder & "\Error.log"))
                            End If

                            backupstring = MigrationsLogFolder & "\backups\" & Username.Trim & ".txt"
                            If My.Computer.FileSystem.FileExists(backupstring) Then My.Computer.FileSystem.DeleteFile(backupstring)

                            ' Same once-only guard as the success branch. The failure line goes to
                            ' Backups.log only while Progress.log is present, and deleting it
                            ' afterwards stops repeats.
                            If My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Progress.log") Then

                                If TransToolStripMenuItem.Checked = True Then
                                    Logstring = Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & Username & " Extraction failed - Error: " & My.Computer.FileSystem.ReadAllText(BackUpRootfolder & "\Error.log") & vbCrLf
                                Else
                                    Logstring = Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & Username & " Backup failed - Error: " & My.Computer.FileSystem.ReadAllText(BackUpRootfolder & "\Error.log") & vbCrLf
                                End If

                                My.Computer.FileSystem.WriteAllText(MigrationsLogFolder & "\Backups.log", Logstring, True, System.Text.Encoding.Default)

                                If TransToolStripMenuItem.Checked = True Then
                                    getTranxitionlog(Username, BackUpRootfolder)
                                End If

                                My.Computer.FileSystem.DeleteFile(BackUpRootfolder & "\Progress.log")
                            End If
                        End If
                    Catch ex As Exception
                        ' Any failure for this job shows this same line and moves on to the next
                        ' user, whatever the cause, for example a failed copy or a file removed
                        ' between the check and the read.
                        ListBoxBackupStatus.Items.Add(Username.Trim & " - Reading log failed.. Temporarily locked.")
                    End Try

                Next

            End If
            ' Same structure as the backup pass. The folder gains "\restored", entries go to
            ' Restores.log and the restores subfolder, and no detected-user tracking is done.
            If ListBoxRestores.Items.Count > 0 Then ' Check if ANY restores are pending.
                ListBoxRestoreStatus.Items.Clear() ' Clear the listbox

                For Each foundrestore In ListBoxRestores.Items
                    Username = foundrestore.Substring(0, foundrestore.IndexOf(" "))
                    ' For "user1" this gives the store path, "\UPC-user1\", dateStr and then
                    ' "\restored".
                    BackUpRootfolder = TextBoxUPCStoreFolder.Text.TrimEnd(New Char() {"\"c}) & "\UPC-" & Username.Trim & "\" & dateStr & "\restored"


                    Try
                        ' Same precedence as the backup pass: the USMT log counts only with the
                        ' USMT item checked, and otherwise the file chain below decides.
                        If My.Computer.FileSystem.FileExists(BackUpRootfolder & "\USMTprog.log") And USMTToolStripMenuItem.Checked = True Then
                            If My.Computer.FileSystem.FileExists(BackUpRootfolder & "\USMTcheck.log") Then
                                My.Computer.FileSystem.DeleteFile(BackUpRootfolder & "\USMTcheck.log")
                            End If
                            My.Computer.FileSystem.CopyFile(BackUpRootfolder & "\USMTprog.log", BackUpRootfolder & "\USMTcheck.log")


                            Dim myLogCheck As System.IO.StreamReader = New System.IO.StreamReader(BackUpRootfolder & "\USMTcheck.log")
                            ' Restores track no detected users, so only the last line of the log
                            ' is kept, or none for an empty log.
                            EntryRaw = ""
                            Do While myLogCheck.Peek() <> -1
                                EntryRaw = myLogCheck.ReadLine()
                            Loop
                            myLogCheck.Close()

                            If InStr(1, EntryRaw, "totalPercentageCompleted") Then
                                ' This splits on "," alone. For "totalPercentageCompleted, 45",
                                ' InStrRev gives 25 and Substring(26) skips the comma and the
                                ' following space, giving "45", the same as the backup pass.
                                ListBoxRestoreStatus.Items.Add(Username.Trim & " - Restore running at " & EntryRaw.Substring(InStrRev(EntryRaw, ",") + 1) & "%")
                            ElseIf InStr(1, EntryRaw, "errorCode, 0") > 0 And InStr(1, EntryRaw, "numberOfIgnoredErrors, 0") > 0 Then
                                ' Must stay ahead of the plain "errorCode, 0" test below, which
                                ' also matches a line where both counters are zero.
                                ListBoxRestoreStatus.Items.Add(Username.Trim & " - Restore completed Succesfully")
                                ' Success.log limits the Restores.log entry and the pending .txt
                                ' removal to the first poll that sees completion.
                                If Not My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Success.log") Then
                                    My.Computer.FileSystem.WriteAllText(BackUpRootfolder & "\Success.log", "Success", False)
                                    Logstring = Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & Username & " Restore Completed " & vbCrLf
                                    My.Computer.FileSystem.WriteAllText(MigrationsLogFolder & "\Restores.log", Logstring, True, System.Text.Encoding.Default)

                                    backupstring = MigrationsLogFolder & "\restores\" & Username.Trim & ".txt"
                                    If My.Computer.FileSystem.FileExists(backupstring) Then My.Computer.FileSystem.DeleteFile(backupstring)
                                End If
                            ElseIf InStr(1, EntryRaw, "errorCode, 0") Then
                                ListBoxRestoreStatus.Items.Add(Username.Trim & " - Restore completed but with errors. Check Log!")
                                If Not My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Success.log") Then
                                    My.Computer.FileSystem.WriteAllText(BackUpRootfolder & "\Success.log", "Success", False)
                                    Logstring = Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & Username & " Restore Completed with errors" & vbCrLf
                                    My.Computer.FileSystem.WriteAllText(MigrationsLogFolder & "\Restores.log", Logstring, True, System.Text.Encoding.Default)

                                    backupstring = MigrationsLogFolder & "\restores\" & Username.Trim & ".txt"
                                    If My.Computer.FileSystem.FileExists(backupstring) Then My.Computer.FileSystem.DeleteFile(backupstring)
                                End If
                            ElseIf My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Progress.log") And Not My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Success.log") Then
                                ' This fallback only shows a status when Progress.log reports
                                ' LoadState and Success.log does not exist yet; other content adds
                                ' no line.
                                If My.Computer.FileSystem.ReadAllText(BackUpRootfolder & "\Progress.log").Contains("LoadState running") Then
                                    ListBoxRestoreStatus.Items.Add(Username.Trim & " - Restore Initializing")
                                End If
                            End If

                        ElseIf My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Progress.log") And Not (My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Success.log") Or My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Error.log")) Then
                            ' Progress.log counts here only while neither Success.log nor
                            ' Error.log exists. A MigrationManager line means "Restore running",
                            ' and any other text is shown as an error.
                            If My.Computer.FileSystem.ReadAllText(BackUpRootfolder & "\Progress.log").Contains("LoadState running") Then
                                ListBoxRestoreStatus.Items.Add(Username.Trim & " - Restore Initializing")
                            ElseIf My.Computer.FileSystem.ReadAllText(BackUpRootfolder & "\Progress.log").Contains("MigrationManager running") Then
                                ListBoxRestoreStatus.Items.Add(Username.Trim & " - Restore running")
                            Else
                                ListBoxRestoreStatus.Items.Add(Username.Trim & " - Error: " & My.Computer.FileSystem.ReadAllText(BackUpRootfolder & "\Progress.log"))
                            End If
                        ElseIf My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Success.log") Then
                            ' Shown as "Injection" whatever the Trans menu state; only the
                            ' Restores.log text switches between Injection and Restore.
                            ListBoxRestoreStatus.Items.Add(Username.Trim & " - Injection completed Succesfully")
                            backupstring = MigrationsLogFolder & "\restores\" & Username.Trim & ".txt"
                            If My.Computer.FileSystem.FileExists(backupstring) Then My.Computer.FileSystem.DeleteFile(backupstring)

                            ' A Progress.log that still exists marks the first poll after success.
                            ' It is deleted after the log write and getTranxitionlog, so a failure
                            ' in those steps leaves it for the next poll to retry.
                            If My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Progress.log") Then
                                If TransToolStripMenuItem.Checked = True Then
                                    Logstring = Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & Username & " Injection Completed " & vbCrLf
                                Else
                                    Logstring = Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & Username & " Restore Completed " & vbCrLf
                                End If
                                My.Computer.FileSystem.WriteAllText(MigrationsLogFolder & "\Restores.log", Logstring, True, System.Text.Encoding.Default)

                                If TransToolStripMenuItem.Checked = True Then
                                    getTranxitionlog(Username, BackUpRootfolder)
                                End If

                                My.Computer.FileSystem.DeleteFile(BackUpRootfolder & "\Progress.log")
                            End If
                        ElseIf My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Error.log") Then
                            If TransToolStripMenuItem.Checked = True Then
                                ' The Error.log text is shown as it is, prefixed with Injection or
                                ' Restore according to the Trans menu item.
                                ListBoxRestoreStatus.Items.Add(Username.Trim & " - Injection failed - Error: " & My.Computer.FileSystem.ReadAllText(BackUpRootfolder & "\Error.log"))
                            Else
                                ListBoxRestoreStatus.Items.Add(Username.Trim & " - Restore failed - Error: " & My.Computer.FileSystem.ReadAllText(BackUpRootfolder & "\Error.log"))
                            End If

                            backupstring = MigrationsLogFolder & "\restores\" & Username.Trim & ".txt"
                            If My.Computer.FileSystem.FileExists(backupstring) Then My.Computer.FileSystem.DeleteFile(backupstring)

                            If My.Computer.FileSystem.FileExists(BackUpRootfolder & "\Progress.log") Then

                                If TransToolStripMenuItem.Checked = True Then
                                    ' Restore failure lines carry " - " after the user name,
                                    ' unlike the backup failure lines in Backups.log.
                                    Logstring = Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & Username & " - Injection failed - Error: " & My.Computer.FileSystem.ReadAllText(BackUpRootfolder & "\Error.log") & vbCrLf
                                Else
                                    Logstring = Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & Username & " - Restore failed - Error: " & My.Computer.FileSystem.ReadAllText(BackUpRootfolder & "\Error.log") & vbCrLf
                                End If

                                My.Computer.FileSystem.WriteAllText(MigrationsLogFolder & "\Restores.log", Logstring, True, System.Text.Encoding.Default)

                                If TransToolStripMenuItem.Checked = True Then
                                    getTranxitionlog(Username, BackUpRootfolder)
                                End If

                                ' Removing Progress.log stops later polls from writing this
                                ' failure to Restores.log again.
                                My.Computer.FileSystem.DeleteFile(BackUpRootfolder & "\Progress.log")
                            End If
                        End If
                    Catch ex As Exception
                        ' Same catch-all as the backup pass: one failing restore job shows this
                        ' line and the loop moves on to the next user.
                        ListBoxRestoreStatus.Items.Add(Username.Trim & " - Reading log failed.. Temporarily locked.")
                    End Try

                Next

            End If

        Catch ex As Exception

        End Try

        ' The outer Catch discards errors, for example a list entry without a space, so this reset
        ' runs even after a failed pass. TimerMonitorRunningCheck is only cleared here, after both
        ' passes.
        TimerMonitorRunningCheck = False
        LabelCheckRunning.Visible = False

        If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
            ' Uses the same radio test as the start of the method, so impersonation is ended only
            ' when it was begun, provided those buttons keep their state during the call.
            impersonationContext.EndImpersonation()
        End If

    End Sub

End Class
