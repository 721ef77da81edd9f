' Drives the restore side of the form. The click handler checks the credentials, the target PC and
' access to the store. It then resets a restored folder in the network store, warns about profiles
' that already exist on the target, copies the launcher and the chosen toolset to the target's c$
' share, writes a USMTRun.cmd there, and starts BackgroundWorkerRestore. The worker moves itself
' back onto the form's thread and runs psexec.exe from the Tools folder to start the launcher
' remotely, then records the restore in local files. TimerWaitForStartRestore is started just
' before the worker and counts ticks in TimerWaitCount; past 15 ticks it cancels the run and
' unlocks the UI. Two smaller handlers check input before listing users and ping a backup source
' PC.
Imports System.ComponentModel
Imports System.DirectoryServices
Imports System.Threading
Imports Microsoft.Win32
Imports System.IO
Imports System.Security.AccessControl
Imports System.Text
Imports Microsoft.VisualBasic.FileIO
Imports System.Security.Permissions
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Configuration

Partial Public Class UPCmain
    Inherits Form

    ''' <summary>
    ''' Runs its steps in a fixed order: input checks, optional impersonation, store checks,
    ''' restored-folder reset, existing-profile check, file copies, then the worker start. Every
    ''' early exit after impersonation begins ends it again when RadioRemoteCred2 or
    ''' RadioRemoteCred3 is checked. Each such exit also re-enables the group boxes and the mode
    ''' menu, so any new exit path must do the same.
    ''' </summary>
    Private Sub ButtonStartRestore_Click(sender As Object, e As EventArgs) Handles ButtonStartRestore.Click

        ' Holds the message for whichever step of the MigrationManager branch is running, so that
        ' branch's single catch can report it. It stays empty in the USMT branch.
        Dim CopyDirFailedMsg As String = ""

        ' Both fields feed the Impersonator below and the psexec arguments in the worker. If
        ' either is empty, the remote credentials group is re-enabled for new input.
        If TextBoxUsername.Text = "" Or TextBoxPassword.Text = "" Then
            MsgBox("Please reenter 'Remote credentials'")
            GroupBoxRemoteCon.Enabled = True
            Exit Sub
        End If
        If ComboBoxPcToRestoreTo.Text = "" Then
            MsgBox("Please select a target PC..")
            Exit Sub
        End If
        ' WindowsVer is expected to be filled by GetWinverAndBuildCommandline. If it is still
        ' empty after one call, the handler stops here, before any control has been disabled.
        If WindowsVer = "" Then
            GetWinverAndBuildCommandline()
            If WindowsVer = "" Then
                Exit Sub
            End If
        End If
        'make sure the timer on the monitor panel is up and running, so we can see the progress of the backups
        If TimerMonitorRunning.Enabled = False Then
            TimerMonitorRunning.Start()
        End If
        ' From here on the target selection and the mode menu stay locked until an exit path, the
        ' worker or the timeout re-enables them.
        GroupBoxPCtoRestoreTo.Enabled = False
        ModeToolStripMenuItem.Enabled = False
        GroupBoxMonitor.Visible = True

        Dim UPCStore As String = TextBoxUPCStoreFolder.Text.TrimEnd("\") & "\" & "UPC-" & ComboBoxBackedUpPCs.Text & "\" & ComboBoxBackupSet.Text

        Dim RestoredFolder, UsersPath, RemoteUser As String
        ' The Impersonator is built from Domain plus the typed user name and password, but it is
        ' only activated for the two alternate credential options. Otherwise the store checks and
        ' copies below run as the current account.
        Dim RemoteCred As Impersonator = New Impersonator(Domain & "\" & TextBoxUsername.Text, TextBoxPassword.Text)


        'If we are using alternate remote credentials, then we need to impersonate those to access the UPC store
        If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
            RemoteCred.BeginImpersonation()
        End If

        'Check if the current user can access the upc store, and if it is the UNC path
        If GetFolderAccess(TextBoxUPCStoreFolder.Text.TrimEnd("\")) = False Then
            MsgBox("The user '" & TextBoxUsername.Text & "' does not have access to the 'Network User Profile Store root Folder', or the path is wrong")
            If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
                RemoteCred.EndImpersonation()
            End If
            GroupBoxPCtoRestoreTo.Enabled = True
            ModeToolStripMenuItem.Enabled = True
            GroupBoxSelectPC.Enabled = True
            Exit Sub
        End If

        'Check if Tranxition is ready @ the UPC Store - Only if Tranxition is selected
        If TransToolStripMenuItem.Checked = True Then
            Try
                ' With the Trans menu item checked, the store must hold MigrationManager.exe and
                ' Configuration.xml, because the whole MigrationManager folder is later copied
                ' from the store to the target. Any exception from these checks is reported as a
                ' storage path problem.
                If My.Computer.FileSystem.FileExists(TextBoxUPCStoreFolder.Text & "\MigrationManager\" & "MigrationManager.exe") = False Then
                    MsgBox("To utilize Tranxition Migration Manager, please copy" & vbCrLf &
                           "the complete Tranxition C:\MigrationManager install folder," & vbCrLf &
                           "from a valid perpetually licensed installation," & vbCrLf &
                           "over to the selected Network storage location:" & vbCrLf & vbCrLf &
                           TextBoxUPCStoreFolder.Text & "\", MsgBoxStyle.Critical, "Tranxition MigrationManager missing")
                    GroupBoxPCtoRestoreTo.Enabled = True
                    ModeToolStripMenuItem.Enabled = True
                    GroupBoxSelectPC.Enabled = True
                    If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
                        RemoteCred.EndImpersonation()
                    End If
                    Exit Sub
                End If
                If My.Computer.FileSystem.FileExists(TextBoxUPCStoreFolder.Text & "\MigrationManager\" & "Configuration.xml") = False Then
                    MsgBox(TextBoxUPCStoreFolder.Text & "\MigrationManager\" & "Configuration.xml not found")
                    GroupBoxPCtoRestoreTo.Enabled = True
                    ModeToolStripMenuItem.Enabled = True
                    GroupBoxSelectPC.Enabled = True
                    If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
                        RemoteCred.EndImpersonation()
                    End If
                    Exit Sub
                End If
            Catch ex As Exception
                MsgBox("Please add a valid network UNC storagepath. Error: " & ex.Message)
                If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
                    RemoteCred.EndImpersonation()
                End If
                GroupBoxPCtoRestoreTo.Enabled = True
                ModeToolStripMenuItem.Enabled = True
                GroupBoxSelectPC.Enabled = True
                Exit Sub
            End Try
        End If

        'Create the Restore folder in the Backup Store
        RestoredFolder = TextBoxUPCStoreFolder.Text.TrimEnd("\") & "\" & "UPC-" & ComboBoxPcToRestoreTo.Text & "\" & dateStr & "\" & "restored"

        Try
            If My.Computer.FileSystem.DirectoryExists(RestoredFolder) = False Then
                My.Computer.FileSystem.CreateDirectory(RestoredFolder)
            End If
            If My.Computer.FileSystem.FileExists(RestoredFolder & "\USMTcheck.log") = True Then
                My.Computer.FileSystem.DeleteFile(RestoredFolder & "\USMTcheck.log")
            End If
            If My.Computer.FileSystem.FileExists(RestoredFolder & "\USMTload.log") = True Then
                My.Computer.FileSystem.DeleteFile(RestoredFolder & "\USMTload.log")
            End If
            If My.Computer.FileSystem.FileExists(RestoredFolder & "\USMTprog.log") = True Then
                My.Computer.FileSystem.DeleteFile(RestoredFolder & "\USMTprog.log")
            End If
            If My.Computer.FileSystem.FileExists(RestoredFolder & "\Progress.log") = True Then
                My.Computer.FileSystem.DeleteFile(RestoredFolder & "\Progress.log")
            End If
            If My.Computer.FileSystem.FileExists(RestoredFolder & "\Success.log") = True Then
                My.Computer.FileSystem.DeleteFile(RestoredFolder & "\Success.log")
            End If
            If My.Computer.FileSystem.FileExists(RestoredFolder & "\Error.log") = True Then
                My.Computer.FileSystem.DeleteFile(RestoredFolder & "\Error.log")
            End If
            If My.Computer.FileSystem.FileExists(RestoredFolder & "\Tranxition.log") = True Then
                My.Computer.FileSystem.DeleteFile(RestoredFolder & "\Tranxition.log")
            End If

        Catch ex As Exception
            ' One message covers both a failed folder creation and a failed log deletion, since
            ' both run in the same Try.
            MsgBox("The user '" & TextBoxUsername.Text & "' could not create the folder '" & RestoredFolder)
            If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
                RemoteCred.EndImpersonation()
            End If
            GroupBoxPCtoRestoreTo.Enabled = True
            ModeToolStripMenuItem.Enabled = True
            GroupBoxSelectPC.Enabled = True
            Exit Sub
        End Try

        UsersPath = "\\" & ComboBoxPcToRestoreTo.Text.TrimEnd("\") & "\c$\users\"

        ' confirm that non of the selected accounts already esists
        Try
            ' If the users folder cannot be seen, the existing-profile check is skipped and the
            ' restore goes on. Missing share access may then show up at the launcher copy further
            ' down.
            If My.Computer.FileSystem.DirectoryExists(UsersPath) = True Then
                ' With CheckBoxCU checked, only the single profile named in TextBoxCU is checked.
                ' Otherwise every checked entry of CheckedListBoxUsers is examined in turn, and
                ' the first No answer aborts the restore.
                If CheckBoxCU.Checked = False Then
                    For Each objValue In CheckedListBoxUsers.CheckedItems
                        If InStr(1, objValue.ToString, "(") <> 0 Then
                            RemoteUser = objValue.ToString.Substring(InStr(1, objValue.ToString, ")") + 1)
                        Else
                            RemoteUser = objValue.ToString
                        End If
                        If InStr(1, RemoteUser, "\") <> 0 Then
                            RemoteUser = RemoteUser.Substring(InStr(RemoteUser, "\"))
                        End If
                        ' Trim removes spaces left around the name. A folder without ntuser.dat
                        ' does not count as an existing profile.
                        If My.Computer.FileSystem.FileExists(UsersPath & RemoteUser.Trim & "\ntuser.dat") = True Then
                            ' Yes moves on to the next entry. No re-enables the buttons and UI,
                            ' ends impersonation and abandons the restore before anything is
                            ' copied to the target.
                            If MsgBox("The User Profile '" & RemoteUser & "' already exists on the Target PC. Click Yes to continue anyway" & vbCrLf & vbCrLf &
                                      "Or else, please remove the profile through 'Advanced system settings' prior to restoring", MsgBoxStyle.YesNo, "Warning: Existing Profile") = MsgBoxResult.No Then
                                ButtonListUsers.Enabled = True
                                ButtonStartBackup.Enabled = True
                                If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
                                    RemoteCred.EndImpersonation()
                                End If
                                GroupBoxPCtoRestoreTo.Enabled = True
                                ModeToolStripMenuItem.Enabled = True
                                GroupBoxSelectPC.Enabled = True
                                Exit Sub
                            End If
                        End If
                    Next
                Else
                    If My.Computer.FileSystem.FileExists(UsersPath & TextBoxCU.Text.Trim & "\ntuser.dat") = True Then
                        If MsgBox("The User Profile '" & TextBoxCU.Text & "' already exists on the Target PC. Click Yes to continue anyway" & vbCrLf & vbCrLf &
                                      "Or else, please remove the profile through 'Advanced system settings' prior to restoring", MsgBoxStyle.YesNo, "Warning: Existing Profile") = MsgBoxResult.No Then
                            ButtonListUsers.Enabled = True
                            ButtonStartBackup.Enabled = True
                            If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
                                RemoteCred.EndImpersonation()
                            End If
                            GroupBoxPCtoRestoreTo.Enabled = True
                            ModeToolStripMenuItem.Enabled = True
                            GroupBoxSelectPC.Enabled = True
                            Exit Sub
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any exception while probing the share or the profile folders aborts the restore
            ' before any copying starts.
            MsgBox("Account check of the User Profile '" & TextBoxCU.Text & "' failed on the Target PC. Error: " & ex.Message)
            ButtonListUsers.Enabled = True
            ButtonStartBackup.Enabled = True
            If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
                RemoteCred.EndImpersonation()
            End If
            GroupBoxPCtoRestoreTo.Enabled = True
            ModeToolStripMenuItem.Enabled = True
            GroupBoxSelectPC.Enabled = True
            Exit Sub
        End Try

        'copy the UPCrunUSMT.exe launcher 
        SourcePath = TextboxUPCToolsFolder.Text.TrimEnd("\") & "\" & "Tools" & "\" & "UPCrunUSMT.exe"
        ' The launcher goes into USMT_v10 in USMT mode and straight into UPCentral in Trans mode.
        ' The worker later starts it from the matching path, so both places must change together.
        If USMTToolStripMenuItem.Checked = True Then
            DestPath = "\\" & ComboBoxPcToRestoreTo.Text.TrimEnd("\") & "\c$\programdata\UPCentral\USMT_v10\UPCrunUSMT.exe"
        ElseIf TransToolStripMenuItem.Checked = True Then
            DestPath = "\\" & ComboBoxPcToRestoreTo.Text.TrimEnd("\") & "\c$\programdata\UPCentral\UPCrunUSMT.exe"
        End If
        Try
            ' Overwrites any launcher already on the target. This is the first write to the
            ' target's c$ share, so a failure here is reported as missing share access or a PC
            ' that is switched off.
            My.Computer.FileSystem.CopyFile(SourcePath, DestPath, True)
        Catch ex As Exception
            ButtonListUsers.ForeColor = Color.Red
            MsgBox("The user '" & TextBoxUsername.Text & "' does not have file share access to the remote PC '\\" & ComboBoxPcToRestoreTo.Text & "\c$'." & vbCrLf &
                   "Or the PC is not turned on " & vbCrLf &
                   " Error: " & ex.Message)
            ButtonListUsers.Enabled = True
            ButtonStartBackup.Enabled = True
            If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
                RemoteCred.EndImpersonation()
            End If
            GroupBoxPCtoRestoreTo.Enabled = True
            ModeToolStripMenuItem.Enabled = True
            GroupBoxSelectPC.Enabled = True
            Exit Sub
        End Try

        'copy USMT if selected

        If USMTToolStripMenuItem.Checked = True Then
            SourcePath = TextboxUPCToolsFolder.Text.TrimEnd("\") & "\" & "USMT_x64_v10" & "\"
            DestPath = "\\" & ComboBoxPcToRestoreTo.Text.TrimEnd("\") & "\c$\programdata\UPCentral\USMT_v10\"
            Try
                ' if the target PC has no SysWOW64 folder (x86 OS) then use the USMT_x86 folder
                If My.Computer.FileSystem.DirectoryExists("\\" & ComboBoxPcToRestoreTo.Text.TrimEnd("\") & "\c$\Windows\SysWOW64") = False Then
                    SourcePath = TextboxUPCToolsFolder.Text.TrimEnd("\") & "\" & "USMT_x86_v10" & "\"
                End If

                ' CopyDirectory with overwrite merges into an existing USMT_v10 folder and
                ' replaces files of the same name. USMTRun.cmd is deleted first because the
                ' WriteAllText calls below append, and old content would otherwise remain.
                My.Computer.FileSystem.CopyDirectory(SourcePath, DestPath, True)
                If My.Computer.FileSystem.FileExists(DestPath & "USMTRun.cmd") = True Then
                    My.Computer.FileSystem.DeleteFile(DestPath & "USMTRun.cmd")
                End If
                ' The script moves to the root of the current drive, changes into
                ' programdata\UPCentral\USMT_v10, then starts USMTcommandline minimized. The first
                ' write ends with a line break, so the two appends form two separate script lines.
                My.Computer.FileSystem.WriteAllText(DestPath & "USMTRun.cmd", "cd\" & " & " & "cd " & Quote & "programdata\UPCentral\USMT_v10\" & Quote & vbCrLf, True, System.Text.Encoding.Default)
                My.Computer.FileSystem.WriteAllText(DestPath & "USMTRun.cmd", "start /min " & USMTcommandline, True, System.Text.Encoding.Default)
            Catch ex As Exception
                MsgBox("Error occurred copying the folder " & " '" & SourcePath & "' to '" & DestPath & "' Error: " & ex.Message)
                ButtonListUsers.Enabled = True
                ButtonStartBackup.Enabled = True
                If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
                    RemoteCred.EndImpersonation()
                End If
                GroupBoxPCtoRestoreTo.Enabled = True
                ModeToolStripMenuItem.Enabled = True
                GroupBoxSelectPC.Enabled = True
                Exit Sub
            End Try
        ElseIf TransToolStripMenuItem.Checked = True Then
            ' In Trans mode the MigrationManager folder comes from the store rather than the tools
            ' folder, which is why its two files were checked at the start.
            SourcePath = TextBoxUPCStoreFolder.Text.TrimEnd("\") & "\" & "MigrationManager" & "\"
            DestPath = "\\" & ComboBoxPcToRestoreTo.Text.TrimEnd("\") & "\c$\programdata\UPCentral\MigrationManager\"
            Try
                ' CopyDirFailedMsg is set before each step, so the catch message names the step that
                ' failed.
                CopyDirFailedMsg = "Error occurred copying the folder " & "'" & SourcePath & "' to '" & DestPath & "' Error: "
                'Copy the Tranxition MigrationManager from the UPC Store
                My.Computer.FileSystem.CopyDirectory(SourcePath, DestPath, True)
                'Create the USMTRun.cmd on the remote PC (c:\programdata\upcentral)
                DestPath = "\\" & ComboBoxPcToRestoreTo.Text.TrimEnd("\") & "\c$\programdata\UPCentral\"
                CopyDirFailedMsg = "Error occurred creating " & " '" & DestPath & "USMTRun.cmd" & "' Error: "
                If My.Computer.FileSystem.FileExists(DestPath & "USMTRun.cmd") = True Then
                    My.Computer.FileSystem.DeleteFile(DestPath & "USMTRun.cmd")
                End If
                ' Uses the same first line as the USMT script, but the working folder is
                ' UPCentral. TranXitionCommandline runs directly rather than through start, so the
                ' ERRORLEVEL line appended next tests its exit code.
                My.Computer.FileSystem.WriteAllText(DestPath & "USMTRun.cmd", "cd\" & " & " & "cd " & Quote & "programdata\UPCentral\" & Quote & vbCrLf, True, System.Text.Encoding.Default)
                My.Computer.FileSystem.WriteAllText(DestPath & "USMTRun.cmd", TranXitionCommandline & vbCrLf, True, System.Text.Encoding.Default)
                ' ERRORLEVEL 1 is true for any exit code of 1 or more. The result file goes to
                ' RestoredFolder in the store, which is why old Success.log and Error.log files are
                ' deleted above.
                My.Computer.FileSystem.WriteAllText(DestPath & "USMTRun.cmd", "IF ERRORLEVEL 1 (@echo %errorlevel% > " & Quote & RestoredFolder & "\Error.log" & Quote & ") else (echo Migration Succeeded > " & Quote & RestoredFolder & "\Success.log" & Quote & ")", True, System.Text.Encoding.Default)
            Catch ex As Exception
                ' Reports the text of whichever step was recorded last in CopyDirFailedMsg, so the
                ' message names the copy or the script creation.
                MsgBox(CopyDirFailedMsg & ex.Message)
                ButtonListUsers.Enabled = True
                ButtonStartBackup.Enabled = True
                GroupBoxPCtoRestoreTo.Enabled = True
                ModeToolStripMenuItem.Enabled = True
                GroupBoxSelectPC.Enabled = True
                If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
                    RemoteCred.EndImpersonation()
                End If
                Exit Sub
            End Try

        End If

        ' Impersonation ends before the worker runs. The psexec launch therefore starts as the
        ' current account and carries the remote credentials on its own command line.
        If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
            RemoteCred.EndImpersonation()
        End If
        LabelWhatIsRunning.Text = "Starting restore on '" & ComboBoxPcToRestoreTo.Text & "' .."
        ' Refresh repaints the form now, so the new status text shows before the following steps.
        LoadProgressBar()
        Me.Refresh()
        If TransToolStripMenuItem.Checked = True Then
            'Set the restorepath to the remote computer here so that it can be entered into the lock file
            Try
                Dim RestorePath As String
                Dim RestorePathFile As String
                RestorePath = TextBoxUPCStoreFolder.Text.TrimEnd("\") & "\" & "UPC-" & ComboBoxBackedUpPCs.Text & "\" & ComboBoxBackupSet.Text & "\" & ComboBoxBackedUpPCs.Text & "_Ext"
                RestorePathFile = "c:\programdata\UPCentral\restoredfrom\" & ComboBoxPcToRestoreTo.Text.ToUpper & ".txt"
                If My.Computer.FileSystem.FileExists(RestorePathFile) = True Then
                    My.Computer.FileSystem.DeleteFile(RestorePathFile)
                End If
                My.Computer.FileSystem.WriteAllText(RestorePathFile, RestorePath, True, System.Text.Encoding.Default)
            Catch ex As Exception

            End Try
        End If

        ' TimerWaitCount is reset before the timer starts, so the timeout counts only this run;
        ' both the tick handler and the worker read it.
        TimerWaitCount = 0
        TimerWaitForStartRestore.Start()

        'start the imapersonated process
        BackgroundWorkerRestore.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Process.Start returns once the local process is created; the worker neither waits for it nor
    ''' reads its exit code. Reaching the records below means only that the launch was issued.
    ''' </summary>
    Private Sub BackgroundWorkerRestore_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorkerRestore.DoWork
        ' The work below reads and changes the form's controls and timers and shows messages, so
        ' it runs on the form's thread.
        If InvokeRequired Then
            Invoke(Sub() BackgroundWorkerRestore_DoWork(sender, e))
            Exit Sub
        End If
        LoadProgressBar()
        ' RunFile and the launch arguments are rebuilt from the live form controls, so those
        ' controls must still hold the values the click handler checked.
        RunFile = TextboxUPCToolsFolder.Text.TrimEnd("\") & "\" & "Tools" & "\" & "psexec.exe"
        ' One line for Restores.log, holding a year/month/day 24-hour timestamp, the upper-cased
        ' target and "Restore started". It ends with a line break so repeated appends stay one per
        ' line.
        Dim LogText As String = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & ComboBoxPcToRestoreTo.Text.ToUpper & " Restore started " & vbCrLf
        Dim RestoredPath As String = "c:\programdata\UPCentral\restores"
        Dim RestoredFile As String = "c:\programdata\UPCentral\restores\" & ComboBoxPcToRestoreTo.Text.ToUpper & ".txt"
        Dim RestoredText As String = TextBoxUPCStoreFolder.Text.TrimEnd("\") & "\" & "UPC-" & ComboBoxPcToRestoreTo.Text.ToUpper & "\" & dateStr

        ' CancelAsync in the tick handler needs this flag to be true.
        BackgroundWorkerRestore.WorkerSupportsCancellation = True
        Try
            Dim RestoreProcessStartInfo = New ProcessStartInfo
            RestoreProcessStartInfo.UseShellExecute = True
            RestoreProcessStartInfo.FileName = RunFile
            ' The two argument strings differ only in the launcher path, matching where the click
            ' handler copied UPCrunUSMT.exe for each mode.
            If USMTToolStripMenuItem.Checked = True Then
                ' psexec -h runs the launcher with an elevated token, and -e skips loading the
                ' account's profile. The store folder is passed to the launcher as its quoted
                ' argument.
                RestoreProcessStartInfo.Arguments = " \\" & ComboBoxPcToRestoreTo.Text & " -h -e -u " & Quote & Domain & "\" & TextBoxUsername.Text & Quote & " -p " & Quote & TextBoxPassword.Text & Quote & " c:\programdata\UPCentral\USMT_v10\UPCrunUSMT.exe " & Quote & TextBoxUPCStoreFolder.Text.TrimEnd("\") & Quote
            Else
                RestoreProcessStartInfo.Arguments = " \\" & ComboBoxPcToRestoreTo.Text & " -h -e -u " & Quote & Domain & "\" & TextBoxUsername.Text & Quote & " -p " & Quote & TextBoxPassword.Text & Quote & " c:\programdata\UPCentral\UPCrunUSMT.exe " & Quote & TextBoxUPCStoreFolder.Text.TrimEnd("\") & Quote
            End If
            RestoreProcessStartInfo.WorkingDirectory = ""
            RestoreProcessStartInfo.WindowStyle = ProcessWindowStyle.Hidden
            Process.Start(RestoreProcessStartInfo)

        Catch ex As Exception
            ' If the local process fails to start, the UI is unlocked and the timeout timer
            ' stopped; impersonation has already ended in the click handler.
            UnloadProgressBar()
            MsgBox("Running UPCrunUSMT.exe failed: " & ex.Message)
            GroupBoxPCtoRestoreTo.Enabled = True
            ModeToolStripMenuItem.Enabled = True
            GroupBoxSelectPC.Enabled = True
            TimerWaitForStartRestore.Stop()
            Exit Sub
        End Try

        ' A count above 15 means the tick handler has already timed out and reset the UI. In that
        ' case the records and the start message are skipped, while the shared reset after the If
        ' still runs.
        If TimerWaitCount <= 15 Then

            ' Each target is listed once in ListBoxRestores. Entries carry a trailing space, so
            ' the Contains check must build the same text.
            If Not ListBoxRestores.Items.Contains(ComboBoxPcToRestoreTo.Text.ToUpper & " ") Then
                ListBoxRestores.Items.Add(ComboBoxPcToRestoreTo.Text.ToUpper & " ")
            End If

            Try
                ' The marker is deleted and rewritten in append mode so it holds only this run's
                ' path, while Restores.log keeps growing by one line per run. Failures of either
                ' write are ignored.
                If My.Computer.FileSystem.FileExists(RestoredFile) = True Then
                    My.Computer.FileSystem.DeleteFile(RestoredFile)
                End If
                If My.Computer.FileSystem.DirectoryExists(RestoredPath) = False Then
                    My.Computer.FileSystem.CreateDirectory(RestoredPath)
                End If
                My.Computer.FileSystem.WriteAllText(RestoredFile, RestoredText, True, System.Text.Encoding.Default)
                My.Computer.FileSystem.WriteAllText(MigrationsLogFolder & "\Restores.log", LogText, True, System.Text.Encoding.Default)
            Catch ex As Exception
            End Try

            ' Stopping the timer here keeps a timeout from firing after the launch has already
            ' gone through.
            TimerWaitForStartRestore.Stop()
            If TransToolStripMenuItem.Checked = True Then
                MsgBox("Injection of users to '" & ComboBoxPcToRestoreTo.Text & "' has been started.")
            Else
                MsgBox("Restore of users to '" & ComboBoxPcToRestoreTo.Text & "' has been started.")
            End If
        End If
        UnloadProgressBar()
        GroupBoxPCtoRestoreTo.Enabled = True
        ModeToolStripMenuItem.Enabled = True
        ' Clearing the target ends this run's selection, so a target must be picked again before
        ' the next restore.
        ComboBoxPcToRestoreTo.Text = ""
        GroupBoxSelectPC.Enabled = True
        TimerWaitForStartRestore.Stop()
    End Sub

    ''' <summary>
    ''' Counts ticks from the reset done in the click handler and gives up when the count reaches
    ''' 16. The real wait depends on the timer's interval.
    ''' </summary>
    Private Sub TimerWaitForStartRestore_Tick(sender As Object, e As EventArgs) Handles TimerWaitForStartRestore.Tick
        TimerWaitCount += 1
        If TimerWaitCount > 15 Then
            TimerWaitForStartRestore.Stop()
            If BackgroundWorkerRestore.IsBusy = True Then
                BackgroundWorkerRestore.CancelAsync()
            End If
            ' Kills every local process named psexec, not only the one this run launched.
            For Each Proc As Process In Process.GetProcessesByName("psexec")
                Proc.Kill()
            Next
            If TransToolStripMenuItem.Checked = True Then
                MsgBox("Starting Injection did not succeed within 30 seconds." & vbCrLf & vbCrLf & "Background process was canceled", MsgBoxStyle.OkOnly, "Injection start timed out")
            Else
                MsgBox("Starting Restore did not succeed within 30 seconds." & vbCrLf & vbCrLf & "Background process was canceled", MsgBoxStyle.OkOnly, "Restore start timed out")
            End If
            UnloadProgressBar()
            GroupBoxPCtoRestoreTo.Enabled = True
            ModeToolStripMenuItem.Enabled = True
            GroupBoxSelectPC.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' With RadioButtonBackup checked and a PC chosen, it hides ButtonSelectedUserDefaults and
    ''' calls ListUsersToBackup. With RadioButtonRestore checked, it only checks that a backed-up PC
    ''' and a backup set are chosen.
    ''' </summary>
    Private Sub ButtonListUsers_Click(sender As Object, e As EventArgs) Handles ButtonListUsers.Click
        If TextBoxUsername.Text = "" Or TextBoxPassword.Text = "" Then
            MsgBox("Please reenter 'Remote credentials'")
            GroupBoxRemoteCon.Enabled = True
            Exit Sub
        End If
        If RadioButtonBackup.Checked = True Then
            If ComboBoxPCs.Text = "" Then
                MsgBox("Please select a PC..")
                Exit Sub
            Else
                ButtonSelectedUserDefaults.Visible = False
                ListUsersToBackup()
            End If
        ElseIf RadioButtonRestore.Checked = True Then
            If ComboBoxBackedUpPCs.Text = "" Then
                MsgBox("Please select a PC..")
                Exit Sub
            ElseIf ComboBoxBackupSet.Text = "" Or ComboBoxBackupSet.Text = "Select Backup set" Then
                MsgBox("Please select a backup set..")
                Exit Sub
            End If
        End If

    End Sub

    ''' <summary>
    ''' Pings the chosen backup source PC with a 2000 ms timeout and tries a second time before
    ''' reporting no answer. A reply turns the button green; the colour is not reset when the ping
    ''' fails. An exception, such as a name that does not resolve, gets its own message.
    ''' </summary>
    Private Sub ButtonCheckBackupPCavailability_Click(sender As Object, e As EventArgs) Handles ButtonCheckBackupPCavailability.Click
        If TextBoxUsername.Text = "" Or TextBoxPassword.Text = "" Then
            MsgBox("Please reenter 'Remote credentials'")
            GroupBoxRemoteCon.Enabled = True
            Exit Sub
        End If
        If ComboBoxPCs.Text = "" Then
            MsgBox("Please select a PC..")
            Exit Sub
        End If
        Try
            If My.Computer.Network.Ping(ComboBoxPCs.Text, 2000) = True Then
                ButtonCheckBackupPCavailability.ForeColor = Color.Green
            ElseIf My.Computer.Network.Ping(ComboBoxPCs.Text, 2000) = True Then
                ButtonCheckBackupPCavailability.ForeColor = Color.Green
            Else
                MsgBox("The PC '" & ComboBoxPCs.Text & "' Does not answer a ping request", MsgBoxStyle.OkOnly, "PC not ready")
            End If
        Catch ex As Exception
            MsgBox("The PC '" & ComboBoxPCs.Text & "' failed a ping request", MsgBoxStyle.OkOnly, "PC not ready")
        End Try
    End Sub

End Class
