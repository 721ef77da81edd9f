' Keeps the form's migration options consistent and turns them into a command line for either USMT
' (scanstate/loadstate) or MigrationManager.exe, depending on whether USMTToolStripMenuItem or
' TransToolStripMenuItem is checked. The XML-list, combo-box and VHD handlers adjust selections or
' shared fields and then call BuildUSMTCommandLine. That method reads most of the form's controls
' and writes USMTcommandline, TranXitionCommandline and TextBoxUSMTCommandLine.
' MakeUsersListfromLog fills the user list from a stored backup and sets OldDomain, which the
' restore command later uses for domain mapping. LoadProgressBar and TimerProgress_Tick share
' progressCount to drive a progress bar that gives up after 100 ticks.
Imports System.Runtime.InteropServices
Imports System.Net.Mail
Imports System.IO
Imports Microsoft.Win32

Partial Public Class UPCmain
    Inherits Form

    ''' <summary>
    ''' Works in two passes. The first pass records which known XML files are checked. The second
    ''' pass unchecks the files that conflict with them. Because the flags are not refreshed between
    ''' passes, the warning below still fires even after a conflicting item has already been
    ''' unchecked. Example: if MigUser_Profile_Only and MigUser_Including_Downloads are both
    ''' checked, each one's flag unchecks the other, so both end up unchecked.
    ''' </summary>
    Private Sub CheckedListBoxXML_SelectedIndexChanged_1(sender As Object, e As EventArgs) Handles CheckedListBoxXML.SelectedIndexChanged
        Dim bSelectedXMLmigUser, bSelectedXMLmigUserOnly, bSelectedXMLmigUserAndDownloads, bSelectedXMLmigDocs As Boolean
        Dim bSelectedMigApp, bSelectedMigAppOffice, bSelectedXMLwin10, bSelectedXMLwin7Win8 As Boolean
        bSelectedXMLmigUser = False
        bSelectedXMLmigUserOnly = False
        bSelectedXMLmigUserAndDownloads = False
        bSelectedXMLmigDocs = False
        bSelectedXMLwin10 = False
        bSelectedXMLwin7Win8 = False
        bSelectedMigApp = False
        bSelectedMigAppOffice = False
        Dim CheckedFiles As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckedXMLfiles", Nothing)
        ' The saved list matters only in the Win10 and sticky-notes conflict branch below, where
        ' it decides which of the two files to re-check. When nothing is saved, or the saved text
        ' has no ".XML", a default list is used.
        If CheckedFiles Is Nothing OrElse CheckedFiles.ToUpper.Contains(".XML") = False Then CheckedFiles = "MIGAPP.XML MIGUSER.XML EXCLUDESYSTEMFOLDERS.XML"
        For I = 0 To CheckedListBoxXML.Items.Count - 1
            ' The match tests whether the uppercase item text contains the file name, not whether
            ' it equals it. Each test also requires the item to be checked.
            If CheckedListBoxXML.Items(I).ToString.ToUpper.IndexOf("MIGUSER.XML") <> -1 And CheckedListBoxXML.GetItemCheckState(I) = CheckState.Checked Then bSelectedXMLmigUser = True
            If CheckedListBoxXML.Items(I).ToString.ToUpper.IndexOf("MIGUSER_PROFILE_ONLY.XML") <> -1 And CheckedListBoxXML.GetItemCheckState(I) = CheckState.Checked Then bSelectedXMLmigUserOnly = True
            If CheckedListBoxXML.Items(I).ToString.ToUpper.IndexOf("MIGUSER_INCLUDING_DOWNLOADS.XML") <> -1 And CheckedListBoxXML.GetItemCheckState(I) = CheckState.Checked Then bSelectedXMLmigUserAndDownloads = True
            If CheckedListBoxXML.Items(I).ToString.ToUpper.IndexOf("MIGDOCS.XML") <> -1 And CheckedListBoxXML.GetItemCheckState(I) = CheckState.Checked Then bSelectedXMLmigDocs = True
            If CheckedListBoxXML.Items(I).ToString.ToUpper.IndexOf("WIN10.XML") <> -1 And CheckedListBoxXML.GetItemCheckState(I) = CheckState.Checked Then bSelectedXMLwin10 = True
            If CheckedListBoxXML.Items(I).ToString.ToUpper.IndexOf("WIN7AND8TOWIN10STICKYNOTES.XML") <> -1 And CheckedListBoxXML.GetItemCheckState(I) = CheckState.Checked Then bSelectedXMLwin7Win8 = True
            If CheckedListBoxXML.Items(I).ToString.ToUpper.IndexOf("MIGAPP.XML") <> -1 And CheckedListBoxXML.GetItemCheckState(I) = CheckState.Checked Then bSelectedMigApp = True
            If CheckedListBoxXML.Items(I).ToString.ToUpper.IndexOf("MIGAPPO2019.XML") <> -1 And CheckedListBoxXML.GetItemCheckState(I) = CheckState.Checked Then bSelectedMigAppOffice = True
        Next
        For I = 0 To CheckedListBoxXML.Items.Count - 1
            ' MigUser.xml is never unchecked here. It wins over MigDocs, Profile_Only and
            ' Including_Downloads, and MigApp.xml wins over MigAppO2019.xml in the same way.
            If CheckedListBoxXML.Items(I).ToString.ToUpper.IndexOf("MIGDOCS.XML") <> -1 And CheckedListBoxXML.GetItemCheckState(I) = CheckState.Checked And (bSelectedXMLmigUser Or bSelectedXMLmigUserOnly Or bSelectedXMLmigUserAndDownloads) Then CheckedListBoxXML.SetItemChecked(I, False)
            If CheckedListBoxXML.Items(I).ToString.ToUpper.IndexOf("MIGUSER_PROFILE_ONLY.XML") <> -1 And CheckedListBoxXML.GetItemCheckState(I) = CheckState.Checked And (bSelectedXMLmigUser Or bSelectedXMLmigUserAndDownloads Or bSelectedXMLmigDocs) Then CheckedListBoxXML.SetItemChecked(I, False)
            If CheckedListBoxXML.Items(I).ToString.ToUpper.IndexOf("MIGUSER_INCLUDING_DOWNLOADS.XML") <> -1 And CheckedListBoxXML.GetItemCheckState(I) = CheckState.Checked And (bSelectedXMLmigUser Or bSelectedXMLmigUserOnly Or bSelectedXMLmigDocs) Then CheckedListBoxXML.SetItemChecked(I, False)
            If CheckedListBoxXML.Items(I).ToString.ToUpper.IndexOf("MIGAPPO2019.XML") <> -1 And CheckedListBoxXML.GetItemCheckState(I) = CheckState.Checked And bSelectedMigApp Then CheckedListBoxXML.SetItemChecked(I, False)

        Next

        ' The message reflects the state before the second pass. When both the MigApp conflict and
        ' a MigUser-family conflict exist, only the MigApp message is shown.
        If (bSelectedXMLmigUser = True And (bSelectedXMLmigDocs = True Or bSelectedXMLmigUserAndDownloads = True Or bSelectedXMLmigUserOnly = True)) Or (bSelectedXMLmigUserAndDownloads = True And (bSelectedXMLmigDocs = True Or bSelectedXMLmigUserOnly = True)) Or (bSelectedXMLmigUserOnly = True And bSelectedXMLmigDocs = True) Or (bSelectedMigApp = True And bSelectedMigAppOffice = True) Then
            If bSelectedMigApp = True And bSelectedMigAppOffice = True Then
                MsgBox("Do not use 'MigApp.xml' and the Beta 'MigAppO2019.xml' at the same time!" + vbNewLine + vbNewLine + _
                       "Google Search 'understanding-migration-xml-files' for better understanding on XML files.")
            Else
                MsgBox("Do not use 'MigUser.xml', 'MigUser_Including_Downloads.xml', " + vbNewLine + _
                       "'MigUser__Profile_Only', and 'MigDocs.xml' at the same time!" + vbNewLine + _
                       vbNewLine + _
                       "MigDocs.xml can replace 'MigUser.xml' for more thorough scans." + vbNewLine + _
                       "'MigUser.xml' only scans the system for a limited list of file types. " + vbNewLine + _
                       "Edit 'MigUser.xml' to see more" + vbNewLine + _
                       "'MigUser_Profile_Only.xml' migrates user data in the Profile folder ONLY." + vbNewLine + _
                       vbNewLine + _
                       "Please deselect 'MigUser.xml' to select 'MigUser_Profile_Only.xml', " + _
                       "'MigUser_Including_Downloads.xml' or 'MigDocs.xml'. ")

            End If

        End If
        ' Unlike the other conflicts, this one is resolved by re-checking only the file that fits
        ' the running Windows version and that was also in the saved list.
        If bSelectedXMLwin10 = True And bSelectedXMLwin7Win8 = True Then
            MsgBox("Do not use 'Win10.xml' and 'Win7and8toWin10StickyNotes.xml' at the same time!" + vbNewLine + vbNewLine + _
                   "'Win10.xml' is for Windows 10 and 'Win7and8toWin10StickyNotes.xml' is for previous Windows versions.")

            For I = 0 To CheckedListBoxXML.Items.Count - 1
                ' Example: WindowsVer "10.0.19045" with a saved list containing "WIN10.XML" leaves
                ' Win10.xml checked and the sticky-notes file unchecked. If the saved list names
                ' neither file, both end up unchecked.
                If CheckedListBoxXML.Items(I).ToString.ToUpper.IndexOf("WIN10.XML") <> -1 And WindowsVer.Contains("10.") = True And CheckedFiles.ToUpper.Contains("WIN10.XML") Then
                    CheckedListBoxXML.SetItemChecked(I, True)
                Else
                    If CheckedListBoxXML.Items(I).ToString.ToUpper.IndexOf("WIN10.XML") <> -1 Then
                        CheckedListBoxXML.SetItemChecked(I, False)
                    End If
                End If

                If CheckedListBoxXML.Items(I).ToString.ToUpper.IndexOf("WIN7AND8TOWIN10STICKYNOTES.XML") <> -1 And WindowsVer.Contains("10.") = False And CheckedFiles.ToUpper.Contains("WIN7AND8TOWIN10STICKYNOTES.XML") Then
                    CheckedListBoxXML.SetItemChecked(I, True)
                Else
                    If CheckedListBoxXML.Items(I).ToString.ToUpper.IndexOf("WIN7AND8TOWIN10STICKYNOTES.XML") <> -1 Then
                        CheckedListBoxXML.SetItemChecked(I, False)
                    End If
                End If

            Next
        End If
        ' Rebuilt after every change so the displayed command always matches the current check
        ' states.
        BuildUSMTCommandLine()


    End Sub

    ''' <summary>
    ''' Derives UPCstoreShare and UPCstoreBaseFolder from a UNC store path, and only while the
    ''' checkbox is checked. The text is expected to start with \\server\share.
    ''' </summary>
    Private Sub CheckBoxVHDbackup_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxVHDbackup.CheckedChanged
        ' Cleared first so that an unchecked box or a non-UNC path leaves no stale base folder.
        UPCstoreBaseFolder = ""
        If CheckBoxVHDbackup.Checked = True And TextBoxUPCStoreFolder.Text.Contains("\\") Then
            ' VHDCheckedBefore limits the explanation to the first check while the field stays
            ' True. The explanation is skipped entirely when full VHD backup is the default.
            If VHDCheckedBefore = False And CheckBoxFullVHDdefault.Checked = False Then
                MsgBox("Checking the 'Create full VHD disk backup' will create a full disk backup on the storage location." + vbNewLine + _
                "The VHD backup is an optional extra precaution." + vbNewLine + vbNewLine + _
                "Note that this is both a space, and time consuming option")
                VHDCheckedBefore = True
            End If

            ' Example: "\\srv\share\a\b" splits into "", "", "srv", "share", "a", "b". This gives
            ' UPCstoreShare "\\srv\share" and UPCstoreBaseFolder "a\b\" (with a trailing
            ' backslash).
            Dim dirs As String() = TextBoxUPCStoreFolder.Text.Split("\")
            UPCstoreShare = "\\" + dirs(2) + "\" + dirs(3)
            Dim a As Integer
            For a = 4 To dirs.Length - 1
                UPCstoreBaseFolder = UPCstoreBaseFolder & dirs(a) & "\"
            Next
        End If
    End Sub

    ''' <summary>
    ''' Saves the checked users as one uppercase string padded with spaces on both sides, e.g. "
    ''' USER1 USER2 ".
    ''' </summary>
    Private Sub ButtonSelectedUserDefaults_Click(sender As Object, e As EventArgs) Handles ButtonSelectedUserDefaults.Click
        Dim Selecteduser As String = " "
        For Each itmChecked As Object In CheckedListBoxUsers.CheckedItems
            Selecteduser = Selecteduser & itmChecked.ToString.ToUpper & " "
        Next
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckedUserSettings", Selecteduser)
    End Sub

    ''' <summary>
    ''' The command line is rebuilt before saving. The selection is persisted only when it looks
    ''' like an XML file name.
    ''' </summary>
    Private Sub ComboBoxTranxitionXMLs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxTranxitionXMLs.SelectedIndexChanged
        BuildUSMTCommandLine()
        If ComboBoxTranxitionXMLs.SelectedItem.ToString.ToUpper.Contains(".XML") Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral",
                                          "XMLdefaultSelected",
                                          ComboBoxTranxitionXMLs.SelectedItem.ToString)

        End If
    End Sub
    ''' <summary>
    ''' Restores the XML check states from the registry. An item is checked when its uppercase text
    ''' appears anywhere in the saved string, and every other item is unchecked. Note that this
    ''' default list has two files, unlike the three-file default in the change handler.
    ''' </summary>
    Public Sub setupGroupMigrationXML()
        'REG value for last selected Checked XML files MIGAPP.XML MIGUSER.XML EXCLUDESYSTEMFOLDERS.XML
        Dim CheckedFiles As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckedXMLfiles", Nothing)
        If CheckedFiles Is Nothing OrElse CheckedFiles.ToUpper.Contains(".XML") = False Then CheckedFiles = "MIGAPP.XML MIGUSER.XML "

        For I = 0 To CheckedListBoxXML.Items.Count - 1
            If CheckedFiles.ToUpper.IndexOf(CheckedListBoxXML.Items.Item(I).ToString.ToUpper) <> -1 Then
                CheckedListBoxXML.SetItemChecked(I, True)
            Else
                CheckedListBoxXML.SetItemChecked(I, False)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each fragment below either holds a switch ending in a space or stays empty. This lets the
    ''' final concatenation join them in a fixed order without checking which are set. Backup values
    ''' are the defaults, and the restore branch overwrites them.
    ''' </summary>
    Sub BuildUSMTCommandLine()
        USMTcommandline = ""
        TextBoxUSMTCommandLine.Text = ""
        Dim UserCommandline As String = ""
        Dim IncludeUser, selecteduser, scaninject, addandMD, addandUsXML, ConfigXML, addandCU, addandLAE, MD, CU As String
        Dim addandEncryptpwd, addandEncrypt, addandLogXML, addandProgXML, addandListXML, logscan, BackupMainFolder, RestoreMainFolder, dirFullPath, AddAutoExtractInject As String
        Dim Impersonated As Boolean = False
        TranXitionCommandline = ""
        ' The default excludes every user, so the /ui: entries added later re-include only the
        ' chosen users.
        dirFullPath = "/ue:*\* " 'exclude all users except those seleted 
        addandUsXML = ""
        ConfigXML = ""
        IncludeUser = ""
        addandListXML = ""
        addandLogXML = ""
        addandProgXML = ""
        addandEncrypt = ""
        addandEncryptpwd = ""
        IncludeUser = ""
        selecteduser = ""
        AddAutoExtractInject = ""
        scaninject = "scanstate "
        logscan = "\USMTscan.log"
        addandMD = " /o /localonly /c "
        addandCU = ""
        addandLAE = ""
        MD = ""
        CU = ""
        BackupMainFolder = ""
        If CheckedListBoxUsers.Items.Count > 0 Then
            ' When the first list item is "/AllUsers", the items are option switches chosen by
            ' fixed position rather than user names. Indexes 1–4 are used for USMT and 0–5 for
            ' MigrationManager, so the list order must match these indexes.
            If RadioButtonBackup.Checked = True And CStr(CheckedListBoxUsers.Items(0)) = "/AllUsers" Then
                If USMTToolStripMenuItem.Checked = True Then
                    ' A blank replaces the exclude-all switch, so every user is captured except
                    ' those removed by the /ue and /uel options.
                    dirFullPath = " " 'No exclude all users if no other choice has been made
                    If CheckedListBoxUsers.GetItemChecked(1) = True Then IncludeUser = "/ue:%computername%\* "
                    If CheckedListBoxUsers.GetItemChecked(2) = True Then IncludeUser = IncludeUser + "/uel:10 "
                    If CheckedListBoxUsers.GetItemChecked(3) = True Then IncludeUser = IncludeUser + "/uel:30 "
                    If CheckedListBoxUsers.GetItemChecked(4) = True Then IncludeUser = IncludeUser + "/uel:60 "
                    '/uel: <NumberOfDays> Excludes users that have not logged on in the specified number of days or more.
                    '[/ue: <MachineName>\<UserName>] Specifies a user to exclude. Wildcard characters can be used
                ElseIf TransToolStripMenuItem.Checked = True Then
                    If CheckedListBoxUsers.GetItemChecked(0) = True Then UserCommandline = "/AllUsers "
                    If CheckedListBoxUsers.GetItemChecked(1) = True Then UserCommandline = UserCommandline + "/ExcludeDomain " + Domain + " "
                    If CheckedListBoxUsers.GetItemChecked(2) = True Then UserCommandline = UserCommandline + "/ExcludeLocal "
                    If CheckedListBoxUsers.GetItemChecked(3) = True Then UserCommandline = UserCommandline + "/ExcludeNotLoggedIn 10 "
                    If CheckedListBoxUsers.GetItemChecked(4) = True Then UserCommandline = UserCommandline + "/ExcludeNotLoggedIn 30 "
                    If CheckedListBoxUsers.GetItemChecked(5) = True Then UserCommandline = UserCommandline + "/ExcludeNotLoggedIn 60 "
                End If
            Else
                ' Otherwise every checked item is a user. selecteduser ends up as the last one
                ' checked, which is used by /MU only when exactly one user is checked.
                UserCommandline = "/INCLUDEUSER "
                For Each FoundUser In CheckedListBoxUsers.CheckedItems
                    ' InStr returns 0 when "(" is missing, and 0 compares equal to Nothing. This
                    ' branch therefore handles items that contain a parenthesis.
                    If InStr(1, FoundUser.ToString, "(") <> Nothing Then
                        IncludeUser = IncludeUser + "/ui:" + FoundUser.ToString.Substring(InStr(1, FoundUser.ToString, ")") + 1) + " "
                        selecteduser = FoundUser.ToString.Substring(InStr(1, FoundUser.ToString, ")") + 1)
                    Else
                        IncludeUser = IncludeUser + "/ui:" + Quote + FoundUser.ToString + Quote + " "
                        UserCommandline = UserCommandline + Quote + FoundUser.ToString + Quote + " "
                        selecteduser = FoundUser.ToString
                    End If
                Next
            End If
        End If

        If CheckBoxEncrypt.Checked = True Then
            ' An empty password turns encryption off, both on the form and in the saved registry
            ' setting, instead of emitting a key-less switch.
            If TextBoxEncryptPassword.Text = "" Then
                CheckBoxEncrypt.Checked = False
                addandEncrypt = ""
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckBoxEncrypt", "0")
            ElseIf RadioButtonBackup.Checked = True Then 'Backup
                addandEncrypt = "/encrypt /key:" & Quote & TextBoxEncryptPassword.Text & Quote + " "
            ElseIf RadioButtonRestore.Checked = True Then 'Restore
                addandEncrypt = "/decrypt /key:" & Quote & TextBoxEncryptPassword.Text & Quote + " "
            End If
        Else
            addandEncrypt = ""
        End If
        If RadioButtonBackup.Checked = True Then
            ' Backup sets are stored as <store>\UPC-<PCNAME>\<dateStr>. The list file, progress
            ' log and scan log all live in this folder.
            BackupMainFolder = TextBoxUPCStoreFolder.Text.TrimEnd("\") + "\UPC-" + ComboBoxPCs.Text.ToUpper + "\" + dateStr
            ' Used only in the MigrationManager command line.
            AddAutoExtractInject = " /AUTOEXTRACT"
            If CheckedListBoxUsers.CheckedItems.Count > 0 Then
                If USMTToolStripMenuItem.Checked = True Then
                    GroupboxEncryptedFiles.Visible = True
                End If

                If USMTToolStripMenuItem.Checked = True Then
                    GroupBoxVHDbackup.Visible = True
                End If
                If CheckBoxFullVHDdefault.Checked = True Then
                    CheckBoxVHDbackup.Checked = True
                End If
                If TransToolStripMenuItem.Checked = True Then
                    GroupConfigurationXmls.Visible = True
                End If
                ' An unset SelectedItem compares equal to "" here, so both combo boxes fall back
                ' to /efs:decryptcopy.
                If ComboBoxEncryptedfiles.SelectedItem = "" Then
                    ComboBoxEncryptedfiles.SelectedItem = "/efs:decryptcopy"
                End If
                If ComboBoxEncryptedfilesDefault.SelectedItem = "" Then
                    ComboBoxEncryptedfilesDefault.SelectedItem = "/efs:decryptcopy"
                End If
                ButtonStartBackup.Enabled = True
                addandEncryptpwd = ComboBoxEncryptedfiles.Text
                For Each strXML In CheckedListBoxXML.CheckedItems

                    ' Config.xml must match exactly, ignoring case. It becomes the /config switch,
                    ' and every other checked file becomes an /i: entry.
                    If strXML.ToString.ToUpper = "CONFIG.XML" Then
                        ConfigXML = "/config:" & Quote & "Config.xml" & Quote & " "
                    End If

                    If strXML.ToString.ToUpper <> "CONFIG.XML" Then
                        addandUsXML = addandUsXML + "/i:" & Quote & strXML.ToString & Quote + " " 'Migrate user's files and settings
                    End If

                Next

                addandListXML = "/listfiles:" & Quote + BackupMainFolder + "\FilesList.log" & Quote + " "

                ' In backup, /vsc and /o are always present. /c is added for continue-on-errors
                ' and /localonly for ignoring network drives; for example, both checked gives "
                ' /vsc /o /localonly /c ".
                If CheckBoxContinueOnErrors.Checked = True And CheckBoxIgnoreNetworkDrives.Checked = True Then
                    addandMD = " /vsc /o /localonly /c "
                ElseIf CheckBoxContinueOnErrors.Checked = True And CheckBoxIgnoreNetworkDrives.Checked = False Then
                    addandMD = " /vsc /o /c "
                ElseIf CheckBoxContinueOnErrors.Checked = False And CheckBoxIgnoreNetworkDrives.Checked = True Then
                    addandMD = " /vsc /o /localonly "
                Else
                    addandMD = " /vsc /o "
                End If

            Else 'no User to save
                ' With no users checked, the start button is disabled and the command assembly at
                ' the end is skipped.
                GroupBoxVHDbackup.Visible = False
                GroupboxEncryptedFiles.Visible = False
                ButtonStartBackup.Enabled = False
            End If
            ' Set even when no user is checked, but those values are used only if users are
            ' checked.
            addandProgXML = "/progress:" + Quote & BackupMainFolder & "\USMTprog.log" & Quote & " "
            addandLogXML = "/l:" & Quote + BackupMainFolder + logscan + Quote + " " 'Modifies the name or location of the log file.
        End If ' backups
        If RadioButtonRestore.Checked = True Then
            AddAutoExtractInject = " /AUTOINJECT"

            ' Impersonation starts only for remote credential options 2 and 3. This lets the
            ' existence check on the store folder run under those credentials; it is ended after
            ' all folder work below.
            Dim Cred As Impersonator = New Impersonator(Domain & "\" & TextBoxUsername.Text, TextBoxPassword.Text)

            If (RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True) Then
                Cred.BeginImpersonation()
                Impersonated = True
            End If
            ' Restore reads the chosen backup set of the chosen source PC, while its logs go to a
            ' dated "restored" folder under the target PC.
            BackupMainFolder = TextBoxUPCStoreFolder.Text.TrimEnd("\") + "\UPC-" + ComboBoxBackedUpPCs.Text + "\" + ComboBoxBackupSet.Text



            ' All restore-specific fragments are set only when the backup-set folder exists.
            If My.Computer.FileSystem.DirectoryExists(BackupMainFolder) Then
                RestoreMainFolder = TextBoxUPCStoreFolder.Text.TrimEnd("\") + "\UPC-" + ComboBoxPcToRestoreTo.Text + "\" + dateStr + "\restored"
                ' A /MU user mapping is possible only with exactly one checked user, since it maps
                ' selecteduser. With several users, the option is hidden and reset.
                If CheckedListBoxUsers.CheckedItems.Count = 1 Then
                    If USMTToolStripMenuItem.Checked = True Then
                        GroupboxCU.Visible = True
                    End If
                    If CheckBoxCU.Checked = True Then
                        If TextBoxCU.Text = "" Then
                            CheckBoxCU.Checked = False
                            TextBoxCU.Text = ""
                        Else
                            ' The new domain is taken from the TextBoxMD field. Example:
                            ' "/MU:"olduser":"NEWDOM\newuser" ".
                            CU = "/MU:" & Quote & selecteduser & Quote & ":" & Quote + TextBoxMD.Text + "\" & TextBoxCU.Text & Quote + " "
                            '/MU: <OldUser>:NewDomain\<NewUser>
                        End If
                    End If
                Else
                    GroupboxCU.Visible = False
                    CheckBoxCU.Checked = False
                    TextBoxCU.Text = ""
                End If

                ' Restoring needs at least one checked user before the target PC and domain
                ' options become available.
                If CheckedListBoxUsers.CheckedItems.Count > 0 Then
                    GroupBoxPCtoRestoreTo.Enabled = True
                    GroupboxMD.Visible = True
                    'MD
                    If CheckBoxMD.Checked = True Then
                        If TextBoxMD.Text = "" Then
                            CheckBoxMD.Checked = False
                            MD = ""
                        ElseIf CheckBoxCU.Checked = False Then
                            If USMTToolStripMenuItem.Checked = True Then
                                MD = "/MD:*:" & TextBoxMD.Text & " "
                            End If
                            If TransToolStripMenuItem.Checked = True Then
                                MD = " /Domain " & OldDomain & ":" & TextBoxMD.Text & " "
                            End If
                        End If
                    End If
                Else
                    GroupBoxPCtoRestoreTo.Enabled = False
                    GroupboxMD.Visible = False
                    CheckBoxMD.Checked = False
                    TextBoxMD.Text = ""
                    MD = ""
                End If
                ' /lac creates missing local accounts and /lae enables them; both apply only to
                ' loadstate.
                If CheckBoxCreateUserAccount.Checked = True Then
                    addandCU = "/lac "
                End If
                If CheckBoxEnableUserAccount.Checked = True Then
                    addandLAE = "/lae "
                End If

                ' Config.xml becomes /config, and Win10.xml is added only when WindowsVer contains
                ' "10". All other checked files become /i: entries.
                For Each strXML In CheckedListBoxRestoreXML.CheckedItems
                    'Config.XML can only be used with backup
                    'Win10.xml can only be used in Win10
                    If strXML.ToString.ToUpper <> "CONFIG.XML" And strXML.ToString.ToUpper <> "WIN10.XML" Then
                        addandUsXML = addandUsXML + "/i:" & Quote & strXML.ToString & Quote + " " 'Migrate user's files and settings
                    End If
                    If strXML.ToString.ToUpper = "CONFIG.XML" Then
                        ConfigXML = "/config:" & Quote & "Config.xml" & Quote & " "
                    End If
                    'Win10.xml can only be used in Win10

                    If strXML.ToString.ToUpper = "WIN10.XML" And WindowsVer.Contains("10") Then
                        addandUsXML = addandUsXML + "/i:" & Quote & strXML.ToString & Quote + " " 'Migrate user's files and settings
                    End If
                Next

                ' Switching to loadstate also switches the log file name used in the log switch
                ' below.
                scaninject = "loadstate "
                logscan = "\USMTload.log"

                ' The encrypted-files option applies only to scanstate, so it is dropped for
                ' restore.
                addandEncryptpwd = ""
                If CheckBoxContinueOnErrors.Checked = True Then
                    ' Restore uses no /vsc, /o or /localonly switches; only /c is kept when
                    ' continue-on-errors is checked.
                    addandMD = " /c "
                Else
                    addandMD = " "
                End If
                addandProgXML = "/progress:" + Quote & RestoreMainFolder & "\USMTprog.log" & Quote & " "
                addandLogXML = "/l:" & Quote + RestoreMainFolder + logscan + Quote + " " 'Modifies the name or location of the log file.
            End If
            ' The Impersonated flag ensures EndImpersonation is called only after a
            ' BeginImpersonation.
            If (RadioRemoteCred2.Checked = True Or RadioRemoteCred3.Checked = True) And Impersonated = True Then
                Cred.EndImpersonation()
            End If
        End If
        ' Without checked users, both command lines stay empty and the text box stays blank from
        ' the reset at the start.
        If CheckedListBoxUsers.CheckedItems.Count > 0 Then
            ' The store folder comes right after the scanstate or loadstate verb. The remaining
            ' switches follow in a fixed order, ending with the user include and exclude switches
            ' and the EFS option.
            USMTcommandline = scaninject + Quote + BackupMainFolder + Quote + " " + addandUsXML + ConfigXML + addandCU + addandLAE + addandEncrypt + addandProgXML + addandLogXML + addandListXML + addandMD + MD + CU + dirFullPath + IncludeUser + addandEncryptpwd

            DestPath = "c:\programdata\UPCentral\MigrationManager\"

            If TransToolStripMenuItem.Checked = True Then
                ' MigrationManager gets only the extract or inject mode, the selected
                ' configuration XML, the quoted datastore folder, the user switches and the domain
                ' mapping. The USMT fragments are not used in this mode.
                TranXitionCommandline = "Start /WAIT " + DestPath + "MigrationManager.exe" + AddAutoExtractInject + " /config " + DestPath & ComboBoxTranxitionXMLs.SelectedItem & " /DATASTORE " & Quote & BackupMainFolder & Quote & " " & UserCommandline & MD
                TextBoxUSMTCommandLine.Text = TranXitionCommandline
            Else
                TextBoxUSMTCommandLine.Text = USMTcommandline
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds the users found in a stored backup to CheckedListBoxUsers and may set OldDomain. Any
    ''' failure is reported in a message box, and the built-in account filter still runs afterwards.
    ''' </summary>
    Public Sub MakeUsersListfromLog(pathToLogFile As String, Computername As String)
        Dim SplitEntity() As String
        Try
            If TransToolStripMenuItem.Checked = True Then
                ' Only subfolders of <path>\<Computername>_Ext are used, in creation-time order. A
                ' later folder with a foreign prefix therefore overwrites OldDomain set by an
                ' earlier one.
                Dim dirs = New IO.DirectoryInfo(pathToLogFile & "\" & Computername & "_Ext").GetDirectories()
                Dim dirs2 = From EachFolder In dirs Order By EachFolder.CreationTime

                For Each dir As IO.DirectoryInfo In dirs2

                    If dir.Name.Contains("_") Then

                        ' Every underscore becomes a backslash, e.g. "CORP_jdoe" → "CORP\jdoe".
                        ' The part before the first underscore counts as a domain only when it
                        ' differs from the computer name.
                        CheckedListBoxUsers.Items.Add(Replace(dir.Name, "_", "\"))
                        SplitEntity = dir.Name.Split(Convert.ToChar("_"))
                        If SplitEntity(0).ToUpper <> Computername.ToUpper Then
                            OldDomain = SplitEntity(0)
                        End If


                    End If
                Next
            ElseIf USMTToolStripMenuItem.Checked = True Then
                ' The user names come from USMT's progress log in the backup folder. Lines are
                ' used only if they mention detectedUser and also say "includedInMigration, Yes".
                Dim pathToFile As String = pathToLogFile + "\USMTprog.log"


                If My.Computer.FileSystem.FileExists(pathToFile) Then
                    Using strScanLog1 As New IO.StreamReader(pathToFile)
                        Dim LogLine As String
                        Dim LineEndpos As String
                        Dim LineStartPos As String

                        While strScanLog1.Peek <> -1
                            LogLine = strScanLog1.ReadLine + vbNewLine
                            If InStr(1, LogLine, "detectedUser") <> Nothing Then
                                If InStr(1, LogLine, "includedInMigration, Yes") <> Nothing Then
                                    ' InStr is 1-based and Substring is 0-based. Adding 13 skips
                                    ' the 12-character "detectedUser" plus the two characters
                                    ' after it, and subtracting 3 drops the two characters before
                                    ' "includedInMigration". Example: "detectedUser, CORP\jdoe,
                                    ' includedInMigration, Yes" yields "CORP\jdoe".
                                    LineStartPos = InStr(1, LogLine, "detectedUser") + 13
                                    LineEndpos = InStr(LogLine, "includedInMigration, Yes") - 3
                                    CheckedListBoxUsers.Items.Add(LogLine.Substring(LineStartPos, (LineEndpos - LineStartPos)))

                                    ' A name with a backslash gives a domain candidate, which
                                    ' becomes OldDomain unless it equals the computer name.
                                    If LogLine.Substring(LineStartPos, (LineEndpos - LineStartPos)).Contains("\") Then
                                        SplitEntity = LogLine.Substring(LineStartPos, (LineEndpos - LineStartPos)).Split(Convert.ToChar("\"))
                                        If SplitEntity(0).ToUpper <> Computername.ToUpper Then
                                            OldDomain = SplitEntity(0)
                                        End If
                                    End If

                                End If
                            End If
                        End While
                    End Using
                End If
            End If
        Catch ex As Exception


            MsgBox("error " + ex.Message)
        End Try
        ' Removes built-in service accounts, including localized spellings, plus a bare "\" entry.
        ' Names not in the list are simply not found, so no error is raised.
        If CheckedListBoxUsers.Items.Count > 0 Then
            CheckedListBoxUsers.Items.Remove("NT AUTHORITY\SYSTEM")
            CheckedListBoxUsers.Items.Remove("NT AUTHORITY\LOCAL SERVICE")
            CheckedListBoxUsers.Items.Remove("NT AUTHORITY\LOKAL TJENESTE")
            CheckedListBoxUsers.Items.Remove("NT AUTHORITY\NETWORK SERVICE")
            CheckedListBoxUsers.Items.Remove("NT AUTHORITY\NETVÆRKSTJENESTE")
            CheckedListBoxUsers.Items.Remove("systemprofile")
            CheckedListBoxUsers.Items.Remove("LocalService")
            CheckedListBoxUsers.Items.Remove("NetworkService")
            CheckedListBoxUsers.Items.Remove("\")
        End If
    End Sub

    ''' <summary>
    ''' Each tick advances progressCount by one. At 100 ticks the timer stops, the bar is unloaded,
    ''' a timeout is reported, and the buttons of the current mode (backup or restore) are enabled
    ''' again.
    ''' </summary>
    Private Sub TimerProgress_Tick(sender As Object, e As EventArgs) Handles TimerProgress.Tick
        If progressCount = 100 Then
            TimerProgress.Stop()
            UnloadProgressBar()
            MsgBox("PSEXEC Running UPC tool failed or did not run. Stopped with a time out and was terminated.")
            If RadioButtonBackup.Checked = True Then
                ButtonListUsers.Enabled = True
                ButtonStartBackup.Enabled = True
            Else

                GroupBoxPCtoRestoreTo.Enabled = True

            End If
        End If
        ' This still runs on the timeout tick, so the bar shows 100 and the counter moves past it.
        ProgressBar1.Value = progressCount
        Refresh()
        progressCount = progressCount + 1
    End Sub
    ''' <summary>
    ''' Resets the shared counter before starting the timer, so the timeout in TimerProgress_Tick is
    ''' counted from this call.
    ''' </summary>
    Public Sub LoadProgressBar()
        progressCount = 0
        ProgressBar1.Value = 0
        LabelWhatIsRunning.Visible = True
        ProgressBar1.Visible = True
        TimerProgress.Start()
        Refresh()
    End Sub
End Class
