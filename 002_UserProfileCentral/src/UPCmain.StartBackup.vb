' Prepares and launches a remote profile backup of the PC named in ComboBoxPCs when
' ButtonStartBackup is clicked. The handler checks the credentials, whether the PC answers a ping
' and whether the store can be written to. It then builds the dated store folder, writes the user
' and XML selection files there, copies the tools into the remote PC's c$ admin share and
' generates a USMTRun.cmd script beside them. Finally it hands off to TimerWaitForStartBackup and
' BackgroundWorkerStartBackup. It shares form-level state with other code, including dateStr,
' Quote, SourcePath, DestPath and the command-line fields. After the controls are disabled, every
' failure shows a message, re-enables those controls and ends impersonation if it was begun, then
' exits.
Imports System.ComponentModel
Imports System.IO

Partial Public Class UPCmain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Steps run strictly in order, because later steps depend on earlier ones: the generated
    ''' script and selection files point into the date folder created first, and the XML copy reads
    ''' the tool folder chosen during the tool copy.
    ''' </summary>
    Private Sub ButtonStartBackup_Click(sender As Object, e As EventArgs) Handles ButtonStartBackup.Click
        Dim CopyDirFailedMsg As String = ""
        Dim DestFolder As String
        Dim SourceFolder As String
        Dim net_Use_Disk2vhd As String
        Dim Disk2vhd_run As String
        ' Check user input
        If TextBoxUsername.Text = "" Or TextBoxPassword.Text = "" Then
            MsgBox("Please reenter 'Remote credentials'")
            GroupBoxRemoteCon.Enabled = True
            Exit Sub
        End If
        ' All three marker paths sit in the dated store folder. For example, store text
        ' "X:\Store\" and PC "pc01" give X:\Store\UPC-PC01\<dateStr>\USMTuserlist.txt. TrimEnd
        ' drops the trailing backslash so only one separator is inserted. VHDfinished is the file
        ' the script's last line writes to.
        Dim UsersListFile As String = TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr & "\USMTuserlist.txt"
        Dim TranXitionXMLStartupFile As String = TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr & "\TranxitionXML.txt"
        Dim VHDfinished As String = TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr & "\VHDended.log"
        ' Disable buttons
        ButtonListUsers.Enabled = False
        ' These four controls stay disabled on success; each early exit below re-enables exactly
        ' the same four.
        ButtonStartBackup.Enabled = False
        ModeToolStripMenuItem.Enabled = False
        GroupBoxSelectPC.Enabled = False
        ' Start monitor timer
        If Not TimerMonitorRunning.Enabled Then
            ' The monitor timer is started only if it is not already running, so a second start
            ' does not disturb it.
            TimerMonitorRunning.Start()
        End If


        ' Check Ping
        Try
            ' The PC gets two pings with a 2000 ms timeout each and is rejected only if both fail,
            ' so one lost reply is tolerated.
            If Not My.Computer.Network.Ping(ComboBoxPCs.Text, 2000) Then
                If Not My.Computer.Network.Ping(ComboBoxPCs.Text, 2000) Then
                    MsgBox("The PC '" & ComboBoxPCs.Text & "' Does not answer a ping request", MsgBoxStyle.OkOnly, "PC not ready")
                    ButtonListUsers.Enabled = True
                    ButtonStartBackup.Enabled = True
                    ModeToolStripMenuItem.Enabled = True
                    GroupBoxSelectPC.Enabled = True
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            ' Any exception thrown by Ping is handled like a missing answer. No impersonation has
            ' begun yet, so there is nothing to end here.
            MsgBox("The PC '" & ComboBoxPCs.Text & "' failed a ping request", MsgBoxStyle.OkOnly, "PC not ready")
            ButtonListUsers.Enabled = True
            ButtonStartBackup.Enabled = True
            ModeToolStripMenuItem.Enabled = True
            GroupBoxSelectPC.Enabled = True
            Exit Sub
        End Try


        ' Check access
        Dim Impersonator As New Impersonator(Domain & "\" & TextBoxUsername.Text, TextBoxPassword.Text)
        ' Impersonation is used only for credential options 2 and 3. Every later exit repeats this
        ' exact condition before calling EndImpersonation, so a change to the options must be made
        ' at every one of those places.
        If RadioRemoteCred2.Checked Or RadioRemoteCred3.Checked Then Impersonator.BeginImpersonation()

        ' The write-access check runs after BeginImpersonation, so with options 2 or 3 it runs
        ' inside the impersonated section.
        If Not GetFolderAccess(TextBoxUPCStoreFolder.Text.TrimEnd("\"c)) Then
            MsgBox("The user '" & TextBoxUsername.Text & "' does not have write access to the 'Network User Profile Store root Folder', or the path is wrong")
            If RadioRemoteCred2.Checked Or RadioRemoteCred3.Checked Then Impersonator.EndImpersonation()
            ButtonListUsers.Enabled = True
            ButtonStartBackup.Enabled = True
            ModeToolStripMenuItem.Enabled = True
            GroupBoxSelectPC.Enabled = True
            Exit Sub
        End If

        ' Transition mode selected?
        If TransToolStripMenuItem.Checked Then
            Try
                ' Transition mode needs both MigrationManager.exe and Configuration.xml in a
                ' MigrationManager folder directly under the store root, because that folder is
                ' later copied whole to the remote PC.
                If Not My.Computer.FileSystem.FileExists(TextBoxUPCStoreFolder.Text & "\MigrationManager\MigrationManager.exe") Then
                    MsgBox("To utilize Tranxition Migration Manager, please copy" & vbNewLine _
                        & "the complete Tranxition C:\MigrationManager install folder," & vbNewLine _
                        & "from a valid perpetually licensed installation," & vbNewLine _
                        & "over to the selected Network storage location:" & vbNewLine & vbNewLine _
                        & TextBoxUPCStoreFolder.Text & "\", MsgBoxStyle.Critical, "Tranxition MigrationManager missing")
                    ButtonListUsers.Enabled = True
                    ButtonStartBackup.Enabled = True
                    ModeToolStripMenuItem.Enabled = True
                    GroupBoxSelectPC.Enabled = True
                    If RadioRemoteCred2.Checked Or RadioRemoteCred3.Checked Then Impersonator.EndImpersonation()
                    Exit Sub
                End If
                If Not My.Computer.FileSystem.FileExists(TextBoxUPCStoreFolder.Text & "\MigrationManager\Configuration.xml") Then
                    MsgBox(TextBoxUPCStoreFolder.Text & "\MigrationManager\Configuration.xml not found")
                    ButtonListUsers.Enabled = True
                    ButtonStartBackup.Enabled = True
                    ModeToolStripMenuItem.Enabled = True
                    GroupBoxSelectPC.Enabled = True
                    If RadioRemoteCred2.Checked Or RadioRemoteCred3.Checked Then Impersonator.EndImpersonation()
                    Exit Sub

                End If
            Catch ex As Exception
                ' Any exception from these existence checks is reported as a problem with the
                ' storage path.
                MsgBox("Please add a valid network UNC storagepath. Error: " & ex.Message)
                If RadioRemoteCred2.Checked Or RadioRemoteCred3.Checked Then Impersonator.EndImpersonation()
                ButtonListUsers.Enabled = True
                ButtonStartBackup.Enabled = True
                ModeToolStripMenuItem.Enabled = True
                GroupBoxSelectPC.Enabled = True
                Exit Sub
            End Try
        End If

        ' Check storage location
        Try
            ' The target is <store>\UPC-<PC in upper case>\<dateStr>. For a PC with no folder yet,
            ' both levels are created here.
            If Not My.Computer.FileSystem.DirectoryExists(TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper) Then
                ' New storage
                My.Computer.FileSystem.CreateDirectory(TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper)
                If Not My.Computer.FileSystem.DirectoryExists(TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr) Then
                    My.Computer.FileSystem.CreateDirectory(TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr)
                End If
            Else
                ' Existing storage
                If Not My.Computer.FileSystem.DirectoryExists(TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr) Then
                    ' The PC folder exists but today's date folder does not, so only the date
                    ' folder is created.
                    My.Computer.FileSystem.CreateDirectory(TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr)
                Else
                    ' A date folder counts as already holding a backup if it contains
                    ' USMT\USMT.mig or a <PC>_Ext folder. A date folder with neither is reused as
                    ' it is, and its other contents are left in place.
                    If My.Computer.FileSystem.FileExists(TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr & "\USMT\USMT.mig") _
                    Or My.Computer.FileSystem.DirectoryExists(TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr & "\" & ComboBoxPCs.Text.TrimEnd() & "_Ext") Then
                        If MessageBox.Show("Backup from today Is already present. Continue?", "Backup overwrite", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                            ' Answering Yes wipes the whole date folder, including any image and
                            ' logs. It is recreated just below.
                            My.Computer.FileSystem.DeleteDirectory(TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr, FileIO.DeleteDirectoryOption.DeleteAllContents)
                        Else
                            ' Only the wording of the message depends on the mode; both cases
                            ' cancel in the same way.
                            If TransToolStripMenuItem.Checked Then
                                MsgBox("Extraction from '" & ComboBoxPCs.Text.ToUpper & "' is canceled.")
                            Else
                                MsgBox("Backup from '" & ComboBoxPCs.Text.ToUpper & "' is canceled.")
                            End If
                            ButtonListUsers.Enabled = True
                            ButtonStartBackup.Enabled = True
                            ModeToolStripMenuItem.Enabled = True
                            GroupBoxSelectPC.Enabled = True
                            If RadioRemoteCred2.Checked Or RadioRemoteCred3.Checked Then Impersonator.EndImpersonation()
                            Exit Sub
                        End If
                        ' Recreates the date folder removed above so the later writes have a
                        ' target.
                        If Not My.Computer.FileSystem.DirectoryExists(TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr) Then
                            My.Computer.FileSystem.CreateDirectory(TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr)
                        End If
                    End If
                End If
            End If
            ' Status files and the restored folder from an earlier run in a reused date folder are
            ' removed, so this run starts without them.
            If My.Computer.FileSystem.FileExists(TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr & "\Progress.log") Then
                My.Computer.FileSystem.DeleteFile(TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr & "\Progress.log")
            End If
            If My.Computer.FileSystem.FileExists(TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr & "\Success.log") Then
                My.Computer.FileSystem.DeleteFile(TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr & "\Success.log")
            End If
            If My.Computer.FileSystem.DirectoryExists(TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr & "\restored") Then
                My.Computer.FileSystem.DeleteDirectory(TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr & "\restored", FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If
        Catch ex As Exception
            ' Covers any create or delete failure above, such as files held open in the store
            ' folder.
            MsgBox("Error handling the storage folder '" & TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr & "'" & vbNewLine & vbNewLine & "Check if folder or files are in use" & ex.Message)
            ButtonListUsers.Enabled = True
            ButtonStartBackup.Enabled = True
            ModeToolStripMenuItem.Enabled = True
            GroupBoxSelectPC.Enabled = True
            If RadioRemoteCred2.Checked Or RadioRemoteCred3.Checked Then Impersonator.EndImpersonation()
            Exit Sub
        End Try
        ' Remove old Users list file
        Try
            ' Both selection files are deleted first because the user list below is written in
            ' append mode. Without this, names from an earlier run would remain in the file.
            If My.Computer.FileSystem.FileExists(UsersListFile) Then
                My.Computer.FileSystem.DeleteFile(UsersListFile)
            End If
            If My.Computer.FileSystem.FileExists(TranXitionXMLStartupFile) Then
                My.Computer.FileSystem.DeleteFile(TranXitionXMLStartupFile)
            End If
        Catch ex As Exception
            MsgBox("Error occurred deleting the file '" & UsersListFile & "'")
            ButtonListUsers.Enabled = True
            ButtonStartBackup.Enabled = True
            ModeToolStripMenuItem.Enabled = True
            GroupBoxSelectPC.Enabled = True
            If RadioRemoteCred2.Checked Or RadioRemoteCred3.Checked Then Impersonator.EndImpersonation()
            Exit Sub
        End Try

        ' Get Users list
        Try
            ' When the first list entry is the "/AllUsers" placeholder, no user list file is
            ' written for this run. If the list box is empty, Item(0) throws and control lands in
            ' the catch below.
            If Not CStr(CheckedListBoxUsers.Items.Item(0)) = "/AllUsers" Then
                For Each item In CheckedListBoxUsers.CheckedItems
                    ' Appends one line per checked user. The encoding is the system default code
                    ' page.
                    My.Computer.FileSystem.WriteAllText(UsersListFile, item.ToString & vbNewLine, True, System.Text.Encoding.Default)
                Next
            End If
            If TransToolStripMenuItem.Checked Then
                ' This file is overwritten (append is False) with the selected XML name. If
                ' nothing is selected, the concatenation yields only a newline.
                My.Computer.FileSystem.WriteAllText(TranXitionXMLStartupFile, ComboBoxTranxitionXMLs.SelectedItem & vbNewLine, False, System.Text.Encoding.Default)
            End If
        Catch ex As Exception
            MsgBox("Error occurred creating the file '" & UsersListFile & "' Error: " & ex.Message)
            ButtonListUsers.Enabled = True
            ButtonStartBackup.Enabled = True
            ModeToolStripMenuItem.Enabled = True
            GroupBoxSelectPC.Enabled = True
            If RadioRemoteCred2.Checked Or RadioRemoteCred3.Checked Then Impersonator.EndImpersonation()
            Exit Sub
        End Try
        ' Copy USMT / TranXition files
        If USMTToolStripMenuItem.Checked Then
            'USMT backup
            SourcePath = TextboxUPCToolsFolder.Text.TrimEnd("\"c) & "\USMT_x64_v10\"
            ' Tools go into the remote c$ admin share. The script later moves into the same folder
            ' using its local path, programdata\UPCentral\USMT_v10.
            DestPath = "\\" & ComboBoxPCs.Text.TrimEnd("\"c) & "\c$\programdata\UPCentral\USMT_v10\"
            ' The script maps T: on the remote PC to the store share. The image then goes to T:\ +
            ' UPCstoreBaseFolder + UPC-<PC>\<dateStr>\C_VHDbackup.vhd, so no separator is inserted
            ' after UPCstoreBaseFolder. For example, "Backups\" gives
            ' T:\Backups\UPC-PC01\<dateStr>\C_VHDbackup.vhd.
            net_Use_Disk2vhd = "Net use T: " & Quote & UPCstoreShare & Quote
            Disk2vhd_run = "disk2vhd64 -accepteula s: c: -h " & Quote & "T:\" & UPCstoreBaseFolder & "UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr & "\C_VHDbackup.vhd" & Quote
            Try
                ' CopyDirFailedMsg is reset before each stage so the single catch reports the step
                ' that failed.
                CopyDirFailedMsg = "Error occurred copying the folder '" & SourcePath & "' to '" & DestPath & "' Error: "
                ' A remote Windows folder without SysWOW64 is taken as 32-bit, so the x86 tool set
                ' is copied. The choice stays in SourcePath, which the XML copy below reads again.
                If Not My.Computer.FileSystem.DirectoryExists("\\" & ComboBoxPCs.Text.TrimEnd("\"c) & "\c$\Windows\SysWOW64") Then
                    SourcePath = TextboxUPCToolsFolder.Text.TrimEnd("\"c) & "\USMT_x86_v10\"
                End If

                ' Overwrite is True, so files left on the PC from an earlier run are replaced.
                My.Computer.FileSystem.CopyDirectory(SourcePath, DestPath, True)

                CopyDirFailedMsg = "Error occurred creating  '" & DestPath & "USMTRun.cmd' Error: "
                ' Deleting first and then appending line by line builds a fresh script each run.
                If My.Computer.FileSystem.FileExists(DestPath & "USMTRun.cmd") Then My.Computer.FileSystem.DeleteFile(DestPath & "USMTRun.cmd")
                ' The script moves to the root of the current drive and then into the copied tool
                ' folder, so the following commands start there.
                My.Computer.FileSystem.WriteAllText(DestPath & "USMTRun.cmd", "cd\ & cd " & Quote & "programdata\UPCentral\USMT_v10\" & Quote & vbNewLine, True, System.Text.Encoding.Default)
                ' start /min opens a minimized window and does not wait for it. The optional
                ' imaging lines after it therefore run while the migration is still going.
                My.Computer.FileSystem.WriteAllText(DestPath & "USMTRun.cmd", "start /min " & USMTcommandline & vbNewLine, True, System.Text.Encoding.Default)
                If CheckBoxVHDbackup.Checked Then
                    My.Computer.FileSystem.WriteAllText(DestPath & "USMTRun.cmd", net_Use_Disk2vhd & vbNewLine, True, System.Text.Encoding.Default)
                    ' cd.. steps up from USMT_v10 to UPCentral, where the copy step below places
                    ' the imaging executable, so its bare name resolves.
                    My.Computer.FileSystem.WriteAllText(DestPath & "USMTRun.cmd", "cd.." & vbNewLine, True, System.Text.Encoding.Default)
                    My.Computer.FileSystem.WriteAllText(DestPath & "USMTRun.cmd", Disk2vhd_run & vbNewLine, True, System.Text.Encoding.Default)
                    ' This is the last line and has no newline. It writes a marker to VHDended.log
                    ' after the imaging command returns, using the store path as seen from this
                    ' machine.
                    My.Computer.FileSystem.WriteAllText(DestPath & "USMTRun.cmd", "echo ended > " & Quote & VHDfinished & Quote, True, System.Text.Encoding.Default)
                End If
            Catch ex As Exception
                MsgBox(CopyDirFailedMsg & ex.Message)
                ButtonListUsers.Enabled = True
                ButtonStartBackup.Enabled = True
                ModeToolStripMenuItem.Enabled = True
                GroupBoxSelectPC.Enabled = True
                If RadioRemoteCred2.Checked Or RadioRemoteCred3.Checked Then Impersonator.EndImpersonation()
                Exit Sub
            End Try

            ' Copy USMT tweaks
            SourceFolder = TextboxUPCToolsFolder.Text.TrimEnd("\"c) & "\Tools\USMTab\"
            ' The tweak copy uses its own SourceFolder and DestFolder variables, so SourcePath
            ' keeps the x64 or x86 tool folder for the XML copy below.
            DestFolder = "\\" & ComboBoxPCs.Text.TrimEnd("\"c) & "\c$\users\public\documents\UPCentral\USMTab\"
            Try
                My.Computer.FileSystem.CopyDirectory(SourceFolder, DestFolder, True)
            Catch ex As Exception
                MsgBox("Error occurred copying the folder '" & SourceFolder & "' to '" & DestFolder & "' Error: " & ex.Message)
                ButtonListUsers.Enabled = True
                ButtonStartBackup.Enabled = True
                ModeToolStripMenuItem.Enabled = True
                GroupBoxSelectPC.Enabled = True
                If RadioRemoteCred2.Checked Or RadioRemoteCred3.Checked Then Impersonator.EndImpersonation()
                Exit Sub
            End Try
            ' Copy customized XML files
            DestPath = TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr & "\"
            Try
                ' Each checked XML name is copied from the chosen tool folder into the date
                ' folder. DestPath now points at the store, not at the remote PC.
                For Each item In CheckedListBoxXML.CheckedItems
                    My.Computer.FileSystem.CopyFile(SourcePath & item, DestPath & item, True)
                Next
            Catch ex As Exception
                ' The red ForeColor on ButtonListUsers marks the failure and is not reset here.
                ButtonListUsers.ForeColor = Color.Red
                MsgBox("Error happened copying XML files from '" & SourcePath & "' to the storage location '" & DestPath & "' Error: " & ex.Message)
                ButtonListUsers.Enabled = True
                ButtonStartBackup.Enabled = True
                ModeToolStripMenuItem.Enabled = True
                GroupBoxSelectPC.Enabled = True
                If RadioRemoteCred2.Checked Or RadioRemoteCred3.Checked Then Impersonator.EndImpersonation()
                Exit Sub
            End Try

        ElseIf TransToolStripMenuItem.Checked Then
            'Tranxition backup
            SourcePath = TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\MigrationManager\"
            ' Transition mode copies the whole MigrationManager folder from the store root onto
            ' the remote PC.
            DestPath = "\\" & ComboBoxPCs.Text.TrimEnd("\"c) & "\c$\programdata\UPCentral\MigrationManager\"
            Try
                CopyDirFailedMsg = "Error occurred copying the folder '" & SourcePath & "' to '" & DestPath & "' Error: "
                My.Computer.FileSystem.CopyDirectory(SourcePath, DestPath, True)
                ' The message is set before the script stage even though DestPath is moved up one
                ' level just below.
                CopyDirFailedMsg = "Error occurred creating  '" & DestPath & "USMTRun.cmd' Error: "

                ' In this mode the script and run file sit in UPCentral, beside MigrationManager
                ' rather than inside it.
                DestPath = "\\" & ComboBoxPCs.Text.TrimEnd("\"c) & "\c$\programdata\UPCentral\"
                ' temppath is the date folder as seen from this machine. The script's result lines
                ' write into it.
                Dim temppath As String = TextBoxUPCStoreFolder.Text.TrimEnd("\"c) & "\UPC-" & ComboBoxPCs.Text.ToUpper & "\" & dateStr & "\"
                If My.Computer.FileSystem.FileExists(DestPath & "USMTRun.cmd") Then My.Computer.FileSystem.DeleteFile(DestPath & "USMTRun.cmd")
                My.Computer.FileSystem.WriteAllText(DestPath & "USMTRun.cmd", "cd\ & cd " & Quote & "programdata\UPCentral\" & Quote & vbNewLine, True, System.Text.Encoding.Default)
                My.Computer.FileSystem.WriteAllText(DestPath & "USMTRun.cmd", TranXitionCommandline & vbNewLine, True, System.Text.Encoding.Default)
                ' IF ERRORLEVEL 1 matches any exit code of 1 or more. In that case the code is
                ' echoed to Error.log; otherwise Success.log is written. Both files go to the date
                ' folder.
                My.Computer.FileSystem.WriteAllText(DestPath & "USMTRun.cmd", "IF ERRORLEVEL 1 (@echo %errorlevel% > " & Quote & temppath & "Error.log" & Quote & ") else (echo Migration Succeeded > " & Quote & temppath & "Success.log" & Quote & ")", True, System.Text.Encoding.Default)
            Catch ex As Exception
                MsgBox(CopyDirFailedMsg & ex.Message)
                ButtonListUsers.Enabled = True
                ButtonStartBackup.Enabled = True
                ModeToolStripMenuItem.Enabled = True
                GroupBoxSelectPC.Enabled = True
                If RadioRemoteCred2.Checked Or RadioRemoteCred3.Checked Then Impersonator.EndImpersonation()
                Exit Sub
            End Try

        End If

        ' Copy runfile
        SourcePath = TextboxUPCToolsFolder.Text.TrimEnd("\"c) & "\Tools\UPCrunUSMT.exe"
        ' The run file is placed in the same folder as USMTRun.cmd for each mode: USMT_v10 for
        ' USMT, and UPCentral otherwise.
        If USMTToolStripMenuItem.Checked Then
            DestPath = "\\" & ComboBoxPCs.Text.TrimEnd("\"c) & "\c$\programdata\UPCentral\USMT_v10\UPCrunUSMT.exe"
        Else
            DestPath = "\\" & ComboBoxPCs.Text.TrimEnd("\"c) & "\c$\programdata\UPCentral\UPCrunUSMT.exe"
        End If
        Try
            My.Computer.FileSystem.CopyFile(SourcePath, DestPath, True)
            ' The imaging executable goes to the UPCentral root, which matches the cd.. line in
            ' the USMT script.
            If CheckBoxVHDbackup.Checked Then
                SourcePath = TextboxUPCToolsFolder.Text.TrimEnd("\"c) & "\Tools\disk2vhd64.exe"
                DestPath = "\\" & ComboBoxPCs.Text.TrimEnd("\"c) & "\c$\programdata\UPCentral\disk2vhd64.exe"
                My.Computer.FileSystem.CopyFile(SourcePath, DestPath, True)
            End If
        Catch ex As Exception
            ' Any copy failure here is reported as missing c$ share access or a PC that is
            ' switched off.
            ButtonListUsers.ForeColor = Color.Red
            MsgBox("The user '" & TextBoxUsername.Text & "' does not have file share access to the remote PC '\\" & ComboBoxPCs.Text & "\c$'. " & vbNewLine _
                   & "Or the PC is not turned on " & vbNewLine & " Error: " & ex.Message)
            ButtonListUsers.Enabled = True
            ButtonStartBackup.Enabled = True
            ModeToolStripMenuItem.Enabled = True
            GroupBoxSelectPC.Enabled = True
            If RadioRemoteCred2.Checked Or RadioRemoteCred3.Checked Then Impersonator.EndImpersonation()
            Exit Sub
        End Try

        ' Impersonation ends here, before the timer and the background worker are started.
        If RadioRemoteCred2.Checked Or RadioRemoteCred3.Checked Then Impersonator.EndImpersonation()
        LabelWhatIsRunning.Text = "Starting backup on '" & ComboBoxPCs.Text & "' .."
        LoadProgressBar()
        Refresh()
        ' The wait counter is reset before TimerWaitForStartBackup starts, so counting begins at
        ' zero for this run.
        TimerWaitCount = 0
        TimerWaitForStartBackup.Start()
        ' RunWorkerAsync throws InvalidOperationException if the worker is still busy from an
        ' earlier start.
        BackgroundWorkerStartBackup.RunWorkerAsync()
    End Sub

End Class
