' Loads the USMT migration settings from HKEY_CURRENT_USER\SOFTWARE\UPcentral into the form, and
' handles the events that keep the migration options consistent and the USMT command line current.
' Most option handlers end by calling BuildUSMTCommandLine, so a change to the new-user name, the
' domain or the EFS choice regenerates the command line. ButtonStartRestore is enabled only after
' ButtonCheckTargetPC sets WindowsVer and gets a ping reply from the target PC. Editing the target
' PC resets that state. The double-click handlers copy a backup or restore log from the store
' folder into the tools tmplogs folder, under impersonation when chosen, and open the copy. Menu
' handlers save the LoadDomainPCs flag and delete cached history files.
Imports System
Imports System.IO
Imports System.Security.Permissions
Imports System.Collections.Generic
Imports System.DirectoryServices
Imports Microsoft.Win32

Partial Public Class UPCmain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds both XML lists from the *.xml files in the x64 USMT folder under the tools folder,
    ''' then applies each saved registry value to its control. Any exception, such as a missing USMT
    ''' folder, skips every remaining step and shows a message box, so the later controls keep
    ''' whatever state they had.
    ''' </summary>
    Public Sub LoadUSMTsettings()
        Try
            '''''''''''''''' List USMT Config files 
            Dim ExcludeFrResult As Boolean = False
            Dim SettingValue As String
            Dim xmlsdir As System.IO.DirectoryInfo
            ' TrimEnd("\") stops a doubled separator: "C:\UPC\" and "C:\UPC" both give
            ' "C:\UPC\USMT_x64_v10\".
            xmlsdir = My.Computer.FileSystem.GetDirectoryInfo(TextboxUPCToolsFolder.Text.TrimEnd("\") & "\USMT_x64_v10\")

            Dim fi As System.IO.FileInfo
            If Not ExcludeFrResult = True Then
                ' Both lists are cleared and filled with the same file names in the same order, so
                ' index i names the same file in each list; the checking loop below relies on
                ' that.
                Me.CheckedListBoxXML.Items.Clear()
                Me.CheckedListBoxXMLdefault.Items.Clear()

                For Each fi In xmlsdir.GetFiles("*.xml")
                    Me.CheckedListBoxXML.Items.Add(fi.Name)
                    Me.CheckedListBoxXMLdefault.Items.Add(fi.Name)
                Next

            End If

            ' Registry.GetValue returns Nothing when the key or the value is missing. The saved
            ' value is a single string holding the chosen file names.
            SettingValue = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckedXMLfiles", Nothing)
            ' A missing value, or one that names no .xml file, falls back to MigApp and MigUser.
            If SettingValue Is Nothing OrElse Not SettingValue.ToUpper().Contains(".XML") Then SettingValue = "MIGAPP.XML MIGUSER.XML "
            ' Matching is a case-insensitive substring search of each file name in the saved
            ' string. With the fallback "MIGAPP.XML MIGUSER.XML ", MigApp.xml and MigUser.xml get
            ' checked and MigDocs.xml is unchecked in both lists.
            For i As Integer = 0 To Me.CheckedListBoxXML.Items.Count - 1
                If SettingValue.ToUpper _
                    .IndexOf(CheckedListBoxXML.Items(i).ToString.ToUpper) <> -1 Then
                    CheckedListBoxXML.SetItemChecked(i, True)

                Else
                    CheckedListBoxXML.SetItemChecked(i, False)

                End If
                If SettingValue.ToUpper _
                   .IndexOf(CheckedListBoxXMLdefault.Items(i).ToString.ToUpper) <> -1 Then
                    CheckedListBoxXMLdefault.SetItemChecked(i, True)

                Else
                    CheckedListBoxXMLdefault.SetItemChecked(i, False)

                End If
            Next


            ' Each flag counts as set only when the stored string is exactly "1". Any other value,
            ' including a missing one (Nothing compares equal to ""), clears the box.
            SettingValue = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckBoxContinueOnErrors", Nothing)
            If SettingValue = "1" Then
                CheckBoxContinueOnErrors.Checked = True
            Else
                CheckBoxContinueOnErrors.Checked = False
            End If

            SettingValue = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckBoxIgnoreNetworkDrives", Nothing)
            If SettingValue = "1" Then
                CheckBoxIgnoreNetworkDrives.Checked = True
            Else
                CheckBoxIgnoreNetworkDrives.Checked = False
            End If
            ' This value drives CheckBoxFullVHDdefault, whose name differs from the registry value
            ' name.
            SettingValue = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckBoxFullVHD", Nothing)
            If SettingValue = "1" Then
                CheckBoxFullVHDdefault.Checked = True
            Else
                CheckBoxFullVHDdefault.Checked = False
            End If

            SettingValue = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckBoxEncrypt", Nothing)
            If SettingValue = "1" Then
                CheckBoxEncrypt.Checked = True
                ' The password is only loaded when the encrypt flag is "1". It is stored
                ' protected; a value saved before that is taken as it stands.
                SettingValue = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "Encryptpassword", Nothing)
                Try
                    ' Decodes in three steps: Base64 to bytes, DPAPI Unprotect in CurrentUser
                    ' scope, then UTF-8 text. Only the same Windows user account can unprotect the
                    ' value. A missing value or a bad Base64 string throws here as well, and ends
                    ' in the catch.
                    TextBoxEncryptPassword.Text = System.Text.Encoding.UTF8.GetString(System.Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(SettingValue), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))
                Catch ex As Exception
                    TextBoxEncryptPassword.Text = SettingValue
                End Try
            Else
                CheckBoxEncrypt.Checked = False
            End If

            ' The same registry value is read once per branch, and the first of the four exact
            ' strings that matches sets both the default combo and the current combo. Any other
            ' value, including a missing one, selects /efs:decryptcopy.
            If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "ComboBoxEncryptedfilesDefault", Nothing) = "/efs:copyraw" Then
                ComboBoxEncryptedfilesDefault.SelectedItem = "/efs:copyraw"
                ComboBoxEncryptedfiles.SelectedItem = "/efs:copyraw"
            ElseIf My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "ComboBoxEncryptedfilesDefault", Nothing) = "/efs:skip" Then
                ComboBoxEncryptedfilesDefault.SelectedItem = "/efs:skip"
                ComboBoxEncryptedfiles.SelectedItem = "/efs:skip"
            ElseIf My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "ComboBoxEncryptedfilesDefault", Nothing) = "/efs:decryptcopy" Then
                ComboBoxEncryptedfilesDefault.SelectedItem = "/efs:decryptcopy"
                ComboBoxEncryptedfiles.SelectedItem = "/efs:decryptcopy"
            ElseIf My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "ComboBoxEncryptedfilesDefault", Nothing) = "/efs:abort" Then
                ComboBoxEncryptedfilesDefault.SelectedItem = "/efs:abort"
                ComboBoxEncryptedfiles.SelectedItem = "/efs:abort"
            Else
                ComboBoxEncryptedfilesDefault.SelectedItem = "/efs:decryptcopy"
                ComboBoxEncryptedfiles.SelectedItem = "/efs:decryptcopy"
            End If


        Catch ex As Exception
            MsgBox("Error loading USMT settings: " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Keeps MigUser and MigDocs from both being checked, and keeps at least one of MigUser and
    ''' MigApp checked. Example: with MigDocs checked, checking MigUser sets it back to False. That
    ''' raises this event again, which takes the ElseIf branch, so MigApp gets checked and locked.
    ''' </summary>
    Private Sub CheckBoxMigUserDefault_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxMigUserDefault.CheckedChanged
        If CheckBoxMigDocsDefault.Checked And CheckBoxMigUserDefault.Checked Then
            CheckBoxMigUserDefault.Checked = False
            MsgBox("To use the 'MigUser.xml' file, please deselect the 'MigDocs.xml")
        ElseIf CheckBoxMigUserDefault.Checked = False Then
            CheckBoxMigAppDefault.Checked = True
            CheckBoxMigAppDefault.Enabled = False
        Else
            CheckBoxMigAppDefault.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the MigUser rule. Unchecking MigApp forces MigUser on and disables it, so the user
    ''' cannot clear both boxes.
    ''' </summary>
    Private Sub CheckBoxMigAppDefault_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxMigAppDefault.CheckedChanged
        If CheckBoxMigAppDefault.Checked = False Then
            CheckBoxMigUserDefault.Checked = True
            CheckBoxMigUserDefault.Enabled = False
        Else
            CheckBoxMigUserDefault.Enabled = True
        End If
    End Sub


    ''' <summary>
    ''' Only blocks MigDocs while MigUser is checked. Setting Checked back to False raises this
    ''' event again, which then does nothing.
    ''' </summary>
    Private Sub CheckBoxMigDocsDefault_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxMigDocsDefault.CheckedChanged
        If CheckBoxMigUserDefault.Checked And CheckBoxMigDocsDefault.Checked Then
            CheckBoxMigDocsDefault.Checked = False
            MsgBox("To use a 'MigDocs.xml' file, running a more strict Doc handling, please deselect the 'MigUser.xml")

        End If
    End Sub


    ''' <summary>
    ''' Accepts the box only when Custom.xml exists in both the x64 and the x86 USMT folders;
    ''' otherwise it shows both paths and unchecks the box. Unchecking is never validated.
    ''' </summary>
    Private Sub CheckBoxCustomDefault_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxCustomDefault.CheckedChanged
        If CheckBoxCustomDefault.Checked Then
            If Not (My.Computer.FileSystem.FileExists(TextboxUPCToolsFolder.Text.TrimEnd("\") & "\USMT_x64_v10\Custom.xml") And My.Computer.FileSystem.FileExists(TextboxUPCToolsFolder.Text.TrimEnd("\") & "\USMT_x86_v10\Custom.xml")) Then
                MsgBox("To use a 'Custom.xml' file, please place it at the 'UPC Tools USMT folder' locations:" & vbCrLf & TextboxUPCToolsFolder.Text.TrimEnd("\") & "\USMT_x64_v10\" & vbCrLf & TextboxUPCToolsFolder.Text.TrimEnd("\") & "\USMT_x86_v10\", , "Custom.xml Defaults")
                CheckBoxCustomDefault.Checked = False
            End If
        End If
    End Sub


    ''' <summary>
    ''' InStr returns the 1-based position, or 0 when the character is absent. Or on these integers
    ''' is bitwise, so any nonzero position makes the whole test true. For "a/b", InStr gives 2 for
    ''' "/". The handler then drops the last character of the text.
    ''' </summary>
    Private Sub TextBoxCU_TextChanged(sender As Object, e As EventArgs) Handles TextBoxCU.TextChanged
        If InStr(1, TextBoxCU.Text, Quote) Or InStr(1, TextBoxCU.Text, "/") Or InStr(1, TextBoxCU.Text, "\") Or InStr(1, TextBoxCU.Text, "[") Or InStr(1, TextBoxCU.Text, "]") Or InStr(1, TextBoxCU.Text, ":") Or InStr(1, TextBoxCU.Text, ";") Or InStr(1, TextBoxCU.Text, "|") Or InStr(1, TextBoxCU.Text, "=") Or InStr(1, TextBoxCU.Text, ",") Or InStr(1, TextBoxCU.Text, "+") Or InStr(1, TextBoxCU.Text, "*") Or InStr(1, TextBoxCU.Text, "?") Or InStr(1, TextBoxCU.Text, "<") Or InStr(1, TextBoxCU.Text, ">") Then
            MsgBox("Not allowed character")
            ' Assigning Text raises TextChanged again, so the shortened text is checked again
            ' before BuildUSMTCommandLine runs.
            TextBoxCU.Text = Mid(TextBoxCU.Text, 1, Len(TextBoxCU.Text) - 1)

            ' Assigning Text moves the caret to the start, so it is put back at the end before
            ' focusing.
            TextBoxCU.SelectionStart = TextBoxCU.TextLength
            TextBoxCU.Focus()
        End If
        BuildUSMTCommandLine()
    End Sub


    ''' <summary>
    ''' Links the new-user option to the domain option. Checking it fills in "New User" when the
    ''' name is empty and checks CheckBoxMD if that box is visible. Unchecking it clears CheckBoxMD
    ''' and the name. Each of these assignments fires its own handler, so the command line is
    ''' rebuilt several times.
    ''' </summary>
    Private Sub CheckBoxCU_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxCU.CheckedChanged
        If CheckBoxCU.Checked Then
            If TextBoxCU.Text = "" Then TextBoxCU.Text = "New User"
            If CheckBoxMD.Checked = False And CheckBoxMD.Visible = True Then CheckBoxMD.Checked = True
            TextBoxCU.Focus()
        Else
            CheckBoxMD.Checked = False
            TextBoxCU.Text = ""
        End If
        BuildUSMTCommandLine()
    End Sub


    ''' <summary>
    ''' Checking MD with an empty domain box fills the box from GetDomainName. Unchecking MD
    ''' unchecks CU and clears the name, and CU's handler then unchecks MD again, which raises no
    ''' further event because MD is already unchecked.
    ''' </summary>
    Private Sub CheckBoxMD_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxMD.CheckedChanged
        If CheckBoxMD.Checked Then
            If TextBoxMD.Text = "" Then
                TextBoxMD.Text = GetDomainName()
                TextBoxMD.Focus()
            End If
        Else
            CheckBoxCU.Checked = False
            TextBoxCU.Text = ""
        End If
        BuildUSMTCommandLine()
    End Sub


    ''' <summary>
    ''' Same rule as Custom.xml: Config.xml must exist in both architecture folders, or the box is
    ''' unchecked again.
    ''' </summary>
    Private Sub CheckBoxConfigDefault_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxConfigDefault.CheckedChanged
        If CheckBoxConfigDefault.Checked Then
            If Not (My.Computer.FileSystem.FileExists(TextboxUPCToolsFolder.Text.TrimEnd("\") & "\USMT_x64_v10\Config.xml") And My.Computer.FileSystem.FileExists(TextboxUPCToolsFolder.Text.TrimEnd("\") & "\USMT_x86_v10\Config.xml")) Then
                MsgBox("To use a 'Config.xml' file, please place it at the 'UPC Tools USMT folder' locations:" & vbCrLf & TextboxUPCToolsFolder.Text.TrimEnd("\") & "\USMT_x64_v10\" & vbCrLf & TextboxUPCToolsFolder.Text.TrimEnd("\") & "\USMT_x86_v10\", , "Config.xml Defaults")
                CheckBoxConfigDefault.Checked = False
            End If
        End If
    End Sub


    Private Sub TextBoxMD_TextChanged(sender As Object, e As EventArgs) Handles TextBoxMD.TextChanged
        BuildUSMTCommandLine()
    End Sub


    Private Sub ComboBoxEncryptedfiles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEncryptedfiles.SelectedIndexChanged
        BuildUSMTCommandLine()
    End Sub


    ''' <summary>
    ''' Any edit to the target PC text undoes an earlier check. The button turns black and restore
    ''' stays disabled until ButtonCheckTargetPC succeeds again.
    ''' </summary>
    Private Sub ComboBoxPcToRestoreTo_TextChanged(sender As Object, e As EventArgs) Handles ComboBoxPcToRestoreTo.TextChanged
        ButtonCheckTargetPC.ForeColor = Color.Black
        ButtonStartRestore.Enabled = False
    End Sub

    ''' <summary>
    ''' The button is reset only when LoadDomainPCs is "1". WindowsVer and the command line are
    ''' cleared in every case, so they are rebuilt for the new target.
    ''' </summary>
    Private Sub ComboBoxPcToRestoreTo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxPcToRestoreTo.SelectedIndexChanged
        If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "LoadDomainPCs", Nothing) = "1" Then
            ButtonCheckTargetPC.ForeColor = Color.Black
            ButtonStartRestore.Enabled = False
        End If
        WindowsVer = ""
        TextBoxUSMTCommandLine.Text = ""
    End Sub


    Private Sub ComboBoxPcToRestoreTo_TextUpdate(sender As Object, e As EventArgs) Handles ComboBoxPcToRestoreTo.TextUpdate
        If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "LoadDomainPCs", Nothing) = "1" Then
            ButtonCheckTargetPC.ForeColor = Color.Black
            ButtonStartRestore.Enabled = False
        End If
        WindowsVer = ""
        TextBoxUSMTCommandLine.Text = ""
    End Sub

    ''' <summary>
    ''' Needs a target PC name, a non-empty WindowsVer and at least one checked user entry. It pings
    ''' with a 2000 ms timeout and tries a second time if there is no reply. A reply turns the
    ''' button green and enables restore. A ping exception, such as a name that cannot be resolved,
    ''' only shows a message and does not enable restore.
    ''' </summary>
    Private Sub ButtonCheckTargetPC_Click(sender As Object, e As EventArgs) Handles ButtonCheckTargetPC.Click
        If ComboBoxPcToRestoreTo.Text <> "" Then
            GetWinverAndBuildCommandline()
            If WindowsVer <> "" And CheckedListBoxUsers.CheckedItems.Count > 0 Then
                Try
                    If My.Computer.Network.Ping(ComboBoxPcToRestoreTo.Text, 2000) Then
                        ButtonCheckTargetPC.ForeColor = Color.Green
                        ButtonStartRestore.Enabled = True
                    Else
                        If My.Computer.Network.Ping(ComboBoxPcToRestoreTo.Text, 2000) Then
                            ButtonCheckTargetPC.ForeColor = Color.Green
                            ButtonStartRestore.Enabled = True
                        Else
                            MsgBox("The PC '" & ComboBoxPcToRestoreTo.Text & "' Does not answer a ping request", MsgBoxStyle.OkOnly, "PC not ready")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("The PC '" & ComboBoxPcToRestoreTo.Text & "' failed a ping request", MsgBoxStyle.OkOnly, "PC not ready")
                End Try
            Else
                ButtonStartRestore.Enabled = False
            End If
        Else
            ButtonStartRestore.Enabled = False
        End If
    End Sub

    Private Sub ComboBoxPcToRestoreTo_Leave(sender As Object, e As EventArgs) Handles ComboBoxPcToRestoreTo.Leave
    End Sub

    ''' <summary>
    ''' WindowsVer is always set to "10" here, so the test is always true and every call rebuilds
    ''' the command line.
    ''' </summary>
    Public Sub GetWinverAndBuildCommandline()
        ' Get Windows version and build command line
        WindowsVer = "10"
        If WindowsVer <> "" Then BuildUSMTCommandLine()
    End Sub


    ''' <summary>
    ''' Runs when the source PC changes. It clears the user entries, hides the option panels and
    ''' disables backup. It then fills the user filter options for the active migration mode; the
    ''' USMT list has no /ExcludeDomain entry. Saved checks from CheckedUserSettings are applied
    ''' only when the saved string contains "/ALLUSERS". Example: "/AllUsers /ExcludeLocal " checks
    ''' both entries, while "/ExcludeLocal" alone checks none.
    ''' </summary>
    Private Sub ComboBoxPCs_TextChanged(sender As Object, e As EventArgs) Handles ComboBoxPCs.TextChanged
        CheckedListBoxUsers.Items.Clear()
        ButtonSelectedUserDefaults.Visible = False
        GroupMigrationXML.Visible = False
        ButtonCheckBackupPCavailability.ForeColor = Color.Black
        If ComboBoxPCs.Text <> "" Then
            If GroupBoxMonitor.Enabled = False Then GroupBoxMonitor.Enabled = True
            ButtonStartBackup.Enabled = False
            GroupConfigurationXmls.Visible = False
            If TransToolStripMenuItem.Checked Then
                'Tranxition.
                CheckedListBoxUsers.Items.Add("/AllUsers")
                ' The option text includes the class-level Domain value.
                CheckedListBoxUsers.Items.Add("/ExcludeDomain " & Domain)
                CheckedListBoxUsers.Items.Add("/ExcludeLocal")
                CheckedListBoxUsers.Items.Add("/ExcludeNotLoggedIn 10 days")
                CheckedListBoxUsers.Items.Add("/ExcludeNotLoggedIn 30 days")
                CheckedListBoxUsers.Items.Add("/ExcludeNotLoggedIn 60 days")
                ' XMLs for this mode are loaded only when the store folder text contains "\\", as
                ' a UNC path does.
                If TextBoxUPCStoreFolder.Text.Contains("\\") Then LoadTranxitionXMLs()
            ElseIf USMTToolStripMenuItem.Checked Then
                'USMT.
                CheckedListBoxUsers.Items.Add("/AllUsers")
                CheckedListBoxUsers.Items.Add("/ExcludeLocal")
                CheckedListBoxUsers.Items.Add("/ExcludeNotLoggedIn 10 days")
                CheckedListBoxUsers.Items.Add("/ExcludeNotLoggedIn 30 days")
                CheckedListBoxUsers.Items.Add("/ExcludeNotLoggedIn 60 days")
                ' The group was hidden a few lines above, so this setup runs every time the USMT
                ' branch runs.
                If GroupMigrationXML.Visible = False Then setupGroupMigrationXML()
                GroupMigrationXML.Visible = True
            End If
            ButtonSelectedUserDefaults.Visible = True
            Dim CheckedUserItems As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckedUserSettings", Nothing)
            ' In VB, comparing a String to Nothing with = is true for both Nothing and "", so an
            ' empty saved value also skips the restore.
            If Not CheckedUserItems = Nothing Then
                If CheckedUserItems.ToUpper.Contains("/ALLUSERS") Then
                    For users As Integer = 0 To Me.CheckedListBoxUsers.Items.Count - 1
                        If CheckedUserItems.ToUpper _
                        .IndexOf(CheckedListBoxUsers.Items(users).ToString.ToUpper) <> -1 Then
                            CheckedListBoxUsers.SetItemChecked(users, True)

                        End If
                    Next
                End If
            End If

        End If
        ' Runs even when the PC text is empty, so the command line reflects the cleared state.
        BuildUSMTCommandLine()
    End Sub


    ''' <summary>
    ''' The PC name is the text before the first space of the selected entry. Example: "PC01
    ''' Completed" gives "PC01", so the log is read from Store\UPC-PC01\&lt;dateStr&gt;\USMTscan.log
    ''' and copied to Tools\tmplogs\PC01-&lt;dateStr&gt;.log. An entry with no space makes Substring
    ''' throw, and no selection throws on SelectedItem; both end in the catch message.
    ''' </summary>
    Private Sub ListBoxBackupStatus_DoubleClick(sender As Object, e As EventArgs) Handles ListBoxBackupStatus.DoubleClick
        Dim Impersonated As Boolean = False
        Dim DoubleClickimpersonator As New Impersonator(Domain & "\" & TextBoxUsername.Text, TextBoxPassword.Text)  'Impersonates the real logged-on user//'My Credentials will now be used to impersonate the original user.
        If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
            ' Impersonation is used only for credential choices 2 and 3, and Impersonated records
            ' that it began.
            DoubleClickimpersonator.BeginImpersonation()
            Impersonated = True
        End If

        Try
            If USMTToolStripMenuItem.Checked Then
                Dim filetoTouch As String = TextBoxUPCStoreFolder.Text.TrimEnd("\") & "\" & "UPC-" & ListBoxBackupStatus.SelectedItem.ToString.Substring(0, ListBoxBackupStatus.SelectedItem.ToString.IndexOf(" ")).Trim & "\" & dateStr & "\USMTscan.log"
                Dim debLogfile As String = TextboxUPCToolsFolder.Text.Trim & "\tmplogs\" & ListBoxBackupStatus.SelectedItem.ToString.Substring(0, ListBoxBackupStatus.SelectedItem.ToString.IndexOf(" ")).Trim & "-" & dateStr & ".log"
                ' Any earlier local copy is deleted first so CopyFile does not fail on an existing
                ' target.
                If My.Computer.FileSystem.FileExists(debLogfile) Then My.Computer.FileSystem.DeleteFile(debLogfile)
                If My.Computer.FileSystem.FileExists(filetoTouch) Then
                    My.Computer.FileSystem.CopyFile(filetoTouch, debLogfile)
                    ' Impersonation ends before Process.Start, so the local copy is opened under
                    ' the user's own account while the store read ran impersonated.
                    If (RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True) And Impersonated = True Then DoubleClickimpersonator.EndImpersonation()
                    ' Process.Start on a .log path opens it with the program associated with that
                    ' file type.
                    System.Diagnostics.Process.Start(debLogfile)
                Else
                    If (RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True) And Impersonated = True Then DoubleClickimpersonator.EndImpersonation()
                End If
            ElseIf TransToolStripMenuItem.Checked Then
                Dim filetoTouch As String = TextBoxUPCStoreFolder.Text.TrimEnd("\") & "\" & "UPC-" & ListBoxBackupStatus.SelectedItem.ToString.Substring(0, ListBoxBackupStatus.SelectedItem.ToString.IndexOf(" ")).Trim & "\" & dateStr & "\Tranxition.log"
                Dim debLogfile As String = TextboxUPCToolsFolder.Text.Trim & "\tmplogs\" & ListBoxBackupStatus.SelectedItem.ToString.Substring(0, ListBoxBackupStatus.SelectedItem.ToString.IndexOf(" ")).Trim & "-" & dateStr & ".log"

                If My.Computer.FileSystem.FileExists(debLogfile) Then My.Computer.FileSystem.DeleteFile(debLogfile)
                If My.Computer.FileSystem.FileExists(filetoTouch) Then
                    My.Computer.FileSystem.CopyFile(filetoTouch, debLogfile)
                    If (RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True) And Impersonated = True Then DoubleClickimpersonator.EndImpersonation()
                    System.Diagnostics.Process.Start(debLogfile)
                End If
            End If
        Catch ex As Exception
            MsgBox("Logfile not present yet. Please try again")
            If (RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True) And Impersonated = True Then DoubleClickimpersonator.EndImpersonation()
        End Try
        If (RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True) And Impersonated = True Then DoubleClickimpersonator.EndImpersonation()
    End Sub


    ''' <summary>
    ''' Same flow as the backup handler, but it reads the log from the restored subfolder
    ''' (USMTLoad.log in USMT mode). The local copy uses the same PC-dateStr.log name as the backup
    ''' copy, so opening one replaces the other.
    ''' </summary>
    Private Sub ListBoxRestoreStatus_DoubleClick(sender As Object, e As EventArgs) Handles ListBoxRestoreStatus.DoubleClick
        Dim Impersonated As Boolean = False
        Dim DoubleClickimpersonator As New Impersonator(Domain & "\" & TextBoxUsername.Text, TextBoxPassword.Text)  'Impersonates the real logged-on user//'My Credentials will now be used to impersonate the original user.
        If RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True Then
            DoubleClickimpersonator.BeginImpersonation()
            Impersonated = True
        End If

        Try
            If USMTToolStripMenuItem.Checked Then
                Dim filetoTouch As String = TextBoxUPCStoreFolder.Text.TrimEnd("\") & "\" & "UPC-" & ListBoxRestoreStatus.SelectedItem.ToString.Substring(0, ListBoxRestoreStatus.SelectedItem.ToString.IndexOf(" ")).Trim & "\" & dateStr & "\restored\USMTLoad.log"
                Dim debLogfile As String = TextboxUPCToolsFolder.Text.Trim & "\tmplogs\" & ListBoxRestoreStatus.SelectedItem.ToString.Substring(0, ListBoxRestoreStatus.SelectedItem.ToString.IndexOf(" ")).Trim & "-" & dateStr & ".log"

                If My.Computer.FileSystem.FileExists(debLogfile) Then My.Computer.FileSystem.DeleteFile(debLogfile)
                If My.Computer.FileSystem.FileExists(filetoTouch) Then
                    My.Computer.FileSystem.CopyFile(filetoTouch, debLogfile)
                    If (RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True) And Impersonated = True Then DoubleClickimpersonator.EndImpersonation()
                    System.Diagnostics.Process.Start(debLogfile)
                Else
                    If (RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True) And Impersonated = True Then DoubleClickimpersonator.EndImpersonation()
                End If
            ElseIf TransToolStripMenuItem.Checked Then
                Dim filetoTouch As String = TextBoxUPCStoreFolder.Text.TrimEnd("\") & "\" & "UPC-" & ListBoxRestoreStatus.SelectedItem.ToString.Substring(0, ListBoxRestoreStatus.SelectedItem.ToString.IndexOf(" ")).Trim & "\" & dateStr & "\restored\Tranxition.log"
                Dim debLogfile As String = TextboxUPCToolsFolder.Text.Trim & "\tmplogs\" & ListBoxRestoreStatus.SelectedItem.ToString.Substring(0, ListBoxRestoreStatus.SelectedItem.ToString.IndexOf(" ")).Trim & "-" & dateStr & ".log"

                If My.Computer.FileSystem.FileExists(debLogfile) Then My.Computer.FileSystem.DeleteFile(debLogfile)
                If My.Computer.FileSystem.FileExists(filetoTouch) Then
                    My.Computer.FileSystem.CopyFile(filetoTouch, debLogfile)
                    If (RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True) And Impersonated = True Then DoubleClickimpersonator.EndImpersonation()
                    System.Diagnostics.Process.Start(debLogfile)
                End If
            End If
        Catch ex As Exception
            MsgBox("Logfile not present yet. Please try again")
            If (RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True) And Impersonated = True Then DoubleClickimpersonator.EndImpersonation()
        End Try
        If (RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True) And Impersonated = True Then DoubleClickimpersonator.EndImpersonation()
    End Sub

    ''' <summary>
    ''' Saves "1" for LoadDomainPCs and keeps exactly one of the two menu items checked. The
    ''' target-PC combo handlers read this value.
    ''' </summary>
    Private Sub LoadDomainPCsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LoadDomainPCsToolStripMenuItem.Click
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "LoadDomainPCs", "1")
        DoNOTLoadDomainPCsToolStripMenuItem.Checked = False
        LoadDomainPCsToolStripMenuItem.Checked = True
    End Sub

    ''' <summary>
    ''' Saves "0", which stops the target-PC selection handlers from resetting the check button.
    ''' </summary>
    Private Sub DoNOTLoadDomainPCsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DoNOTLoadDomainPCsToolStripMenuItem.Click
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "LoadDomainPCs", "0")
        LoadDomainPCsToolStripMenuItem.Checked = False
        DoNOTLoadDomainPCsToolStripMenuItem.Checked = True
    End Sub

    ''' <summary>
    ''' Deletes each file directly inside MigrationsLogFolder\backups; subfolders are not touched. A
    ''' file that cannot be deleted is skipped so the loop goes on with the rest.
    ''' </summary>
    Private Sub ClearCachedBackupHistoryToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearCachedBackupHistoryToolStripMenuItem.Click
        For Each filename In Directory.GetFiles(MigrationsLogFolder & "\backups")
            Try
                File.Delete(filename)
            Catch ex As Exception
            End Try
        Next
    End Sub


    ''' <summary>
    ''' Same deletion for the restores history folder.
    ''' </summary>
    Private Sub ClearCachedRestoreHistoryToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearCachedRestoreHistoryToolStripMenuItem.Click
        For Each filename In Directory.GetFiles(MigrationsLogFolder & "\restores")
            Try
                File.Delete(filename)
            Catch ex As Exception

            End Try
        Next
    End Sub
End Class
