' Runs the main form's startup. The Load handler first puts the controls into an idle state, reads
' settings under HKCU\SOFTWARE\UPcentral, checks the activation serial and chooses between USMT
' and Tranxition wording. It then starts TimerStartup2. Timers tick through the message loop, so
' the slower work waits until Load has returned. TimerStartup2 shows the progress bar and starts
' TimerStartup, which runs once: it refreshes the tools folder when the stored version differs,
' fills the store-folder list, checks the remote credentials against the domain and loads domain
' PCs. Only when that tick reaches its end are the backup and restore choices enabled.
Imports Microsoft.VisualBasic.Devices
Imports System.Net
Imports System.DirectoryServices
Imports System.ComponentModel
Imports Microsoft.Win32


Partial Public Class UPCmain
    Inherits System.Windows.Forms.Form

    Dim osInfo As OperatingSystem = Environment.OSVersion

    Private TimerMonitorRunningCheck As Boolean = False
    Private VHDCheckedBefore As Boolean = False
    Private Trial As Boolean = False
    Private MigrationsLogFolder As String = "c:\programdata\UPCentral"
    ''' <summary>
    ''' Field initializers run once, when the form is built, so Datonu and the strings made from it
    ''' keep that day's date even if the form stays open past midnight.
    ''' </summary>
    Public Dato As Date = CDate("2021-03-30")
    Public datoUdlStr As String = Dato.ToString("yyyy-MM-dd")
    Public Datonu As Date = Date.Today
    Public dateStr As String = Datonu.ToString("yyyy-MM-dd")
    ''' <summary>
    ''' Has no separators, so the serial check can compare it as a plain number with an expiry in
    ''' the same yyyyMMdd form.
    ''' </summary>
    Public dateStrSerialCheck As String = Datonu.ToString("yyyyMMdd")
    Public DatoOutdated As Date = CDate("2021-05-30")
    Public DatoOutdatedStr As String = DatoOutdated.ToString("yyyy-MM-dd")
    ''' <summary>
    ''' Compared with the UPCver registry value in TimerStartup_Tick to decide whether the tools
    ''' folder must be refreshed, and shown in the window title.
    ''' </summary>
    Public UPCver As String = "2.5.24H2.0"

    Public Sub New()
        InitializeComponent()
    End Sub


    Private Sub UPCmain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Turns off the check that throws when a thread other than the UI thread touches a
        ' control.
        CheckForIllegalCrossThreadCalls = False
        TimerWaitCount = 0
        WaitOneMore = 0
        RadioButtonBackup.Enabled = False
        RadioButtonRestore.Enabled = False
        GroupBoxBackupPC.Enabled = False
        ComboBoxBackedUpPCs.Visible = False
        ButtonStartBackup.Enabled = False
        ComboBoxBackupSet.Visible = False
        GroupboxEncryptedFiles.Visible = False
        GroupBoxVHDbackup.Visible = False
        GroupConfigurationXmls.Visible = False
        LabelWhatIsRunning.Visible = False
        ProgressBar1.Visible = False
        GroupBoxRemoteCon.Enabled = False
        LabelRemoteAdminINFO.Visible = False
        GroupBoxFileLocations.Enabled = False
        LabelFileLocationINFO.Visible = False
        LabelCheckingTargetPC.Visible = False
        LabelDegraded.Visible = False
        ButtonSelectedUserDefaults.Visible = False
        ButtonStartRestore.Enabled = False
        NumberOfBackups = 0
        RadioRemoteCred2.Text = ""
        WindowsVer = ""
        Domain = Environment.UserDomainName
        RadioRemoteCred2.Text = "Other '" & Domain & "\' Domain local Admin"

        Quote = """" 'double quote

        ' Writes the EulaAccepted value that Sysinternals PsExec reads, so PsExec runs without
        ' showing its licence prompt.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\Sysinternals\PsExec", "EulaAccepted", "1", RegistryValueKind.DWord)
        ' CInt of a missing value (Nothing) gives 0, so a fresh profile counts as a first run here
        ' and again in TimerStartup_Tick.
        Dim UPCfirstrun As Integer = CInt(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "NotFirstRun", Nothing))

        ' On a first run, defaults the domain-PC loading option to on, before it is read back at
        ' the menu setup further down.
        If Not UPCfirstrun = 1 Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "LoadDomainPCs", "1")
        End If

        TranxitionVer = 0
        ' Without the USMT_x64_v10 folder beside the program, the app is forced into Tranxition
        ' mode and the mode menu is hidden. TranxitionVer = -1 later stops TimerStartup_Tick from
        ' copying the USMT folders.
        If Not My.Computer.FileSystem.DirectoryExists(App_Path() & "\" & "USMT_x64_v10") Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "TranxitionChecked", "1")
            ModeToolStripMenuItem.Visible = False
            TranxitionVer = -1

        End If

        ' Stays disabled unless the serial check below passes, so PC selection is blocked while
        ' serialOK is 0.
        GroupBoxSelectPC.Enabled = False

        '#### SERIAL NUMBER VALIDATION

        serialOK = 0

        Try

            ' The serial is only checked once the app has run before; on a first run none of these
            ' messages appear.
            If UPCfirstrun = 1 Then ' app is run before.

                Dim serial As String = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "UPCSerial", Nothing))

                ' In VB, comparing a string with Nothing using = is also true for an empty string,
                ' so a blank value gets the no-serial message too.
                If serial = Nothing Then
                    MsgBox("No Activation Serial found. Enter activation serial under 'About'." & vbCrLf & vbCrLf & "Or contact PrireLio to obtain a license.")
                ElseIf Not serial = "" And Not serial.Contains("-") Then
                    MsgBox("Activation Serial format error. Contact PrireLio.")

                ElseIf Not serial = "" Then
                    ' The serial is expected as two numeric parts joined by "-". If a part is
                    ' missing or not numeric, an exception is raised and the Catch below shows the
                    ' format message.
                    Dim serArr() = serial.Split("-")

                    ' Each part, after subtracting its own fixed offset, must give the same
                    ' number; that shared number is then read as the expiry in yyyyMMdd form.
                    If CDbl(serArr(0)) - 20512051 = CDbl(serArr(1)) - 34723472 Then

                        ' Compares the expiry number with today's yyyyMMdd number. Because the
                        ' digits run from year to day, numeric order matches date order.
                        If CDbl(serArr(1)) - 34723472 < CDbl(dateStrSerialCheck) Then
                            MsgBox("UPC Expired. Expire-date: " & CStr(CDbl(serArr(1)) - 34723472) & " Contact PrireLio.")
                        Else
                            serialOK = -1
                            GroupBoxSelectPC.Enabled = True

                            ' The first six digits are year and month, so the warning appears when
                            ' the expiry falls in the current calendar month but has not yet
                            ' passed.
                            If (CStr((CDbl(serArr(1)) - 34723472)).Substring(0, 6) = dateStrSerialCheck.Substring(0, 6)) Then
                                MsgBox("UPC will Expire on: " & CStr(CDbl(serArr(1)) - 34723472) & " Contact PrireLio.")
                            End If
                        End If

                    Else
                        MsgBox("Activation Serial mismatch. Contact PrireLio.")

                    End If
                End If
            End If


        Catch ex As Exception
            MsgBox("Serial format error. Contact PrireLio.")

        End Try

        '##### End of serial check ####

        If CInt(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "TranxitionChecked", Nothing)) = 1 Then
            USMTToolStripMenuItem.Checked = False
            TransToolStripMenuItem.Checked = True
            PictureBoxTranxition.Visible = True
            LabelTranxition.Visible = True
            LabelBackups.Text = "Extractions"
            LabelRestores.Text = "Injections"
            RadioButtonBackup.Text = "Extract users from"
            RadioButtonRestore.Text = "Inject users from"
            LabelBackupSet.Text = "Extraction date"
            GroupBoxBackupPC.Text = "Select PC to extract from"
            ButtonStartBackup.Text = "Extract selected users"
            GroupBoxPCtoRestoreTo.Text = "Select PC to inject to"
            ButtonStartRestore.Text = "Inject selected users"
        Else
            TransToolStripMenuItem.Checked = False
            USMTToolStripMenuItem.Checked = True
            ModeToolStripMenuItem.Visible = True
            PictureBoxTranxition.Visible = False
            LabelTranxition.Visible = False
            LabelBackups.Text = "Backups"
            LabelRestores.Text = "Restores"
            RadioButtonBackup.Text = "Backup users from"
            RadioButtonRestore.Text = "Restore users from"
            LabelBackupSet.Text = "Backup date"
            GroupBoxBackupPC.Text = "Select PC to backup from"
            ButtonStartBackup.Text = "Backup selected users"
            GroupBoxPCtoRestoreTo.Text = "Select PC to restore to"
            ButtonStartRestore.Text = "Restore selected users"
        End If

        ' The mode is only switched when the stored value is 1. A missing value gives 0, which
        ' checks "do not load".
        If CInt(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "LoadDomainPCs", Nothing)) = "1" Then
            DoNOTLoadDomainPCsToolStripMenuItem.Checked = False
            LoadDomainPCsToolStripMenuItem.Checked = True
        Else
            LoadDomainPCsToolStripMenuItem.Checked = False
            DoNOTLoadDomainPCsToolStripMenuItem.Checked = True
        End If

        GetCredentialsFromReg()


        ' Started last so that the form is shown before the progress bar and the slow AD and tools
        ' work run in the timer ticks.
        TimerStartup2.Start()
        CheckOfflineMigrationStatus()

        TimerMonitorRunning.Start()
        CheckDarkMode()
        Me.Height = 705
        Me.Text = "User Profile Central Management Center " & UPCver


    End Sub



    Private Sub TimerStartup_Tick(sender As Object, e As EventArgs) Handles TimerStartup.Tick
        ' Stopped at once so the tick body runs a single time per start.
        TimerStartup.Stop()
        Dim UPCver1 As String = ""
        Dim UPCStoreFolderList As String = ""

        If checkedRadioRemoteCred = "1" Then
            RadioRemoteCred1.Checked = True
        End If

        If checkedRadioRemoteCred = "2" Then
            RadioRemoteCred2.Checked = True
        End If

        If checkedRadioRemoteCred = "3" Then
            RadioRemoteCred3.Checked = True
        End If

        Dim UPCfirstrun As Integer = CInt(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "NotFirstRun", Nothing))

        ' On a first run, the FirstRun window is opened, and the tools, store-folder and
        ' credential steps below are all skipped.
        If Not UPCfirstrun = 1 Then
            FirstRun.Show()
        Else

            TextboxUPCToolsFolder.Text = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "UPCtoolsPath", Nothing))

            UPCver1 = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "UPCver", Nothing))

            ' Any difference, including a missing stored version, offers the refresh. Cancel
            ' leaves the registry unchanged, so the question comes back at the next start.
            If Not UPCver1 = UPCver Then
                ' The name that RenameDirectory below gives the old folder, beside it.
                Dim ToolsBackup As String = Strings.Left(TextboxUPCToolsFolder.Text.TrimEnd(Nothing), InStrRev(TextboxUPCToolsFolder.Text.TrimEnd(Nothing), "\")) & "UPCtoolsBackup_" & UPCver1
                Select Case MsgBox("UPC needs to update the UPCtools folder: '" & TextboxUPCToolsFolder.Text & "\'" & vbCrLf & vbCrLf & "After updating, copy over your custom xml's if any." & vbCrLf & "from the backup '" & ToolsBackup & "'", MsgBoxStyle.OkCancel, "UPCtools Update")
                    Case MsgBoxResult.Cancel

                    Case MsgBoxResult.Ok

                        Try
                            If My.Computer.FileSystem.DirectoryExists(TextboxUPCToolsFolder.Text.TrimEnd(Nothing)) Then
                                ' RenameDirectory fails when the target name already exists, so a
                                ' backup left from an earlier refresh with the same old version is
                                ' removed first.
                                If My.Computer.FileSystem.DirectoryExists(ToolsBackup) Then
                                    My.Computer.FileSystem.DeleteDirectory(ToolsBackup, FileIO.DeleteDirectoryOption.DeleteAllContents)
                                End If
                                ' RenameDirectory takes only a new name, so the backup stays in
                                ' the same parent folder. For example, C:\UPCtools becomes
                                ' C:\UPCtoolsBackup_<old version>.
                                My.Computer.FileSystem.RenameDirectory(TextboxUPCToolsFolder.Text.TrimEnd(Nothing), "UPCtoolsBackup" & "_" & UPCver1)
                            End If

                            ' Copies with overwrite on, so files from the program folder replace
                            ' any with the same name in the new tools folder.
                            My.Computer.FileSystem.CopyDirectory(App_Path() & "Tools\", TextboxUPCToolsFolder.Text.TrimEnd("\"c) & "\Tools\", True)
                            If Not TranxitionVer = -1 Then
                                My.Computer.FileSystem.CopyDirectory(App_Path() & "USMT_x64_v10\", TextboxUPCToolsFolder.Text.TrimEnd("\"c) & "\USMT_x64_v10\", True)
                                My.Computer.FileSystem.CopyDirectory(App_Path() & "USMT_x86_v10\", TextboxUPCToolsFolder.Text.TrimEnd("\"c) & "\USMT_x86_v10\", True)
                            End If
                            ' Written only after every copy has succeeded; a failure jumps to the
                            ' Catch and the refresh is offered again next time.
                            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "UPCver", UPCver)
                            ' Resets the checked XML list to the default files, since any custom
                            ' XMLs now sit only in the backup folder.
                            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckedXMLfiles", "MIGAPP.XML MIGUSER.XML WIN10.XML EXCLUDESYSTEMFOLDERS.XML")
                        Catch ex As Exception
                            MsgBox("Error occurred while copying tools to the selected Tools folder '" & vbCrLf & vbCrLf & "Try renaming the existing C:\UPCtools folder and restart UPC" & TextboxUPCToolsFolder.Text & "' Error:" & ex.Message)
                        End Try
                End Select


            End If

            TextBoxUPCStoreFolder.Text = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "UPCStoreFolder", Nothing))

            ' A path containing "\\" (a UNC share) is the only case that enables the profile path
            ' change button.
            If TextBoxUPCStoreFolder.Text.Contains("\\") Then
                ButtonUserProfilePathChange.Enabled = True
            End If

            If USMTToolStripMenuItem.Checked Then
                LoadUSMTsettings()
            End If

            ' The default of "" keeps the Contains call below from running on Nothing when the
            ' value has never been saved.
            UPCStoreFolderList = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "UPCStoreFolderList", ""))

            If UPCStoreFolderList.Contains(";") Then
                Dim words As String() = UPCStoreFolderList.Split(New Char() {";"c})

                Dim word As String
                For Each word In words
                    ComboBoxUPCStoreFolder.Items.Add(word)
                Next word

                ' FindStringExact returns -1 when the current store folder is not in the list,
                ' which leaves nothing selected.
                ComboBoxUPCStoreFolder.SelectedIndex = ComboBoxUPCStoreFolder.FindStringExact(TextBoxUPCStoreFolder.Text)

                ' Counts the parts after splitting on ";". For example, "A;B" gives 2 parts and
                ' keeps the group disabled, while "A;B;C" gives 3 and enables it.
                If words.Count > 2 Then
                    GroupBoxFileLocations.Enabled = True
                Else
                    GroupBoxFileLocations.Enabled = False
                End If

            End If
        End If

        If UPCfirstrun = 1 Then
            ' Leaving here skips the steps at the end, so the backup and restore radio buttons and
            ' the PC group stay disabled until credentials are entered again.
            If TextBoxUsername.Text = "" Or TextBoxPassword.Text = "" Then
                MsgBox("Please reenter 'Remote credentials'", vbOKOnly, )
                GroupBoxRemoteCon.Enabled = True
                Exit Sub
            End If

            ' The password is cleared after a failed check, so the empty-field test above catches
            ' it on the next attempt.
            If Not ValidateActiveDirectoryLogin(Domain, TextBoxUsername.Text, TextBoxPassword.Text) Then
                GroupBoxRemoteCon.Enabled = True
                MsgBox("Password did not validate with user '" & TextBoxUsername.Text & "'" & vbCrLf & vbCrLf & "Please reenter 'Remote credentials'", vbOKOnly, )
                TextBoxPassword.Text = ""
                Exit Sub
            End If
        End If

        ' For a local (non-domain) logon, UserDomainName returns the machine name, so AD is only
        ' queried when the user is in a domain and loading domain PCs is switched on.
        If Not Net.Dns.GetHostName().ToUpper = System.Environment.UserDomainName.ToUpper And LoadDomainPCsToolStripMenuItem.Checked Then
            LabelWhatIsRunning.Text = "Loading PC's from AD"
            ' GetNetworkComputers reports failure by returning the text "FAIL"; the PC box then
            ' asks for a name or IP to be typed in.
            If GetNetworkComputers() = "FAIL" Then
                MsgBox("No Domain PCs found")
                GroupBoxBackupPC.Text = "Enter PC name or IP"
                UnloadProgressBar()
            End If
        Else
            GroupBoxBackupPC.Text = "Enter PC name or IP"
        End If


        UnloadProgressBar()
        RadioButtonBackup.Enabled = True
        RadioButtonRestore.Enabled = True
        ' Applies the Tranxition-specific setup only after the controls above are enabled.
        If TransToolStripMenuItem.Checked Then
            TransToolStripMenuItemAction()
        End If

        GroupBoxBackupPC.Enabled = True
        ComboBoxBackedUpPCs.Focus()

    End Sub

    ''' <summary>
    ''' Only shows the progress bar and hands over to TimerStartup, so the label and bar are drawn
    ''' before its long-running work begins.
    ''' </summary>
    Private Sub TimerStartup2_Tick(sender As Object, e As EventArgs) Handles TimerStartup2.Tick
        TimerStartup2.Stop()
        LabelWhatIsRunning.Text = "Listing PC's.."
        LoadProgressBar()
        TimerStartup.Start()
    End Sub

End Class
