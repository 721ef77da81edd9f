' Starts a backup or extraction on a remote PC and browses the backup sets in the network store.
' To start one, the worker launches psexec to run UPCrunUSMT.exe remotely, while a timer counts
' ticks and abandons the attempt after the sixteenth; both read TimerWaitCount to decide whether
' the start is reported as a success. To browse, the code scans the store for "UPC-" folders and
' fills the PC list. Choosing a PC then fills the backup-set list, and choosing a set loads its
' users and XML choices. Either way, the USMT or Trans menu item decides which marker file marks a
' folder as a backup.
Imports System.IO
Imports System.Threading
Imports System.Security.Permissions
Imports System.Reflection
Imports System.Text

Partial Public Class UPCmain
    Inherits System.Windows.Forms.Form


    Private Sub BackgroundWorkerStartBackup_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorkerStartBackup.DoWork
        ' The work below reads and changes the form's controls and timers and shows messages, so
        ' it runs on the form's thread.
        If InvokeRequired Then
            ' Invoke is synchronous, so the worker thread waits here until the form's thread has
            ' run the whole method; the Exit Sub stops the worker thread from then running the
            ' body a second time.
            Invoke(Sub() BackgroundWorkerStartBackup_DoWork(sender, e))
            Exit Sub
        End If

        RunFile = TextboxUPCToolsFolder.Text.TrimEnd("\") & "\Tools\psexec.exe"
        ' The timer's CancelAsync call throws unless this is True, so it is set on every run
        ' before the timeout can fire.
        BackgroundWorkerStartBackup.WorkerSupportsCancellation = True

        'Log file
        Dim ToLogFile As String = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & ComboBoxPCs.Text.ToUpper & " Backup started " & vbCrLf
        Dim logFoldBckp As String = "c:\programdata\UPCentral\backups"
        Dim logFileBckp As String = "c:\programdata\UPCentral\backups\" & ComboBoxPCs.Text.ToUpper & ".txt"
        ' This is the text written to the per-PC log, for example a store of "\\srv\store\" and PC
        ' "pc01" give "\\srv\store\UPC-PC01\" followed by dateStr.
        Dim ToLogFileBckp As String = TextBoxUPCStoreFolder.Text.TrimEnd("\") & "\UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr

        'Run UPCrunUSMT.exe via psexec.exe
        Try
            Dim ProcessStartInfo As New ProcessStartInfo()

            ProcessStartInfo.UseShellExecute = True
            ProcessStartInfo.FileName = RunFile
            If USMTToolStripMenuItem.Checked Then
                ' psexec runs UPCrunUSMT.exe on the remote PC with an elevated token (-h) and
                ' without loading the account's profile (-e). The store folder is the only
                ' argument that UPCrunUSMT.exe receives, quoted and without a trailing backslash
                ' that would escape the closing quote. The USMT menu selects the copy under
                ' USMT_v10.
                ProcessStartInfo.Arguments = " \\" & ComboBoxPCs.Text & " -h -e -u " & Quote & Domain & "\" & TextBoxUsername.Text & Quote & " -p " & Quote & TextBoxPassword.Text & Quote & " c:\programdata\UPCentral\USMT_v10\UPCrunUSMT.exe " & Quote & TextBoxUPCStoreFolder.Text.TrimEnd("\") & Quote
            Else
                ' Same command as above, but runs the copy directly under
                ' c:\programdata\UPCentral.
                ProcessStartInfo.Arguments = " \\" & ComboBoxPCs.Text & " -h -e -u " & Quote & Domain & "\" & TextBoxUsername.Text & Quote & " -p " & Quote & TextBoxPassword.Text & Quote & " c:\programdata\UPCentral\UPCrunUSMT.exe " & Quote & TextBoxUPCStoreFolder.Text.TrimEnd("\") & Quote
            End If
            ProcessStartInfo.WorkingDirectory = ""
            ProcessStartInfo.WindowStyle = ProcessWindowStyle.Hidden
            ' Process.Start returns once psexec is launched and does not wait for it or for the
            ' remote job, so getting past this line only means psexec started.
            Process.Start(ProcessStartInfo)

        Catch ex As Exception
            ' A launch failure leaves the form as if no backup had been attempted: controls
            ' re-enabled, timer stopped, and no log or list entry written.
            UnloadProgressBar()
            MsgBox("Running UPCrunUSMT.exe failed: " & ex.Message)
            ButtonListUsers.Enabled = True
            ButtonStartBackup.Enabled = True
            ModeToolStripMenuItem.Enabled = True
            GroupBoxSelectPC.Enabled = True
            TimerWaitForStartBackup.Stop()
            Exit Sub

        End Try

        UnloadProgressBar()

        ' The tick handler raises TimerWaitCount past 15 when it gives up and shows its own
        ' timeout message, so in that case the success steps are skipped and only the controls are
        ' reset below.
        If TimerWaitCount <= 15 Then


            ' The PC name is stored upper-cased with a trailing space; the Contains check keeps a
            ' repeated backup of the same PC from adding a second entry.
            If Not (ListBoxBackups.Items.Contains(ComboBoxPCs.Text.ToUpper & " ")) Then
                ListBoxBackups.Items.Add(ComboBoxPCs.Text.ToUpper & " ")
            End If

            'Log the started backup
            Try
                ' Deleting first means the per-PC file holds only the latest store path, even
                ' though WriteAllText below appends.
                If My.Computer.FileSystem.FileExists(logFileBckp) Then
                    My.Computer.FileSystem.DeleteFile(logFileBckp)
                End If

                If My.Computer.FileSystem.DirectoryExists(logFoldBckp) = False Then
                    My.Computer.FileSystem.CreateDirectory(logFoldBckp)
                End If

                My.Computer.FileSystem.WriteAllText(logFileBckp, ToLogFileBckp, True, System.Text.Encoding.Default)
                ' Backups.log, unlike the per-PC file, is appended to and keeps a line for every
                ' started backup; any failure in this logging is ignored so the start is still
                ' reported.
                My.Computer.FileSystem.WriteAllText(MigrationsLogFolder & "\Backups.log", ToLogFile, True, System.Text.Encoding.Default)

            Catch ex As Exception

            End Try
            TimerWaitForStartBackup.Stop()
            If TransToolStripMenuItem.Checked Then
                MsgBox("Extraction of users from'" & ComboBoxPCs.Text & "' has been started.")
            Else
                MsgBox("Backup of users from '" & ComboBoxPCs.Text & "' has been started.")
            End If

        End If

        ' Runs on success and on timeout alike, returning the form to its idle state and clearing
        ' the chosen PC.
        ButtonListUsers.Enabled = True
        ButtonStartBackup.Enabled = True
        ComboBoxPCs.Text = ""
        ModeToolStripMenuItem.Enabled = True
        GroupBoxSelectPC.Enabled = True
        TimerWaitForStartBackup.Stop()
    End Sub

    ''' <summary>
    ''' Each tick adds one to TimerWaitCount; on the sixteenth tick (count 16) the attempt is
    ''' abandoned.
    ''' </summary>
    Private Sub TimerWaitForStartBackup_Tick(sender As Object, e As EventArgs) Handles TimerWaitForStartBackup.Tick
        TimerWaitCount += 1
        If TimerWaitCount > 15 Then
            TimerWaitForStartBackup.Stop()
            If BackgroundWorkerStartBackup.IsBusy = True Then
                BackgroundWorkerStartBackup.CancelAsync()
            End If
            ' Every process named psexec on this machine is killed, not only the one started by
            ' the worker.
            For Each psexecProcess As Process In Process.GetProcessesByName("psexec")
                psexecProcess.Kill()
            Next

            If TransToolStripMenuItem.Checked Then
                MsgBox("Starting extraction did not succeed within 30 seconds." & vbCrLf & vbCrLf & "Background process was canceled", , "Extraction start timed out")
            Else
                MsgBox("Starting backup did not succeed within 30 seconds." & vbCrLf & vbCrLf & "Background process was canceled", , "Backup start timed out")

            End If
            ' TimerWaitCount is left above 15, which is what makes the worker skip its success
            ' steps if it finishes afterwards.
            ButtonListUsers.Enabled = True
            ButtonStartBackup.Enabled = True
            ModeToolStripMenuItem.Enabled = True
            GroupBoxSelectPC.Enabled = True
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Top-level folders of the store whose names start with "UPC-" are passed on for checking, and
    ''' each one that holds a backup set is added to the PC list. Errors listing the store are
    ''' reported and the scan stops.
    ''' </summary>
    Private Sub GetBackupArchives()

        'Get Backupset archives
        Try
            Dim subFolders1() As String = Directory.GetDirectories(TextBoxUPCStoreFolder.Text.TrimEnd(("\")))
            For Each subFolder As String In subFolders1

                Dim compdirInfo As New DirectoryInfo(subFolder)

                If compdirInfo.Name.StartsWith(("UPC-")) = True Then

                    CheckUPCfolderContainsBackup(compdirInfo.Name)

                End If

            Next
        Catch ex As Exception
            MsgBox("Retrieving archived PC's list failed. Please Verify that the Network User Profile Store UNC path is correct and accessible." & vbCrLf & "Error message :" & ex.Message)
        End Try

        ' NumberOfBackups grows only while Trial is True and is not reset here, so it counts
        ' across scans; once it passes 3 the application exits.
        If NumberOfBackups > 3 Then
            MsgBox("The UPC trial has come to an end. " & vbCrLf & "Please purchase UPC to continue.." & vbCrLf & vbCrLf & "UPC will now close", , "UPC Corporate trial")
            Application.Exit()
        End If

    End Sub

    Private Sub CheckUPCfolderContainsBackup(dirInfoName As String)

        Dim BackupPresent As Boolean = False

        Try
            If My.Computer.FileSystem.DirectoryExists(TextBoxUPCStoreFolder.Text.TrimEnd(("\")) & "\" & dirInfoName) = True Then

                Dim subFolders2() As String = Directory.GetDirectories(TextBoxUPCStoreFolder.Text.TrimEnd(("\")) & "\" & dirInfoName)
                For Each subFolder2 As String In subFolders2

                    Dim dirInfo2 As New DirectoryInfo(subFolder2)
                    If USMTToolStripMenuItem.Checked Then
                        If My.Computer.FileSystem.FileExists(TextBoxUPCStoreFolder.Text.TrimEnd(("\")) & "\" & dirInfoName & "\" & dirInfo2.Name & "\usmt\usmt.mig") = True Then

                            BackupPresent = True

                        End If

                    ElseIf TransToolStripMenuItem.Checked Then
                        If My.Computer.FileSystem.FileExists(TextBoxUPCStoreFolder.Text.TrimEnd(("\")) & "\" & dirInfoName & "\" & dirInfo2.Name & "\TranxitionXML.txt") = True Then

                            BackupPresent = True
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' An error partway through the loop still leaves BackupPresent as set by the
            ' subfolders already checked.
            MsgBox("Retrieving archives for '" & dirInfoName & "' failed. Please Verify that the Network User Profile Store UNC path is correct and accessible" & vbCrLf & "Error message :" & ex.Message)
        End Try

        If BackupPresent = True Then

            ' The limit is tested before the count is raised, so in trial mode only the first four
            ' PCs with backups are listed (counts 0 to 3). Substring(4) strips the "UPC-" prefix,
            ' so "UPC-PC01" is listed as "PC01".
            If NumberOfBackups < 4 Then
                ComboBoxBackedUpPCs.Items.Add(dirInfoName.Substring(4))
            End If

            If Trial = True Then
                NumberOfBackups = NumberOfBackups + 1
            End If

        End If

    End Sub

    ''' <summary>
    ''' Lists the subfolders of the chosen PC's store folder that hold the mode's marker file as
    ''' backup sets. The store is read under the entered account when either remote-credential
    ''' option is chosen.
    ''' </summary>
    Private Sub ComboBoxBackedUpPCs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxBackedUpPCs.SelectedIndexChanged

        SetInterFace()
        Dim myImpersonator As New Impersonator(Domain & "\" & TextBoxUsername.Text, TextBoxPassword.Text)

        ' Begin and end use the same radio-button test, so impersonation is only ended when it was
        ' begun; the catch below keeps an exception from skipping the end.
        If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
            myImpersonator.BeginImpersonation()
        End If
        'Get Backupset Archives
        Try
            If My.Computer.FileSystem.DirectoryExists(TextBoxUPCStoreFolder.Text.TrimEnd(("\")) & "\" & "UPC-" & ComboBoxBackedUpPCs.Text) = True Then
                Dim subFolders1() As String = Directory.GetDirectories(TextBoxUPCStoreFolder.Text.TrimEnd(("\")) & "\" & "UPC-" & ComboBoxBackedUpPCs.Text)
                For Each subFolder As String In subFolders1

                    Dim dirInfo As New DirectoryInfo(subFolder)
                    If USMTToolStripMenuItem.Checked Then
                        If My.Computer.FileSystem.FileExists(TextBoxUPCStoreFolder.Text.TrimEnd(("\")) & "\" & "UPC-" & ComboBoxBackedUpPCs.Text & "\" & dirInfo.Name & "\usmt\usmt.mig") = True Then

                            ' A set without success.log still gets listed; the user is only warned
                            ' that it was not verified.
                            If My.Computer.FileSystem.FileExists(TextBoxUPCStoreFolder.Text.TrimEnd(("\")) & "\" & "UPC-" & ComboBoxBackedUpPCs.Text & "\" & dirInfo.Name & "\success.log") = False Then
                                MsgBox("The backup archive '" & TextBoxUPCStoreFolder.Text.TrimEnd(("\")) & "\" & "UPC-" & ComboBoxBackedUpPCs.Text & "\" & dirInfo.Name & "' has not been verified by UPC.")

                            End If

                            ComboBoxBackupSet.Items.Add(dirInfo.Name)

                        End If

                    ElseIf TransToolStripMenuItem.Checked Then

                        If My.Computer.FileSystem.FileExists(TextBoxUPCStoreFolder.Text.TrimEnd(("\")) & "\" & "UPC-" & ComboBoxBackedUpPCs.Text & "\" & dirInfo.Name & "\TranxitionXML.txt") = True Then

                            If My.Computer.FileSystem.FileExists(TextBoxUPCStoreFolder.Text.TrimEnd(("\")) & "\" & "UPC-" & ComboBoxBackedUpPCs.Text & "\" & dirInfo.Name & "\success.log") = False Then
                                MsgBox("The extraction archive '" & TextBoxUPCStoreFolder.Text.TrimEnd(("\")) & "\" & "UPC-" & ComboBoxBackedUpPCs.Text & "\" & dirInfo.Name & "' has not been verified by UPC.")

                            End If

                            ComboBoxBackupSet.Items.Add(dirInfo.Name)

                        End If
                    End If

                Next

            End If
        Catch ex As Exception
            MsgBox("Retrieving archves for '" & ComboBoxBackedUpPCs.Text & "' failed. Please Verify that the Network User Profile Store UNC path is correct and accessible" & vbCrLf & "Error message :" & ex.Message)
        End Try
        If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
            myImpersonator.EndImpersonation()
        End If
    End Sub

    ''' <summary>
    ''' Loads the chosen set's users from USMTuserlist.txt and then, by mode, its XML choices,
    ''' reading the store under impersonation as in the PC list handler.
    ''' </summary>
    Private Sub ComboBoxBackupSet_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxBackupSet.SelectedIndexChanged
        Dim selectedBackup As String = TextBoxUPCStoreFolder.Text.TrimEnd(("\")) & "\" & "UPC-" & ComboBoxBackedUpPCs.Text & "\" & ComboBoxBackupSet.Text & "\USMTuserlist.txt"
        Dim selectedFolder As String = TextBoxUPCStoreFolder.Text.TrimEnd(("\")) & "\" & "UPC-" & ComboBoxBackedUpPCs.Text & "\" & ComboBoxBackupSet.Text
        Dim ULine As String = ""
        Dim myImpersonator As New Impersonator(Domain & "\" & TextBoxUsername.Text, TextBoxPassword.Text)
        OldDomain = ""
        If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
            myImpersonator.BeginImpersonation()
        End If
        Try
            'clean useritem list, build new from userlist.txt
            CheckedListBoxUsers.Items.Clear()

            If My.Computer.FileSystem.FileExists(selectedBackup) Then

                Dim Ureader As New StreamReader(selectedBackup)
                While Ureader.Peek() <> -1
                    ULine = Ureader.ReadLine()
                    CheckedListBoxUsers.Items.Add(ULine)
                    If ULine.Contains("\") Then
                        Dim strUsers() As String = ULine.Split(Convert.ToChar("\"))
                        OldDomain = strUsers(0)
                    End If

                End While
                Ureader.Close()

            Else
                'create USMTuserlist from log when USMTuserlist.txt is missing
                MakeUsersListfromLog(selectedFolder, ComboBoxBackedUpPCs.Text)

            End If
        Catch ex As Exception
            MsgBox("Retrieving the userlist for archive '" & TextBoxUPCStoreFolder.Text.TrimEnd(("\")) & "\" & "UPC-" & ComboBoxBackedUpPCs.Text & "\" & ComboBoxBackupSet.Text & "' failed. Please Verify that the Network User Profile Store UNC path is correct and accessible" & vbCrLf & "Error message :" & ex.Message)
        End Try

        'If no users are found, cancel and exit

        If CheckedListBoxUsers.Items.Count = 0 Then
            ' An empty user list ends the handler here, so impersonation must be ended on this
            ' path as well.
            MsgBox("Retrieving the userlist for archive '" & TextBoxUPCStoreFolder.Text.TrimEnd(("\")) & "\" & "UPC-" & ComboBoxBackedUpPCs.Text & "\" & ComboBoxBackupSet.Text & "' failed. Please Verify that the Network User Profile Store UNC path is correct and accessible")
            If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
                myImpersonator.EndImpersonation()
            End If
            Exit Sub
        End If

        'Get XML files
        If My.Computer.FileSystem.DirectoryExists(selectedFolder) Then


            ' In USMT mode every *.xml file found directly in the set folder is listed and checked
            ' by default.
            If USMTToolStripMenuItem.Checked Then

                Try
                    CheckedListBoxRestoreXML.Items.Clear()

                    For Each foundFile As System.IO.FileInfo In My.Computer.FileSystem.GetDirectoryInfo(selectedFolder & "\").GetFiles("*.xml")

                        CheckedListBoxRestoreXML.Items.Add(foundFile.Name)

                    Next

                    For Z As Integer = 0 To CheckedListBoxRestoreXML.Items.Count - 1
                        CheckedListBoxRestoreXML.SetItemChecked(Z, True)
                    Next
                Catch ex As Exception
                    MsgBox("XML files not found at store location: '" & vbCrLf & selectedFolder & "\" & "'")
                End Try

            ElseIf TransToolStripMenuItem.Checked Then

                Dim UsedTranXitionXML As String

                Try
                    ' TranxitionXML.txt holds the name of the config file used for the extraction;
                    ' it is looked for in the store's MigrationManager folder.
                    UsedTranXitionXML = My.Computer.FileSystem.ReadAllText(selectedFolder & "\" & "TranxitionXML.txt").Trim
                    If My.Computer.FileSystem.FileExists(TextBoxUPCStoreFolder.Text.TrimEnd(("\")) & "\" & "MigrationManager" & "\" & UsedTranXitionXML) Then
                        ' FindStringExact returns -1 when the combo has no item of that exact
                        ' name, which leaves nothing selected.
                        ComboBoxTranxitionXMLs.SelectedIndex = ComboBoxTranxitionXMLs.FindStringExact(UsedTranXitionXML)
                    Else
                        MsgBox(UsedTranXitionXML & ", used for this extraction, is missing!!" & vbCrLf & vbCrLf & "Please replace it in the folder:" & vbCrLf & TextBoxUPCStoreFolder.Text.TrimEnd(("\")) & "\" & "MigrationManager" & "\", , "config XML file missing!")

                    End If
                Catch ex As Exception
                    ' If reading TranxitionXML.txt failed, UsedTranXitionXML is still Nothing and
                    ' the message shows no file name.
                    MsgBox("Error setting " & UsedTranXitionXML & vbCrLf & "as default xml. Check if present at: " & vbCrLf & TextBoxUPCStoreFolder.Text.TrimEnd(("\")) & "\" & "MigrationManager" & "\'")

                End Try

            End If

        End If
        If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
            myImpersonator.EndImpersonation()
        End If

    End Sub


    Private Sub CheckedListBoxRestoreXML_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CheckedListBoxRestoreXML.SelectedIndexChanged

        ' The command line is only rebuilt once WindowsVer has been set, which stops changes to
        ' the XML list from rebuilding it any earlier.
        If WindowsVer <> "" Then
            BuildUSMTCommandLine()
        End If

    End Sub

End Class
