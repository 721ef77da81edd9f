' Runs the first-start setup window: it copies the tool folders shipped beside the application
' into a chosen tools folder once a serial is accepted and the Syseula.txt link has been opened.
' The serial check (on Leave) and the link click each set a flag, and enableInstallButton unlocks
' Install only when both are set. Install stores the tools path and default options under the
' per-user UPcentral registry key, then starts TimerInstall. The timer's ticks step a counter
' through the copies, and the final tick marks the first run as done and enables the main window's
' groups. Closing the form before that mark is written also closes UPCmain.
Imports Microsoft.VisualBasic.FileIO
Public Class FirstRun
    ''' <summary>
    ''' Step counter for TimerInstall: each tick runs the step for the current value, then adds one.
    ''' It is reset to 0 when a copy fails.
    ''' </summary>
    Dim timerCount As Integer = 0
    ''' <summary>
    ''' Set only by a successful serial check and cleared at the start of every check, so an edited
    ''' serial must pass again.
    ''' </summary>
    Dim serialOK As Boolean = False
    Dim toolsPath As Boolean = False
    Dim storePath As Boolean = False
    Dim linkClicked As Boolean = False

    Private Sub FirstRun_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The serial stored by an earlier run is only copied into the box here. It is not
        ' validated until the box loses focus, so Install stays off until then.
        TextBoxToolsPath.Text = Environ("SystemDrive") & "\UPCtools"
        ButtonInstall.Enabled = False
        UPCmain.GroupBoxSelectPC.Enabled = False

        Dim str As String
        str = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "UPCSerial", Nothing)
        ' A missing key or value gives Nothing. VB's string comparison also treats "" as Nothing,
        ' so an empty value is skipped too.
        If Not str = Nothing Then
            TextBoxSerial.Text = str
        End If

    End Sub

    Function App_Path() As String
        App_Path = AppDomain.CurrentDomain.BaseDirectory
    End Function

    Private Sub TimerInstall_Tick(sender As Object, e As EventArgs) Handles TimerInstall.Tick
        '
        'Install folder MOVE WITH PROGRESSBAR
        '
        Try

            ' Counts 5, 7 and 9 match no branch and only add a tick of delay before the next step.
            If timerCount = 0 Then
                LabelInstallStatus.Text = "Downloading..."
                ProgressBar1.Value = 5
            ElseIf timerCount = 1 Then
                ProgressBar1.Value = 10
            ElseIf timerCount = 2 Then
                ProgressBar1.Value = 20
            ElseIf timerCount = 3 Then
                ProgressBar1.Value = 30
            ElseIf timerCount = 4 Then
                ProgressBar1.Value = 40
                LabelInstallStatus.Text = "Installing tools..."
                ' TrimEnd gives exactly one separator whether or not the path ends in a backslash.
                ' True overwrites files already in the target.
                My.Computer.FileSystem.CopyDirectory(App_Path() & "Tools\", TextBoxToolsPath.Text.TrimEnd("\") & "\Tools\", True)
                ' quick fix if upc being run from source
                If My.Computer.FileSystem.DirectoryExists(App_Path() & "USMT_x64_v10\") = False Then
                    ' The increment below makes the count 10, so both USMT copies are skipped and
                    ' the next tick goes straight to 100%.
                    timerCount = 9
                End If
            ElseIf timerCount = 6 Then
                ProgressBar1.Value = 60
                LabelInstallStatus.Text = "Installing USMT x64..."
                My.Computer.FileSystem.CopyDirectory(App_Path() & "USMT_x64_v10\", TextBoxToolsPath.Text.TrimEnd("\") & "\USMT_x64_v10\", True)
            ElseIf timerCount = 8 Then
                ProgressBar1.Value = 80
                LabelInstallStatus.Text = "Installing USMT x86..."
                My.Computer.FileSystem.CopyDirectory(App_Path() & "USMT_x86_v10\", TextBoxToolsPath.Text.TrimEnd("\") & "\USMT_x86_v10\", True)
            End If
            If timerCount = 10 Then
                ProgressBar1.Value = 100
            End If

            ' Reached one tick after 100%. The timer is stopped first so that the message box
            ' below cannot let further ticks run.
            If timerCount = 11 Then

                Me.TimerInstall.Stop()

                If Not UPCmain.TranxitionVer Then
                    UPCmain.LoadUSMTsettings()
                End If

                UPCmain.GroupBoxRemoteCon.Enabled = True
                UPCmain.GroupBoxFileLocations.Enabled = True

                ' Written only after every copy has succeeded. FirstRun_FormClosing reads this
                ' value to decide whether to keep the main window open.
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "NotFirstRun", 1)
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "UPCver", UPCmain.UPCver)
                MsgBox("Tools installed sucessfully." & vbCrLf & vbCrLf & "In the main windows hereafter, please configure 'Remote Credentials' and add UNC storage path in 'User Profile Store Folder'")
                Me.Close()
            End If
            ' Still runs after Me.Close above, but the timer is already stopped.
            timerCount = timerCount + 1
        Catch ex As Exception
            ' A failed copy stops the install, and Install, Cancel and the path are offered again.
            Me.TimerInstall.Stop()
            ' The next Install starts again from the first step and copies over anything already
            ' copied.
            timerCount = 0
            MsgBox("Error occurred while copying tools to the selected Tools folder '" & TextBoxToolsPath.Text & "'")
            ' Install comes back only if the serial and link flags are both still set.
            enableInstallButton()
            ButtonCancel.Enabled = True
            TextBoxToolsPath.Enabled = True
        End Try
    End Sub
    Private Sub FirstRun_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' CInt of a missing value gives 0, so closing at any point before a completed install also
        ' ends the main window.
        If CInt(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "NotFirstRun", Nothing)) <> 1 Then
            UPCmain.Close()
        End If
    End Sub
    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Process.Start(App_Path() & "tools\Syseula.txt")
        linkClicked = True
        enableInstallButton()
    End Sub

    Sub enableInstallButton()
        ' Called both after the link click and after a successful serial check, so the two can
        ' happen in either order.
        If serialOK = True And linkClicked = True Then
            ButtonInstall.Enabled = True
        End If
    End Sub

    Private Sub ButtonInstall_Click_1(sender As Object, e As EventArgs) Handles ButtonInstall.Click

        ' The path and every default below are saved before any copy runs, so they stay in the
        ' registry even if the copy later fails.
        UPCmain.TextboxUPCToolsFolder.Text = TextBoxToolsPath.Text.TrimEnd("\")

        UPCmain.GroupBoxSelectPC.Enabled = True
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "UPCtoolsPath", TextBoxToolsPath.Text.TrimEnd("\"))
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckedXMLfiles", "MIGAPP.XML MIGUSER.XML WIN10.XML EXCLUDESYSTEMFOLDERS.XML")
        'current updated default settings for CheckBox
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckBoxContinueOnErrors", "1")
        'current updated default settings for CheckBox
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "CheckBoxIgnoreNetworkDrives", "1")
        'current updated default for Encr files
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "ComboBoxEncryptedfilesDefault", "/efs:decryptcopy")
        'current updated default setting for load domain pcs
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "LoadDomainPCs", "1")
        UPCmain.ComboBoxEncryptedfilesDefault.SelectedItem = "/efs:decryptcopy"
        UPCmain.ComboBoxEncryptedfiles.SelectedItem = "/efs:decryptcopy"

        ButtonInstall.Enabled = False
        ButtonCancel.Enabled = False
        TextBoxToolsPath.Enabled = False
        TimerInstall.Start()
    End Sub

    Private Sub ButtonCancel_Click_1(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.Close()
        UPCmain.Close()
    End Sub

    Private Sub ButtonToolspath_Click_1(sender As Object, e As EventArgs)
        Dim dlg As New FolderBrowserDialog
        ButtonInstall.Enabled = False
        dlg.ShowNewFolderButton = True
        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim root As Environment.SpecialFolder = dlg.RootFolder

            TextBoxToolsPath.Text = dlg.SelectedPath
            If TextBoxToolsPath.Text <> "" And TextBoxToolsPath.Text.Contains("\") Then
                ButtonInstall.Enabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Bound to Leave, not TextChanged, so the check runs once each time focus leaves the box.
    ''' </summary>
    Private Sub TextBoxSerial_TextChanged(sender As Object, e As EventArgs) Handles TextBoxSerial.Leave

        TextBoxSerial.Text = TextBoxSerial.Text.Trim()
        ' Parts after the second hyphen are ignored. Only str(0) and str(1) are read.
        Dim str As String() = TextBoxSerial.Text.Split("-")

        LabelExpirationDate.Text = "-"
        serialOK = False

        Try

            If TextBoxSerial.Text <> "" And TextBoxSerial.Text.Contains("-") Then
                ' Subtracting a number converts each part implicitly. A part that is not numeric
                ' throws and ends in the format-error message from the Catch. The check passes
                ' when both parts, once their offsets are subtracted, give the same value.
                If str(0) - 20512051 <> str(1) - 34723472 Then
                    MsgBox("Serial mismatch. Contact PrireLio.")
                Else
                    ' A value equal to UPCmain.dateStrSerialCheck already counts as expired, and
                    ' the serial is neither saved nor accepted.
                    If str(1) - 34723472 <= UPCmain.dateStrSerialCheck Then
                        LabelExpirationDate.Text = "Expired. Expire-date: " & str(1) - 34723472

                    Else
                        LabelExpirationDate.Text = "Success. Expire-date: " & str(1) - 34723472 & "."
                        ' Only accepted serials are saved, and FirstRun_Load pre-fills the box
                        ' with the saved one on the next start.
                        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "UPCSerial", TextBoxSerial.Text.Trim())
                        serialOK = True
                        enableInstallButton()
                    End If
                End If
            ElseIf TextBoxSerial.Text <> "" Then
                MsgBox("Serial format error. Contact PrireLio.")
            End If
        Catch ex As Exception
            MsgBox("Serial format error. Contact PrireLio.")
        End Try

    End Sub
End Class
