' Lists the user profiles on a remote PC and keeps the credentials and storage folder that the
' other steps use. ListUsersToBackup pings the chosen PC, optionally impersonates the entered
' account, checks access to the tools folder and the remote programdata share, and copies
' UPCGetUsers.exe there. It then starts a background worker, which launches psexec to run that
' tool remotely, and a timer that polls for AllUsersList.log and passes it to LoadUsersList. The
' credential radio buttons and the text-box Leave handlers save, under HKCU\SOFTWARE\UPcentral,
' which credential option is chosen and the user name and password for it; passwords go through
' ProtectPassword and come back through UnprotectPassword. The store-folder handlers keep a path
' only if it contains "\\", check access to it and keep a semicolon-separated list of folders for
' the combo box.
Imports System.DirectoryServices
Imports Microsoft.Win32
Imports System.Environment
Imports System.Security.Principal
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography

Partial Public Class UPCmain
    Inherits Form

    ''' <summary>
    ''' Starts a user listing for ComboBoxPCs.Text and returns before the remote tool has finished.
    ''' The result arrives later through TimerWaitForGetUsers_Tick, which calls LoadUsersList.
    ''' </summary>
    Public Sub ListUsersToBackup()
        Dim Impersonator As Impersonator

        ' Disabled so a second click cannot start another run while this one is pending; every
        ' early exit and both ends of the timer's wait turn it back on.
        ButtonListUsers.Enabled = False
        WindowsVer = ""
        ' Test ping the PC -----
        Try
            ' A PC that misses the first echo gets one retry. Each try waits up to 2000 ms, so an
            ' unreachable PC holds the form for about four seconds.
            If My.Computer.Network.Ping(ComboBoxPCs.Text, 2000) Then
                ButtonListUsers.ForeColor = Color.Green
            Else
                If My.Computer.Network.Ping(ComboBoxPCs.Text, 2000) Then
                    ButtonListUsers.ForeColor = Color.Green
                Else
                    ButtonListUsers.ForeColor = Color.Red
                End If
            End If
        Catch ex As Exception
            ' An exception from Ping, for example for a name that does not resolve, is treated the
            ' same as no reply.
            ButtonListUsers.ForeColor = Color.Red
        End Try
        ' The button colour doubles as the result of the ping test; it is reset to black so the
        ' next click starts from a neutral state.
        If ButtonListUsers.ForeColor = Color.Red Then
            MsgBox("The PC '" & ComboBoxPCs.Text & "' Does not answer a ping request", , "PC not ready")
            ButtonListUsers.Enabled = True
            ButtonListUsers.ForeColor = Color.Black
            Exit Sub
        End If
        ' The list is cleared only after the ping succeeds, so a failed ping leaves the previous
        ' list on screen.
        CheckedListBoxUsers.Items.Clear()
        'Run as the choosen user ---------------
        Impersonator = New Impersonator(Domain & "\" & TextBoxUsername.Text, TextBoxPassword.Text)
        ' Only options 2 and 3 impersonate. Option 1 runs as the logged-on user. Every early exit
        ' below, the last one too, ends impersonation under the same condition.
        If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
            Impersonator.BeginImpersonation()
        End If

        SourcePath = TextboxUPCToolsFolder.Text.TrimEnd("\"c) & "\Tools\UPCGetUsers.exe"
        ' The copy goes through the c$ admin share to the folder whose local path,
        ' c:\programdata\UPCentral, psexec runs in BackgroundWorkerGetUsers_DoWork, so the two
        ' paths must stay in step.
        DestPath = "\\" & ComboBoxPCs.Text.TrimEnd("\"c) & "\c$\programdata\UPCentral\UPCGetUsers.exe"

        ' Testing Source access. ----------
        Try
            ' A False result and an exception both lead to the same exit: red button, message, and
            ' the button enabled again.
            If (GetFolderAccess(TextboxUPCToolsFolder.Text.TrimEnd("\"c)) = False) Then
                ButtonListUsers.ForeColor = Color.Red
                MsgBox("The user '" & TextBoxUsername.Text & "' does not have access to the UPC Tools Folder, or the path is wrong '" & SourcePath & "'")
                ButtonListUsers.Enabled = True
                If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
                    Impersonator.EndImpersonation()
                End If
                Exit Sub
            End If
        Catch ex As Exception
            ButtonListUsers.ForeColor = Color.Red
            MsgBox("The user '" & TextBoxUsername.Text & "' does not have access to the UPC Tools Folder '" & SourcePath & "'")
            ButtonListUsers.Enabled = True
            If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
                Impersonator.EndImpersonation()
            End If
            Exit Sub
        End Try

        ' Testing traget access. ----------
        Try
            ' Tests the remote programdata folder through the admin share, which is the same share
            ' the copy and the log polling use.
            If (GetFolderAccess("\\" & ComboBoxPCs.Text.TrimEnd("\"c) & "\c$\programdata") = False) Then
                ButtonListUsers.ForeColor = Color.Red
                MsgBox("The user '" & TextBoxUsername.Text & "' does not have file share access to the remote PC '\\" & ComboBoxPCs.Text & "\c$'." + vbCrLf + "Or the PC is not turned on " + vbCrLf)
                ButtonListUsers.Enabled = True
                If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
                    Impersonator.EndImpersonation()
                End If
                Exit Sub
            End If
        Catch ex As Exception
            ButtonListUsers.ForeColor = Color.Red
            MsgBox("The user '" & TextBoxUsername.Text & "' does not have file share access to the remote PC '\\" & ComboBoxPCs.Text & "\c$'." + vbCrLf + "Or the PC is not turned on " + vbCrLf + " Error: " + ex.Message)
            ButtonListUsers.Enabled = True
            If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
                Impersonator.EndImpersonation()
            End If
            Exit Sub
        End Try

        'Start the run after testing access to both target and source. --------
        Try
            ' Overwrite is True so a copy left by an earlier run is replaced.
            My.Computer.FileSystem.CopyFile(SourcePath, DestPath, True)
        Catch ex As Exception
            ButtonListUsers.ForeColor = Color.Red
            MsgBox("The user '" & TextBoxUsername.Text & "' does not have file share access to the remote PC '\\" & ComboBoxPCs.Text & "\c$'." + vbCrLf + "Or the PC is not turned on " + vbCrLf + " Error: " + ex.Message)
            ButtonListUsers.Enabled = True
            If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
                Impersonator.EndImpersonation()
            End If
            Exit Sub
        End Try

        'Fetch the list of users from the PC -------
        Dim Users_log_File As String
        ' Must match the path polled in TimerWaitForGetUsers_Tick and read in LoadUsersList.
        Users_log_File = "\\" & ComboBoxPCs.Text & "\c$\programdata\UPCentral\AllUsersList.log"

        ' Removing the old list first means the timer's existence check can only succeed for a
        ' file written by this run.
        If My.Computer.FileSystem.FileExists(Users_log_File) Then
            My.Computer.FileSystem.DeleteFile(Users_log_File)
        End If
        LabelWhatIsRunning.Text = "Fetching user list from PC.."
        LoadProgressBar()

        ' DoWork marshals itself onto this form's thread, so it can only run after this method
        ' returns. By then the timer has started and impersonation has ended, and psexec
        ' authenticates with the explicit -u and -p credentials instead.
        BackgroundWorkerGetUsers.RunWorkerAsync()
        TimerWaitForGetUsers.Start()
        If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
            Impersonator.EndImpersonation()
        End If

    End Sub

    ''' <summary>
    ''' Launches psexec to run UPCGetUsers.exe on the remote PC. Completion is never awaited here;
    ''' the timer detects it through the log file.
    ''' </summary>
    Private Sub BackgroundWorkerGetUsers_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorkerGetUsers.DoWork
        ' The work below reads and changes the form's controls and timers and shows messages, so
        ' it runs on the form's thread.
        If InvokeRequired Then
            Invoke(Sub() BackgroundWorkerGetUsers_DoWork(sender, e))
            Exit Sub
        End If
        RunFile = TextboxUPCToolsFolder.Text.TrimEnd("\"c) & "\Tools\psexec.exe"

        'Run User reg -----
        BackgroundWorkerGetUsers.WorkerSupportsCancellation = True

        Try
            Dim proc As New ProcessStartInfo
            proc.UseShellExecute = True
            proc.FileName = RunFile
            ' -h runs with an elevated token and -e skips loading the user profile. For PC "PC01",
            ' Domain "CORP" and user "admin", the arguments begin with  \\PC01 -h -e -u
            ' "CORP\admin" -p and end with c:\programdata\UPCentral\UPCGetUsers.exe.
            proc.Arguments = " \\" & ComboBoxPCs.Text & " -h -e -u " & Quote & Domain & "\" & TextBoxUsername.Text & Quote & " -p " & Quote & TextBoxPassword.Text & Quote & " c:\programdata\UPCentral\UPCGetUsers.exe"
            proc.WorkingDirectory = ""
            proc.WindowStyle = ProcessWindowStyle.Hidden
            ' Process.Start does not wait for psexec to exit.
            Process.Start(proc)
        Catch ex As Exception
            ' If the launch fails, the timer started in ListUsersToBackup is stopped and its count
            ' cleared so that a later run starts from zero.
            TimerWaitForGetUsers.Stop()
            TimerWaitCount = 0
            ProgressForm.Hide()
            MsgBox("Running UPCGetusers failed: " & ex.Message)
            ButtonListUsers.Enabled = True
            ButtonListUsers.ForeColor = Color.Black
        End Try
    End Sub

    ''' <summary>
    ''' Each tick counts toward a limit of 100 ticks. Once the list file exists, loading waits one
    ''' further tick, which gives the remote tool a full tick to finish writing.
    ''' </summary>
    Private Sub TimerWaitForGetUsers_Tick(sender As Object, e As EventArgs) Handles TimerWaitForGetUsers.Tick
        Dim Users_log_File As String
        Users_log_File = "\\" & ComboBoxPCs.Text & "\c$\programdata\UPCentral\AllUsersList.log"
        TimerWaitCount += 1
        If My.Computer.FileSystem.FileExists(Users_log_File) Then
            ' The first tick that sees the file only sets WaitOneMore; the next tick loads the
            ' list and resets both counters for the next run.
            If WaitOneMore = 0 Then
                WaitOneMore = 1
            Else
                TimerWaitForGetUsers.Stop()
                TimerWaitCount = 0
                WaitOneMore = 0
                ButtonListUsers.Enabled = True
                ButtonListUsers.ForeColor = Color.Black
                LoadUsersList()
                UnloadProgressBar()
            End If
        End If
        ' The count is reset to 0 when the list loads, so this branch is reached only when the
        ' file has not appeared in time; it is entered on the 100th tick.
        If TimerWaitCount > 99 Then
            TimerWaitForGetUsers.Stop()
            TimerWaitCount = 0
            WaitOneMore = 0
            UnloadProgressBar()
            ' Kills every local process named psexec, not only the one this run started.
            For Each oProcess In Diagnostics.Process.GetProcessesByName("psexec")
                oProcess.Kill()
            Next
            ' Cancellation is requested only while the worker still reports busy; it has no effect
            ' on the tool already started on the remote PC.
            If BackgroundWorkerGetUsers.IsBusy = True AndAlso BackgroundWorkerGetUsers.WorkerSupportsCancellation = True Then
                BackgroundWorkerGetUsers.CancelAsync()
            End If
            ' A RunStatus.log on the remote PC separates "ran but did not finish or found no
            ' users" from "did not run"; Process.Start opens the log with its default handler.
            If IO.File.Exists("\\" & ComboBoxPCs.Text.Trim & "\C$\Programdata\UPcentral\RunStatus.log") Then
                MsgBox("'" & ComboBoxPCs.Text & "' did not finish processing users within the time limit " & vbCrLf & "or no users found. UPCGetusers terminated by UPCentral." & vbCrLf & vbCrLf & "Please check the log opening when you click OK...")
                Process.Start("\\" & ComboBoxPCs.Text.Trim & "\C$\Programdata\UPcentral\RunStatus.log")
            Else
                MsgBox("'" & ComboBoxPCs.Text & "' did not finish processing users within the time limit " & vbCrLf & "or did not run. UPCGetusers terminated by UPCentral." & vbCrLf & vbCrLf & "Please contact me at helpdesk@support.example for further debugging.")
            End If
            ButtonListUsers.Enabled = True
            ButtonListUsers.ForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Appends one checklist item per line of the remote list, blank lines included. It does not
    ''' clear the list itself; ListUsersToBackup does that before a run.
    ''' </summary>
    Public Sub LoadUsersList()
        Dim Users_log_File As String = ""
        Dim Impersonator As Impersonator
        'Load the user list from the log file on the PC --------
        If RadioButtonBackup.Checked = True Then
            Users_log_File = "\\" & ComboBoxPCs.Text & "\c$\programdata\UPCentral\AllUsersList.log"
        ElseIf RadioButtonRestore.Checked = True Then
            Users_log_File = "\\"
        End If

        Impersonator = New Impersonator(Domain & "\" & TextBoxUsername.Text, TextBoxPassword.Text)
        If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
            Impersonator.BeginImpersonation()
        End If

        ' A missing file leaves the list as it is and shows no message.
        If My.Computer.FileSystem.FileExists(Users_log_File) Then
            Dim list_reader As StreamReader
            list_reader = New StreamReader(Users_log_File)
            ' Peek returns -1 at end of stream, so every line, the last one too, is read.
            Do Until list_reader.Peek = -1
                CheckedListBoxUsers.Items.Add(list_reader.ReadLine)
            Loop
            ' Closed before impersonation ends, so the share handle is opened and released under
            ' the same identity.
            list_reader.Close()
        End If

        If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
            Impersonator.EndImpersonation()
        End If
    End Sub


    ''' <summary>
    ''' Queries the current user's domain over LDAP for every computer object and adds each name to
    ''' both PC combo boxes. Items are added without clearing, so a second call adds duplicates. The
    ''' result is the untyped string "OK" or "FAIL".
    ''' </summary>
    Private Function GetNetworkComputers() 'This functions job is to populate the Combbox with AD computers ---------
        Dim roleEntry As DirectoryEntry = New DirectoryEntry("LDAP://" & Environment.UserDomainName)
        Dim Search As DirectorySearcher = New DirectorySearcher(roleEntry, "(&(objectCategory=Computer))")
        Dim results As SearchResultCollection
        ' A nonzero PageSize makes FindAll a paged search, so results beyond a single server page
        ' are still returned.
        Search.PageSize = 1000  ' results are fetched in pages of 1000
        Search.PropertiesToLoad.Add("Name")
        ' FindAll sits outside the Try, so an error it raises goes to the caller instead of
        ' returning "FAIL".
        results = Search.FindAll()
        Try
            Dim result As SearchResult
            For Each result In results
                ComboBoxPCs.Items.Add(result.Properties("Name")(0))
                ComboBoxPcToRestoreTo.Items.Add(result.Properties("Name")(0))
            Next

            ' Success is judged on ComboBoxPCs alone, and items already present before the call
            ' count too.
            If ComboBoxPCs.Items.Count > 0 Then
                Return "OK"
            Else
                Return "FAIL"
            End If
        Catch ex As Exception
            Return "FAIL"
        End Try
    End Function

    ''' <summary>
    ''' Defaults to option 1 and keeps the stored choice only if it is 1, 2 or 3. A missing value
    ''' reads as Nothing, which converts to 0 and keeps the default.
    ''' </summary>
    Public Sub GetCredentialsFromReg()
        checkedRadioRemoteCred = "1"
        Dim ResultRead As Integer = CType(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "Radiobutton", Nothing), Integer)
        If ResultRead = 1 Or ResultRead = 2 Or ResultRead = 3 Then
            checkedRadioRemoteCred = ResultRead
        End If
    End Sub

    ''' <summary>
    ''' Option 1 uses the signed-in Windows user: the name is fixed to Environment.UserName and only
    ''' the password is taken from the registry.
    ''' </summary>
    Private Sub RadioRemoteCred1_CheckedChanged(sender As Object, e As EventArgs) Handles RadioRemoteCred1.CheckedChanged
        If RadioRemoteCred1.Checked Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "Radiobutton", "1")
        End If
        LabelRemoteAdminINFO.Text = "> User must be Local admin on the remote PCs <"
        TextBoxUsername.Text = System.Environment.UserName
        TextBoxUsername.Enabled = False
        Try
            Dim ResultRead As String
            ResultRead = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "LoggedInUsersPassword", Nothing))
            ' The two strings are used only by the fallback layout in UnprotectPassword; a value
            ' that decrypts normally ignores them.
            TextBoxPassword.Text = UnprotectPassword(ResultRead, "oz&57", "uu%I")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Option 2 keeps its own name and password values. A stored value that is empty leaves the
    ''' current box text in place.
    ''' </summary>
    Private Sub RadioRemoteCred2_CheckedChanged(sender As Object, e As EventArgs) Handles RadioRemoteCred2.CheckedChanged

        Dim ResultRead As String
        TextBoxUsername.Enabled = True
        TextBoxPassword.Enabled = True
        If RadioRemoteCred2.Checked Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "Radiobutton", "2")
        End If
        LabelRemoteAdminINFO.Text = "> User must be Local admin on the remote PCs <"
        Try 'Read Domain and local user name from registry
            ResultRead = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "DomainLocalUsername", Nothing))
            If ResultRead <> "" Then
                TextBoxUsername.Text = ResultRead
            End If
            ResultRead = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "DomainLocalPassword", Nothing))
            If ResultRead <> "" Then
                TextBoxPassword.Text = UnprotectPassword(ResultRead, "P%&457", "@045%3")
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Unlike option 2, both boxes are overwritten with whatever is stored.
    ''' </summary>
    Private Sub RadioRemoteCred3_CheckedChanged(sender As Object, e As EventArgs) Handles RadioRemoteCred3.CheckedChanged

        Dim ResultRead As String
        TextBoxUsername.Enabled = True
        TextBoxPassword.Enabled = True
        If RadioRemoteCred3.Checked Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "Radiobutton", "3")
        End If
        LabelRemoteAdminINFO.Text = "> Using a local user is NOT recommended. Please use Domain user <"
        Try 'Read Remote and password user name from registry
            TextBoxUsername.Text = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "RemoteLocalUsername", Nothing))
            ResultRead = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "RemoteLocalPassword", Nothing))
            TextBoxPassword.Text = UnprotectPassword(ResultRead, "Q&4%57", "=?5%3")
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Saves the name under the value for the current option. Option 1 saves nothing because its
    ''' name always comes from Environment.UserName.
    ''' </summary>
    Private Sub TextBoxUsername_Leave(sender As Object, e As EventArgs) Handles TextBoxUsername.Leave

        TextBoxUsername.Text = TextBoxUsername.Text.Trim
        If TextBoxUsername.Text <> "" And RadioRemoteCred2.Checked Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "DomainLocalUsername", TextBoxUsername.Text)
        ElseIf TextBoxUsername.Text <> "" And RadioRemoteCred3.Checked Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "RemoteLocalUsername", TextBoxUsername.Text)
        End If
    End Sub

    ''' <summary>
    ''' A non-empty password is stored only after it validates against the domain, encrypted and
    ''' under the value for the current option. A failure clears the box and exits before the name
    ''' is saved. An empty password skips validation and saves the name only.
    ''' </summary>
    Private Sub TextBoxPassword_Leave(sender As Object, e As EventArgs) Handles TextBoxPassword.Leave
        Dim PwValidate As Boolean
        TextBoxPassword.Text = TextBoxPassword.Text.Trim
        If TextBoxPassword.Text <> "" Then
            PwValidate = ValidateActiveDirectoryLogin(Domain, TextBoxUsername.Text, TextBoxPassword.Text)
            If PwValidate = True Then
                TextBoxPassword.Text = TextBoxPassword.Text.Trim
                Dim StoredPW As String = ProtectPassword(TextBoxPassword.Text)
                If TextBoxPassword.Text <> "" And RadioRemoteCred1.Checked Then
                    My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "LoggedInUsersPassword", StoredPW)
                ElseIf TextBoxPassword.Text <> "" And RadioRemoteCred2.Checked Then
                    My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "DomainLocalPassword", StoredPW)
                ElseIf TextBoxPassword.Text <> "" And RadioRemoteCred3.Checked Then
                    My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "RemoteLocalPassword", StoredPW)
                End If
            Else
                MsgBox("Password did not validate with user '" & TextBoxUsername.Text & "'")
                TextBoxPassword.Text = ""
                Exit Sub
            End If
        End If

        TextBoxUsername.Text = TextBoxUsername.Text.Trim
        If TextBoxUsername.Text <> "" And RadioRemoteCred2.Checked Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "DomainLocalUsername", TextBoxUsername.Text)
        ElseIf TextBoxUsername.Text <> "" And RadioRemoteCred3.Checked Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "RemoteLocalUsername", TextBoxUsername.Text)
        End If
    End Sub

    ''' <summary>
    ''' UTF-8 bytes are encrypted with DPAPI in CurrentUser scope, so only the same Windows account
    ''' can decrypt them; Base64 lets the result be stored as a registry string.
    ''' </summary>
    Private Shared Function ProtectPassword(plain As String) As String
        Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(plain)
        Return Convert.ToBase64String(ProtectedData.Protect(data, Nothing, DataProtectionScope.CurrentUser))
    End Function

    ''' <summary>
    ''' Any failure, such as text that is not Base64 or data from another account, falls back to the
    ''' older layout: every prefix and suffix is removed and the rest reversed. E.g. "AAcbaZZ" with
    ''' prefix "AA" and suffix "ZZ" becomes "cba", then "abc".
    ''' </summary>
    Private Shared Function UnprotectPassword(stored As String, prefix As String, suffix As String) As String
        Try
            Dim data As Byte() = ProtectedData.Unprotect(Convert.FromBase64String(stored), Nothing, DataProtectionScope.CurrentUser)
            Return System.Text.Encoding.UTF8.GetString(data)
        Catch ex As Exception
            ' Older stored values use the reversed and padded layout
            Return StrReverse(Replace(Replace(stored, prefix, ""), suffix, ""))
        End Try
    End Function

    ''' <summary>
    ''' Only saves the choice in UPCtoolsPath; access to the folder is checked when
    ''' ListUsersToBackup runs.
    ''' </summary>
    Private Sub ButtonToolsPathChange_Click(sender As Object, e As EventArgs) Handles ButtonToolsPathChange.Click
        Dim SelectFolder As New FolderBrowserDialog
        SelectFolder.ShowNewFolderButton = True
        If SelectFolder.ShowDialog() = DialogResult.OK Then
            TextboxUPCToolsFolder.Text = SelectFolder.SelectedPath
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "UPCtoolsPath", TextboxUPCToolsFolder.Text)
        End If
    End Sub


    Private Sub ButtonUserProfilePathChange_Click(sender As Object, e As EventArgs) Handles ButtonUserProfilePathChange.Click
        Try
            Dim SelectFolder As New FolderBrowserDialog
            SelectFolder.ShowNewFolderButton = True
            ' The dialog is preset to the current folder only when it already holds a UNC-style
            ' path.
            If TextBoxUPCStoreFolder.Text.Contains("\\") Then
                SelectFolder.SelectedPath = TextBoxUPCStoreFolder.Text
            End If
            If SelectFolder.ShowDialog() = DialogResult.OK Then
                ' Only allow UNC path, or ""
                If SelectFolder.SelectedPath.Contains("\\") Then
                    TextBoxUPCStoreFolder.Text = SelectFolder.SelectedPath
                    My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "UPCStoreFolder", TextBoxUPCStoreFolder.Text)
                    CheckStoragePath()
                    ' If transload is checked
                    If TransToolStripMenuItem.Checked Then
                        LoadTranxitionXMLs()
                    End If
                ElseIf SelectFolder.SelectedPath <> "" Then
                    MsgBox("User Profile Storage path MUST use UNC path containing '\\server\share'," + vbCrLf + "as this path is used from the remote PC's. (They do NOT have this drive mapped)")
                End If
            End If
        Catch ex As Exception
            MsgBox("The user '" & TextBoxUsername.Text & "' does not have access to the UPC Tools Folder '" & TextBoxUPCStoreFolder.Text & "' Error Code:" + ex.Message)
            ButtonListUsers.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same UNC rule as the browse button and enables that button only for an accepted
    ''' path. An empty box disables it without a message.
    ''' </summary>
    Private Sub TextBoxUPCStoreFolder_Leave(sender As Object, e As EventArgs) Handles TextBoxUPCStoreFolder.Leave

        TextBoxUPCStoreFolder.Text = TextBoxUPCStoreFolder.Text.Trim
        If TextBoxUPCStoreFolder.Text.Contains("\\") Then
            ButtonUserProfilePathChange.Enabled = True
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "UPCStoreFolder", TextBoxUPCStoreFolder.Text)
            CheckStoragePath()
            ' If transload is checked
            If TransToolStripMenuItem.Checked Then
                LoadTranxitionXMLs()
            End If
        Else
            ButtonUserProfilePathChange.Enabled = False
            If TextBoxUPCStoreFolder.Text <> "" Then
                MsgBox("User Profile Storage path MUST use UNC path containing '\\server\share'")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks access to the store folder, impersonating for options 2 and 3, then selects it in the
    ''' combo box or adds it. A new entry makes the method rebuild the saved semicolon-separated
    ''' list and reload the combo box from the registry.
    ''' </summary>
    Private Sub CheckStoragePath()
        Dim StoragePath As String
        Dim storageList As String = ""
        ' Trimmed so "\\a\s\" and "\\a\s" match the same combo entry.
        StoragePath = TextBoxUPCStoreFolder.Text.TrimEnd("\"c)
        Dim Impersonator As Impersonator
        Impersonator = New Impersonator(Domain & "\" & TextBoxUsername.Text, TextBoxPassword.Text)
        If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
            Impersonator.BeginImpersonation()
        End If
        Try
            If GetFolderAccess(StoragePath) = False Then
                MsgBox("The user '" & TextBoxUsername.Text & "' does not have access to the UPC Storage Folder, or the path is wrong '" & StoragePath & "'")
                ButtonListUsers.Enabled = True
            Else
                If Me.ComboBoxUPCStoreFolder.FindStringExact(StoragePath) > -1 Then
                    ' A change of index raises ComboBoxUPCStoreFolder_SelectedIndexChanged, which
                    ' writes the entry back to the text box and registry and may call LoadRestore.
                    Me.ComboBoxUPCStoreFolder.SelectedIndex = Me.ComboBoxUPCStoreFolder.FindStringExact(StoragePath)
                Else
                    ComboBoxUPCStoreFolder.Items.Add(StoragePath)
                    Me.ComboBoxUPCStoreFolder.SelectedIndex = Me.ComboBoxUPCStoreFolder.FindStringExact(StoragePath)
                    'add to list store
                    For Each Lines In ComboBoxUPCStoreFolder.Items
                        ' Items are Objects, so contains is late-bound; only entries with "\\" are
                        ' saved, which drops any empty entry. E.g. "\\a\s" and "\\b\t" give
                        ' "\\a\s;\\b\t;".
                        If Lines.contains("\\") Then
                            If storageList = "" Then
                                storageList = Lines & ";"
                            Else
                                storageList = storageList & Lines & ";"
                            End If
                        End If
                    Next
                    My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "UPCStoreFolderList", storageList)
                    'reload
                    ComboBoxUPCStoreFolder.Items.Clear()
                    storageList = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "UPCStoreFolderList", ""))
                    If storageList.Contains(";") Then
                        ' The trailing ";" makes Split return a final empty element, and it is
                        ' added as an item too.
                        For Each Line In storageList.Split(";"c)
                            ComboBoxUPCStoreFolder.Items.Add(Line)
                        Next
                        Me.ComboBoxUPCStoreFolder.SelectedIndex = Me.ComboBoxUPCStoreFolder.FindStringExact(TextBoxUPCStoreFolder.Text)

                    End If

                End If

            End If
        Catch ex As Exception
            MsgBox("The user '" & TextBoxUsername.Text & "' does not have access to the UPC Storage Folder '" & StoragePath & "'" & ex.Message)
            ButtonListUsers.Enabled = True
        End Try

        ' Runs whatever the outcome above, since the Catch does not exit the method.
        If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
            Impersonator.EndImpersonation()
        End If

    End Sub


    ''' <summary>
    ''' Choosing a stored folder makes it the current one, saves it as UPCStoreFolder, and in
    ''' restore mode reloads through LoadRestore.
    ''' </summary>
    Private Sub ComboBoxUPCStoreFolder_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxUPCStoreFolder.SelectedIndexChanged
        TextBoxUPCStoreFolder.Text = Me.ComboBoxUPCStoreFolder.SelectedItem
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "UPCStoreFolder", TextBoxUPCStoreFolder.Text)
        If RadioButtonRestore.Checked Then
            LoadRestore()
        End If
    End Sub


End Class
