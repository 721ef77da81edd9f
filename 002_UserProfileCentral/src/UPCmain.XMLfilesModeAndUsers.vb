' Manages the migration form's XML-file and user-selection panels, and switches it between
' backup/restore and between USMT and Trans modes. ReloadXMLfiles fills two checked lists from the
' *.xml files in the USMT_x64_v10 folder and pre-checks those named in the CheckedXMLfiles
' registry value. The default list's change handler then enforces which XML files may be combined.
' SetInterFace, the mode menu handlers and the users-list handler show, hide and enable groups of
' controls, and most paths end by calling BuildUSMTCommandLine. State is shared only through the
' form's controls and the HKCU\SOFTWARE\UPcentral key, where the chosen mode is stored as
' TranxitionChecked.
Imports System.IO
Imports System.DirectoryServices

Partial Public Class UPCmain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works in two passes so the order of items does not matter. The first pass records which of
    ''' the known XML names are checked. The second pass unchecks the lower-priority member of each
    ''' conflicting pair, using those recorded flags. Names are matched as upper-cased substrings,
    ''' so "MigUser.xml" does not match "MigUser_Profile_Only.xml", because the text ".XML" must
    ''' directly follow "MIGUSER".
    ''' </summary>
    Private Sub CheckedListBoxXMLdefault_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CheckedListBoxXMLdefault.SelectedIndexChanged
        Dim migUser As Boolean = False
        Dim migUserPCO As Boolean = False
        Dim migUserDownloads As Boolean = False
        Dim migDocs As Boolean = False
        Dim MigApp = False
        Dim MigAppO2019 As Boolean = False
        ' Left uninitialised like win10 below; VB starts Booleans at False, so an unchecked file
        ' keeps its flag False.
        Dim stickynotes As Boolean
        Dim win10 As Boolean

        ' Any checked item whose name contains a key sets that flag; several items can set the
        ' same flag without harm.
        For i = 0 To CheckedListBoxXMLdefault.Items.Count - 1
            If CheckedListBoxXMLdefault.Items(i).ToString.ToUpper.IndexOf("MIGUSER.XML") <> -1 And CheckedListBoxXMLdefault.GetItemCheckState(i) = CheckState.Checked Then
                migUser = True
            End If
            If CheckedListBoxXMLdefault.Items(i).ToString.ToUpper.IndexOf("MIGUSER_PROFILE_ONLY.XML") <> -1 And CheckedListBoxXMLdefault.GetItemCheckState(i) = CheckState.Checked Then
                migUserPCO = True
            End If
            If CheckedListBoxXMLdefault.Items(i).ToString.ToUpper.IndexOf("MIGUSER_INCLUDING_DOWNLOADS.XML") <> -1 And CheckedListBoxXMLdefault.GetItemCheckState(i) = CheckState.Checked Then
                migUserDownloads = True
            End If
            If CheckedListBoxXMLdefault.Items(i).ToString.ToUpper.IndexOf("MIGDOCS.XML") <> -1 And CheckedListBoxXMLdefault.GetItemCheckState(i) = CheckState.Checked Then
                migDocs = True
            End If
            If CheckedListBoxXMLdefault.Items(i).ToString.ToUpper.IndexOf("MIGAPP.XML") <> -1 And CheckedListBoxXMLdefault.GetItemCheckState(i) = CheckState.Checked Then
                MigApp = True
            End If
            If CheckedListBoxXMLdefault.Items(i).ToString.ToUpper.IndexOf("MIGAPPO2019.XML") <> -1 And CheckedListBoxXMLdefault.GetItemCheckState(i) = CheckState.Checked Then
                MigAppO2019 = True
            End If
            If CheckedListBoxXMLdefault.Items(i).ToString.ToUpper.IndexOf("WIN7AND8TOWIN10STICKYNOTES.XML") <> -1 And CheckedListBoxXMLdefault.GetItemCheckState(i) = CheckState.Checked Then
                stickynotes = True
            End If
            If CheckedListBoxXMLdefault.Items(i).ToString.ToUpper.IndexOf("WIN10.XML") <> -1 And CheckedListBoxXMLdefault.GetItemCheckState(i) = CheckState.Checked Then
                win10 = True
            End If
        Next

        'Secondary MigUser XMLs: If MigUser.xml is checked, deselect checked boxes
        For i = 0 To CheckedListBoxXMLdefault.Items.Count - 1
            ' The flags were fixed in the first pass, so unchecking here does not change later
            ' decisions. For example, with MigDocs and MigUser_Profile_Only both checked, each
            ' flag causes the other item to be unchecked, and both end up cleared.
            If CheckedListBoxXMLdefault.Items(i).ToString.ToUpper.IndexOf("MIGDOCS.XML") <> -1 And CheckedListBoxXMLdefault.GetItemCheckState(i) = CheckState.Checked And (migUser = True Or migUserPCO = True Or migUserDownloads = True) Then
                CheckedListBoxXMLdefault.SetItemChecked(i, False)
            End If
            ' MigUser.xml itself is never unchecked in this pass; only the other user-data XMLs
            ' give way to it.
            If CheckedListBoxXMLdefault.Items(i).ToString.ToUpper.IndexOf("MIGUSER_PROFILE_ONLY.XML") <> -1 And CheckedListBoxXMLdefault.GetItemCheckState(i) = CheckState.Checked And (migUser = True Or migUserDownloads = True Or migDocs = True) Then
                CheckedListBoxXMLdefault.SetItemChecked(i, False)
            End If
            If CheckedListBoxXMLdefault.Items(i).ToString.ToUpper.IndexOf("MIGUSER_INCLUDING_DOWNLOADS.XML") <> -1 And CheckedListBoxXMLdefault.GetItemCheckState(i) = CheckState.Checked And (migUser = True Or migUserPCO = True Or migDocs = True) Then
                CheckedListBoxXMLdefault.SetItemChecked(i, False)
            End If
            ' MigApp.xml takes precedence, so only the O2019 variant is removed when both are
            ' checked.
            If CheckedListBoxXMLdefault.Items(i).ToString.ToUpper.IndexOf("MIGAPPO2019.XML") <> -1 And CheckedListBoxXMLdefault.GetItemCheckState(i) = CheckState.Checked And MigApp = True Then
                CheckedListBoxXMLdefault.SetItemChecked(i, False)
            End If
            ' Win10.xml takes precedence over the sticky-notes XML.
            If CheckedListBoxXMLdefault.Items(i).ToString.ToUpper.IndexOf("WIN7AND8TOWIN10STICKYNOTES.XML") <> -1 And CheckedListBoxXMLdefault.GetItemCheckState(i) = CheckState.Checked And win10 = True Then
                CheckedListBoxXMLdefault.SetItemChecked(i, False)
            End If
        Next

        ' VB's And binds tighter than Or, so this is true when any one of the listed pairs is
        ' checked together. The test uses the first-pass flags, so the warning still appears after
        ' the second pass has already cleared the boxes.
        If migUser = True And migDocs = True Or migUser = True And migUserDownloads = True Or migUser = True And migUserPCO = True Or migUserDownloads = True And migUserPCO = True Or migUserPCO = True And migDocs = True Or migUserDownloads = True And migDocs = True Or MigApp = True And MigAppO2019 = True Then
            ' When an app conflict and a user-data conflict happen together, only the MigApp
            ' message is shown.
            If MigApp = True And MigAppO2019 = True Then
                MsgBox("Do not use 'MigApp.xml' and the Beta 'MigAppO2019.xml' at the same time!" & vbNewLine & vbNewLine &
                       "Google Search 'understanding-migration-xml-files' for better understanding on XML files.")
            Else
                MsgBox("Do not use 'MigUser.xml', 'MigUser_Including_Downloads.xml', " & vbNewLine &
                       "'MigUser__Profile_Only', and 'MigDocs.xml' at the same time!" & vbNewLine & vbNewLine &
                       "MigDocs.xml can replace 'MigUser.xml' for more thorough scans." & vbNewLine &
                       "'MigUser.xml' only scans the system for a limited list of file types. " & vbNewLine &
                       "Edit 'MigUser.xml' to see more" & vbNewLine &
                       "'MigUser_Profile_Only.xml' migrates user data in the Profile folder ONLY." & vbNewLine & vbNewLine &
                       "Please deselect 'MigUser.xml' to select 'MigUser_Profile_Only.xml', 'MigUser_Including_Downloads.xml' or 'MigDocs.xml'. ")
            End If
        End If

        ' This check is independent of the one above, so a second message box can follow the
        ' first.
        If win10 = True And stickynotes = True Then
            MsgBox("Do not use 'Win10.xml' and 'Win7and8toWin10StickyNotes.xml' at the same time!" & vbNewLine & vbNewLine &
                   "'Win10.xml' is for Windows 10 and 'Win7and8toWin10StickyNotes.xml' is for previous Windows versions." _
                   )
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds both XML lists from disk and from the stored defaults, discarding any unsaved check
    ''' marks.
    ''' </summary>
    Private Sub ButtonReloadXMLfiles_Click(sender As Object, e As EventArgs) Handles ButtonReloadXMLfiles.Click
        ReloadXMLfiles()
    End Sub

    ''' <summary>
    ''' The trailing backslash is trimmed before appending the folder, so "C:\Tools\" and "C:\Tools"
    ''' both give "C:\Tools\USMT_x64_v10\".
    ''' </summary>
    Private Sub ReloadXMLfiles()
        Dim XMLfilesDefault As String
        'USMT environment on the computer running UPC
        Dim USMTEnvironment As DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(TextboxUPCToolsFolder.Text.TrimEnd("\"c) & "\USMT_x64_v10\")
        ' Without the USMT folder the lists are left as they are.
        If Not USMTEnvironment.Exists Then
            ' Returns before clearing anything, so both lists keep their previous contents when
            ' the folder is absent.
            MsgBox("The USMT folder '" & TextboxUPCToolsFolder.Text.TrimEnd("\"c) & "\USMT_x64_v10\' was not found. Check the 'UPC Tools Folder'.")
            Exit Sub
        End If

        ' Both lists are cleared and refilled from the same GetFiles result in the same order.
        ' This keeps index i pointing at the same file in both lists, which the check-mark loop
        ' below relies on.
        CheckedListBoxXML.Items.Clear()
        CheckedListBoxXMLdefault.Items.Clear()
        For Each xml As FileInfo In USMTEnvironment.GetFiles("*.xml")
            CheckedListBoxXML.Items.Add(xml.Name)      'Use in USMT window
            CheckedListBoxXMLdefault.Items.Add(xml.Name) 'Use in configuration xml window

        Next

        ' A missing value, or one with no ".xml" in it, falls back to MigApp plus MigUser. The
        ' saved string is searched for each file name as a substring.
        XMLfilesDefault = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckedXMLfiles", Nothing))
        If XMLfilesDefault Is Nothing OrElse Not XMLfilesDefault.ToUpper.Contains(".XML") Then
            XMLfilesDefault = "MIGAPP.XML MIGUSER.XML "
        End If

        ' Iterates by CheckedListBoxXML's count and indexes CheckedListBoxXMLdefault with the same
        ' i, which holds because both lists were filled together above. Because matching is by
        ' substring, a file named "User.xml" would also be checked when the default string
        ' contains "MIGUSER.XML".
        For i = 0 To CheckedListBoxXML.Items.Count - 1
            If XMLfilesDefault.ToUpper.IndexOf(CheckedListBoxXML.Items(i).ToString.ToUpper) <> -1 Then
                CheckedListBoxXML.SetItemChecked(i, True)
            End If
            If XMLfilesDefault.ToUpper.IndexOf(CheckedListBoxXMLdefault.Items(i).ToString.ToUpper) <> -1 Then
                CheckedListBoxXMLdefault.SetItemChecked(i, True)
            End If
        Next

    End Sub

    ''' <summary>
    ''' The path-change button is enabled only when the store folder text contains a double
    ''' backslash, as in "\\server\share". A local path such as "D:\Store" leaves it disabled.
    ''' </summary>
    Private Sub TextBoxUPCStoreFolder_TextChanged(sender As Object, e As EventArgs) Handles TextBoxUPCStoreFolder.TextChanged
        If TextBoxUPCStoreFolder.Text.Contains("\\") Then
            ButtonUserProfilePathChange.Enabled = True
        Else
            ButtonUserProfilePathChange.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Toggles the restore-XML group box on each click.
    ''' </summary>
    Private Sub ButtonShowRestoreXMLs_Click_1(sender As Object, e As EventArgs) Handles ButtonShowRestoreXMLs.Click
        If GroupboxMigrationrestoreXMLfiles.Visible = False Then
            GroupboxMigrationrestoreXMLfiles.Visible = True
        Else
            GroupboxMigrationrestoreXMLfiles.Visible = False
        End If

    End Sub

    Private Sub ButtonCloseMigrationRestoreXMLs_Click(sender As Object, e As EventArgs) Handles ButtonCloseMigrationRestoreXMLs.Click
        GroupboxMigrationrestoreXMLfiles.Visible = False
    End Sub

    ''' <summary>
    ''' First resets the controls shared by both modes: it clears users and backup sets, hides the
    ''' XML, encryption and VHD groups, and unticks VHD backup. It then shows the backup-side or
    ''' restore-side controls depending on which radio button is checked. If neither is checked,
    ''' only the reset happens.
    ''' </summary>
    Public Sub SetInterFace()
        CheckedListBoxUsers.Items.Clear()
        GroupMigrationXML.Visible = False
        ButtonStartBackup.Enabled = False
        GroupBoxRemoteCon.Visible = True
        GroupboxMigrationrestoreXMLfiles.Visible = False
        ButtonShowRestoreXMLs.Visible = False
        GroupboxEncryptedFiles.Visible = False
        CheckBoxVHDbackup.Checked = False
        GroupBoxVHDbackup.Visible = False
        ComboBoxBackupSet.Items.Clear()

        If RadioButtonBackup.Checked Then
            ComboBoxBackedUpPCs.Items.Clear()
            LabelBackupSet.Visible = False

            ' Only the group caption wording depends on whether Trans mode is selected.
            If TransToolStripMenuItem.Checked = True Then
                GroupBoxBackupPC.Text = "Select PC to extract from"
            Else
                GroupBoxBackupPC.Text = "Select PC to backup from"
            End If
            ButtonCheckBackupPCavailability.Visible = True
            ButtonListUsers.Visible = True
            ButtonListUsers.Enabled = True
            ButtonStartBackup.Visible = True
            ComboBoxPCs.Visible = True
            ComboBoxBackedUpPCs.Visible = False
            ComboBoxBackupSet.Visible = False
            GroupBoxPCtoRestoreTo.Visible = False
            GroupBoxRestoredLocalUsers.Visible = False
            GroupboxCU.Visible = False
            GroupboxMD.Visible = False
        ElseIf RadioButtonRestore.Checked Then
            LabelBackupSet.Visible = True
            If TransToolStripMenuItem.Checked = True Then
                GroupBoxBackupPC.Text = "Select PC Extraction"
            Else
                GroupBoxBackupPC.Text = "Select PC backup"
            End If
            ButtonCheckBackupPCavailability.Visible = False
            ButtonListUsers.Visible = False
            ButtonListUsers.Enabled = False
            ButtonStartBackup.Visible = False
            If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "LoadDomainPCs", Nothing) = "1" Then

            End If

            ComboBoxPCs.Visible = False
            ComboBoxBackedUpPCs.Visible = True
            ComboBoxBackupSet.Visible = True
            GroupBoxPCtoRestoreTo.Visible = True
            ' The restore-target group is shown but disabled. It is enabled in the users-list
            ' handler once at least one user is checked.
            GroupBoxPCtoRestoreTo.Enabled = False
            ButtonSelectedUserDefaults.Visible = False
            GroupConfigurationXmls.Visible = False
        End If


        ' Runs whichever branch was taken, so the command-line box always reflects the reset
        ' state.
        BuildUSMTCommandLine()
    End Sub

    ''' <summary>
    ''' Windows stores SystemUsesLightTheme as 0 when apps use the dark theme, and CStr turns that
    ''' into "0". If the value is missing, DarkMode is Nothing and ToUpper throws. The empty Catch
    ''' then leaves the default light colours unchanged.
    ''' </summary>
    Private Sub CheckDarkMode()
        Try
            Dim DarkMode As String = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Themes\Personalize", "SystemUsesLightTheme", Nothing))

            If DarkMode.ToUpper.Contains("0") Then
                ' This loop covers only the form's direct child controls, so the named inputs and
                ' lists below are set one by one to a lighter second shade.
                For Each ctl As Control In Controls
                    ctl.BackColor = ColorTranslator.FromHtml("#292423")
                    ctl.ForeColor = Color.White
                Next
                Me.BackColor = ColorTranslator.FromHtml("#292423")
                Me.ForeColor = Color.White
                FirstRun.BackColor = ColorTranslator.FromHtml("#292423")
                FirstRun.ForeColor = Color.White

                TextboxUPCToolsFolder.BackColor = ColorTranslator.FromHtml("#3a3939")
                TextboxUPCToolsFolder.ForeColor = Color.White
                TextBoxUsername.BackColor = ColorTranslator.FromHtml("#3a3939")
                TextBoxUsername.ForeColor = Color.White
                TextBoxPassword.BackColor = ColorTranslator.FromHtml("#3a3939")
                TextBoxPassword.ForeColor = Color.White
                TextBoxCU.BackColor = ColorTranslator.FromHtml("#3a3939")
                TextBoxCU.ForeColor = Color.White
                TextBoxMD.BackColor = ColorTranslator.FromHtml("#3a3939")
                TextBoxMD.ForeColor = Color.White
                TextBoxEncryptPassword.BackColor = ColorTranslator.FromHtml("#3a3939")
                TextBoxEncryptPassword.ForeColor = Color.White
                TextBoxUSMTCommandLine.BackColor = ColorTranslator.FromHtml("#3a3939")
                TextBoxUSMTCommandLine.ForeColor = Color.White
                CheckedListBoxUsers.BackColor = ColorTranslator.FromHtml("#3a3939")
                CheckedListBoxUsers.ForeColor = Color.White
                CheckedListBoxXML.BackColor = ColorTranslator.FromHtml("#3a3939")
                CheckedListBoxXML.ForeColor = Color.White
                CheckedListBoxXMLdefault.BackColor = ColorTranslator.FromHtml("#3a3939")
                CheckedListBoxXMLdefault.ForeColor = Color.White
                CheckedListBoxRestoreXML.BackColor = ColorTranslator.FromHtml("#3a3939")
                CheckedListBoxRestoreXML.ForeColor = Color.White
                ListBoxBackups.BackColor = ColorTranslator.FromHtml("#3a3939")
                ListBoxBackups.ForeColor = Color.White
                ListBoxRestores.BackColor = ColorTranslator.FromHtml("#3a3939")
                ListBoxRestores.ForeColor = Color.White
                ListBoxBackupStatus.BackColor = ColorTranslator.FromHtml("#3a3939")
                ListBoxBackupStatus.ForeColor = Color.White
                ListBoxRestoreStatus.BackColor = ColorTranslator.FromHtml("#3a3939")
                ListBoxRestoreStatus.ForeColor = Color.White
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub BackupLogToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BackupLogToolStripMenuItem.Click
        ' Uses a fixed path under C:\ProgramData\UPCentral and hands it to Process.Start only
        ' after confirming the file exists.
        Dim BackupsLogFile As String = "C:\ProgramData\UPCentral\Backups.log"
        If File.Exists(BackupsLogFile) Then
            System.Diagnostics.Process.Start(BackupsLogFile)
        Else
            MsgBox("File Does Not Exist")
        End If
    End Sub

    Private Sub RestoreLogToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RestoreLogToolStripMenuItem.Click
        ' Uses the same pattern as the backup log, with the restores log file.
        Dim RestoresLogFile As String = "C:\ProgramData\UPCentral\Restores.log"
        If File.Exists(RestoresLogFile) Then
            System.Diagnostics.Process.Start(RestoresLogFile)
        Else
            MsgBox("File Does Not Exist")
        End If
    End Sub

    Private Sub TransToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TransToolStripMenuItem.Click
        TransToolStripMenuItemAction()
    End Sub

    ''' <summary>
    ''' Public so that it can be run from other code as well as the menu click. It relabels the form
    ''' for extract/inject wording and hides the USMT-only groups. It then stores TranxitionChecked
    ''' = "1" so the mode is remembered.
    ''' </summary>
    Public Sub TransToolStripMenuItemAction()
        Try
            ComboBoxPCs.Text = ""
            USMTToolStripMenuItem.Checked = False
            EditAdvancedUSMTSettingsToolStripMenuItem.Visible = False
            TransToolStripMenuItem.Checked = True
            PictureBoxTranxition.Visible = True
            LabelTranxition.Visible = True
            LabelBackups.Text = "Extractions"
            LabelRestores.Text = "Injections"
            RadioButtonBackup.Text = "Extract users from"
            RadioButtonRestore.Text = "Inject users from"
            LabelBackupSet.Text = "Extraction date"
            GroupboxEncryptedFiles.Visible = False
            GroupBoxVHDbackup.Visible = False
            GroupMigrationXML.Visible = False
            ' The Trans XMLs are loaded only when the store folder contains a double backslash,
            ' the same test that enables the path-change button.
            If TextBoxUPCStoreFolder.Text.Contains("\\") Then LoadTranxitionXMLs()
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "TranxitionChecked", "1")
        Catch ex As Exception
            ' An exception from any earlier step skips the remaining steps, including the registry
            ' write, so the stored mode then stays as it was.
            MsgBox("Setting Tranxition settings failed. Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors TransToolStripMenuItemAction for USMT mode and stores TranxitionChecked = "0". It
    ''' does not call SetInterFace, so groups already visible stay as they are.
    ''' </summary>
    Private Sub USMTToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles USMTToolStripMenuItem.Click
        ComboBoxPCs.Text = ""
        TransToolStripMenuItem.Checked = False
        USMTToolStripMenuItem.Checked = True
        GroupConfigurationXmls.Visible = False
        EditAdvancedUSMTSettingsToolStripMenuItem.Visible = True
        PictureBoxTranxition.Visible = False
        LabelTranxition.Visible = False
        LabelBackups.Text = "Backups"
        LabelRestores.Text = "Restores"
        RadioButtonBackup.Text = "Backup users from"
        RadioButtonRestore.Text = "Restore users from"
        LabelBackupSet.Text = "Backup date"
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "TranxitionChecked", "0")
    End Sub

    ''' <summary>
    ''' Re-evaluates the whole panel on every selection change, based on the backup/restore radio
    ''' buttons, the active mode menu item and the number of checked users.
    ''' </summary>
    Private Sub CheckedListBoxUsers_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CheckedListBoxUsers.SelectedIndexChanged
        Dim SelectedUser As String
        If GroupBoxMonitor.Enabled = False Then
            GroupBoxMonitor.Enabled = True
        End If

        If RadioButtonBackup.Checked Then
            If CheckedListBoxUsers.CheckedItems.Count > 0 Then

                ' setupGroupMigrationXML runs only when the group is about to become visible.
                ' Later clicks therefore keep the XML choices already made.
                If USMTToolStripMenuItem.Checked Then
                    If GroupMigrationXML.Visible = False Then
                        setupGroupMigrationXML()
                    End If
                    GroupMigrationXML.Visible = True
                    ' Items(0) exists here because at least one item is checked. When the first
                    ' entry is "/AllUsers", it is forced checked, and the items after it are
                    ' treated as filter options.
                    SelectedUser = CheckedListBoxUsers.Items(0)
                    If SelectedUser = "/AllUsers" Then
                        CheckedListBoxUsers.SetItemChecked(0, True)
                        ' In USMT mode, items 2 to 4 are the "last logged in" limits, and any two
                        ' of them checked together count as a conflict. For example, checking
                        ' items 2 and 4 shows the message and then clears all three.
                        If CheckedListBoxUsers.GetItemChecked(2) = True And CheckedListBoxUsers.GetItemChecked(3) = True Or
                           CheckedListBoxUsers.GetItemChecked(2) = True And CheckedListBoxUsers.GetItemChecked(4) = True Or
                           CheckedListBoxUsers.GetItemChecked(3) = True And CheckedListBoxUsers.GetItemChecked(2) = True Or
                           CheckedListBoxUsers.GetItemChecked(3) = True And CheckedListBoxUsers.GetItemChecked(4) = True Or
                           CheckedListBoxUsers.GetItemChecked(4) = True And CheckedListBoxUsers.GetItemChecked(2) = True Or
                           CheckedListBoxUsers.GetItemChecked(4) = True And CheckedListBoxUsers.GetItemChecked(3) = True Then
                            MsgBox("Please only select one 'last logged in' time limit..", , "Invalid selection")
                            CheckedListBoxUsers.SetItemChecked(2, False)
                            CheckedListBoxUsers.SetItemChecked(3, False)
                            CheckedListBoxUsers.SetItemChecked(4, False)
                        End If
                    End If
                End If

                If TransToolStripMenuItem.Checked Then
                    GroupConfigurationXmls.Visible = True
                    SelectedUser = CheckedListBoxUsers.Items(0)
                    If SelectedUser = "/AllUsers" Then
                        CheckedListBoxUsers.SetItemChecked(0, True)
                        ' In Trans mode, items 1 and 2 are local and domain users, and checking
                        ' both clears both. The time limits shift to items 3 to 5.
                        If CheckedListBoxUsers.GetItemChecked(1) = True And CheckedListBoxUsers.GetItemChecked(2) = True Then
                            MsgBox("Selecting both Local- and Domain users will exclude all users..", , "Invalid selection - All excluded")
                            CheckedListBoxUsers.SetItemChecked(1, False)
                            CheckedListBoxUsers.SetItemChecked(2, False)
                        End If
                        If CheckedListBoxUsers.GetItemChecked(3) = True And CheckedListBoxUsers.GetItemChecked(4) = True Or
                            CheckedListBoxUsers.GetItemChecked(3) = True And CheckedListBoxUsers.GetItemChecked(5) = True Or
                            CheckedListBoxUsers.GetItemChecked(4) = True And CheckedListBoxUsers.GetItemChecked(3) = True Or
                            CheckedListBoxUsers.GetItemChecked(4) = True And CheckedListBoxUsers.GetItemChecked(5) = True Or
                            CheckedListBoxUsers.GetItemChecked(5) = True And CheckedListBoxUsers.GetItemChecked(3) = True Or
                            CheckedListBoxUsers.GetItemChecked(5) = True And CheckedListBoxUsers.GetItemChecked(4) = True Then
                            MsgBox("Please only select one 'last logged in' time limit..", , "Invalid selection")
                            CheckedListBoxUsers.SetItemChecked(3, False)
                            CheckedListBoxUsers.SetItemChecked(4, False)
                            CheckedListBoxUsers.SetItemChecked(5, False)
                        End If
                    End If

                End If
                ' The command line is rebuilt only while at least one user is checked in backup
                ' mode.
                BuildUSMTCommandLine()
            Else
                ' With no users checked, every option group is hidden and Start is disabled, so a
                ' backup cannot begin without a user.
                GroupMigrationXML.Visible = False
                GroupboxEncryptedFiles.Visible = False
                GroupBoxVHDbackup.Visible = False
                GroupConfigurationXmls.Visible = False
                ButtonStartBackup.Enabled = False
            End If
            ' Returns early so that the restore branch is never evaluated in backup mode.
            Return
        ElseIf RadioButtonRestore.Checked Then
            ' Restore mode enables the target-PC group once any user is checked. The USMT-only
            ' controls are shown only when the USMT menu item is checked.
            If CheckedListBoxUsers.CheckedItems.Count > 0 Then
                GroupBoxPCtoRestoreTo.Enabled = True
                If USMTToolStripMenuItem.Checked Then
                    GroupBoxRestoredLocalUsers.Visible = True
                End If

                GroupboxEncryptedFiles.Visible = False
                GroupBoxVHDbackup.Visible = False
                If USMTToolStripMenuItem.Checked Then
                    ButtonShowRestoreXMLs.Visible = True
                End If

                GroupboxMD.Visible = True
                ' The CU group appears only for exactly one checked user in USMT mode. For
                ' example, two users, or any number in Trans mode, hide it.
                If CheckedListBoxUsers.CheckedItems.Count = 1 And USMTToolStripMenuItem.Checked Then
                    GroupboxCU.Visible = True
                Else
                    GroupboxCU.Visible = False
                End If

            Else
                ' Unchecking the last user hides every restore option group and disables the
                ' target-PC group.
                GroupBoxPCtoRestoreTo.Enabled = False
                GroupBoxRestoredLocalUsers.Visible = False
                GroupboxEncryptedFiles.Visible = False
                GroupBoxVHDbackup.Visible = False
                GroupConfigurationXmls.Visible = False
                ButtonShowRestoreXMLs.Visible = False
                GroupboxMigrationrestoreXMLfiles.Visible = False
                GroupboxMD.Visible = False
                GroupboxCU.Visible = False

                ' Restore Start is disabled only when the LoadDomainPCs registry value is "1".
                ' Otherwise the button keeps its current state.
                If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "LoadDomainPCs", Nothing) = "1" Then
                    ButtonStartRestore.Enabled = False

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Opens the About form modelessly, so the main form stays usable.
    ''' </summary>
    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click
        UPCAbout.Show()

    End Sub
End Class
