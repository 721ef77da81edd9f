' Handles the form's menu, button and radio-button events and two timers. Removing a storage
' folder rewrites the semicolon-separated list in the registry and reloads the combo box from that
' stored value. Menu items enable or disable group boxes and resize the form, and choosing restore
' mode lists backup archives, impersonating the entered account when remote credential option 2 or
' 3 is selected. The monitor timer starts a check only when both PC boxes are empty and a backup
' or restore is queued, and the blink timer returns the labels to blue after one tick.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Security
Partial Public Class UPCmain
    Inherits System.Windows.Forms.Form

#Region "UseSettings"
    ''' <summary>
    ''' Rebuilds the list from entries containing "\\" other than the selected one, each followed by
    ''' ";". For example, items "\\a\x" and "\\b\y" with "\\b\y" selected store "\\a\x;".
    ''' </summary>
    Private Sub ButtonRemoveStoragelocation_Click(sender As Object, e As EventArgs) Handles ButtonRemoveStoragelocation.Click
        Dim NewPath As String = ""
        For Each path In ComboBoxUPCStoreFolder.Items
            If path.contains("\\") Then
                If NewPath = "" Then
                    If path <> ComboBoxUPCStoreFolder.SelectedItem Then
                        NewPath = path & ";"
                    End If
                Else
                    If path <> ComboBoxUPCStoreFolder.SelectedItem Then
                        NewPath = NewPath & path & ";"
                    End If
                End If
            End If
        Next
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "UPCStoreFolderList", NewPath)
        ComboBoxUPCStoreFolder.Items.Clear()
        ' The combo box is refilled from the stored value, so it shows what was actually saved.
        NewPath = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "UPCStoreFolderList", "")
        ' When no entry remains the stored value is empty and the combo box stays cleared.
        If NewPath.Contains(";") Then
            ' The trailing ";" makes Split return a final empty string, which is added as an item
            ' too: "\\a\x;" gives "\\a\x" and "".
            For Each Folderpath In NewPath.Split(";")
                ComboBoxUPCStoreFolder.Items.Add(Folderpath)
            Next
            ' FindStringExact returns -1 when the current store folder is not in the list, which
            ' leaves nothing selected.
            ComboBoxUPCStoreFolder.SelectedIndex = ComboBoxUPCStoreFolder.FindStringExact(TextBoxUPCStoreFolder.Text)
        End If
    End Sub
#End Region
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs)
        ButtonListUsers.ForeColor = Color.Black
    End Sub
#Region "Disable / enable  Gropubox"
    Private Sub EnableToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EnableToolStripMenuItem.Click
        GroupBoxRemoteCon.Enabled = True
        LabelRemoteAdminINFO.Visible = True
    End Sub
    Private Sub DisableToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DisableToolStripMenuItem.Click
        GroupBoxRemoteCon.Enabled = False
        LabelRemoteAdminINFO.Visible = False
    End Sub
    Private Sub EnableToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles EnableToolStripMenuItem1.Click
        GroupBoxFileLocations.Enabled = True
        LabelFileLocationINFO.Visible = True
    End Sub
    Private Sub DisableToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles DisableToolStripMenuItem1.Click
        GroupBoxFileLocations.Enabled = False
        LabelFileLocationINFO.Visible = False
    End Sub
#End Region
#Region "Hide/show USMT settings"
    Private Sub ButtonUSMTdefaultCancel_Click(sender As Object, e As EventArgs) Handles ButtonUSMTdefaultCancel.Click
        GroupBoxGroupMigrationDefaults.Visible = False
        GroupBoxSelectPC.Enabled = True
    End Sub
    Private Sub HideToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HideToolStripMenuItem.Click
        GroupBoxGroupMigrationDefaults.Visible = False
        GroupBoxSelectPC.Enabled = True
    End Sub
    Private Sub ShowToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ShowToolStripMenuItem.Click
        ReloadXMLfiles()
        GroupBoxGroupMigrationDefaults.Visible = True
        GroupBoxSelectPC.Enabled = False
    End Sub
#End Region
#Region "Hide/show Status"
    Private Sub HideToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles HideToolStripMenuItem1.Click
        ' 705 cuts off the lower 85 pixels of the form that 790 shows.
        Me.Height = 705
    End Sub
    Private Sub ShowToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ShowToolStripMenuItem1.Click
        Me.Height = 790
    End Sub
#End Region
#Region "RadioButtons"
    Private Sub RadioButtonBackup_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonBackup.CheckedChanged
        ' CheckedChanged fires on both checking and unchecking, so the counter and PC boxes reset
        ' on either change.
        NumberOfBackups = 0 'resetting the backup counter
        ComboBoxPCs.Text = ""
        ComboBoxPcToRestoreTo.Text = ""
        SetInterFace()
    End Sub
    Private Sub RadioButtonRestore_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonRestore.CheckedChanged
        ' Also runs when restore mode is unchecked, because CheckedChanged fires then as well.
        LoadRestore()
    End Sub
    Private Sub LoadRestore()
        ComboBoxPCs.Text = ""
        ComboBoxBackedUpPCs.Items.Clear()
        ComboBoxPcToRestoreTo.Text = ""
        ' Built for every call, but the account is only used when credential option 2 or 3 is
        ' checked; otherwise the folder is read as the current user.
        Dim userImpersonator As New Impersonator(Domain & "\" & TextBoxUsername.Text, TextBoxPassword.Text)
        If RadioRemoteCred2.Checked Or RadioRemoteCred3.Checked Then
            userImpersonator.BeginImpersonation()
        End If
        Try
            SetInterFace()
            ' The trailing backslash is trimmed before the access check; the counter resets only
            ' when access succeeds.
            If GetFolderAccess(TextBoxUPCStoreFolder.Text.TrimEnd("\")) Then
                NumberOfBackups = 0
                GetBackupArchives()
            Else
                MsgBox("The user '" & TextBoxUsername.Text & "' does not have access to the 'Network User Profile Store root Folder', or the path is wrong" & vbNewLine & vbNewLine & "Remember to use UNC path!!")
            End If
        Finally
            ' Uses the same condition as BeginImpersonation so it only ends an impersonation that
            ' was started, also when the check or the listing throws.
            If RadioRemoteCred2.Checked Or RadioRemoteCred3.Checked Then
                userImpersonator.EndImpersonation()
            End If
        End Try
    End Sub
#End Region


#Region "Run montor"
    Private Sub TimerMonitorRunning_Tick(sender As Object, e As EventArgs) Handles TimerMonitorRunning.Tick
        ' The flag blocks a new check while one is marked as running, and checks pause while a PC
        ' name is being entered or nothing is queued.
        If TimerMonitorRunningCheck = False And ComboBoxPCs.Text = "" And ComboBoxPcToRestoreTo.Text = "" And (ListBoxBackups.Items.Count > 0 Or ListBoxRestores.Items.Count > 0) Then
            TimerMonitorRunningCheck = True
            LabelBackups.ForeColor = Color.Green
            LabelRestores.ForeColor = Color.Green
            LabelCheckRunning.Text = "Check running"
            LabelCheckRunning.Visible = False
            ' Labels turn green now and the blink timer turns them blue on its first tick, giving
            ' one flash per check.
            TimerMonitorBlink.Start()
            Monitorrunning()
        Else
            LabelCheckRunning.Text = "Log checking paused"
            LabelCheckRunning.Visible = True
        End If
    End Sub
    Private Sub TimerMonitorBlink_Tick(sender As Object, e As EventArgs) Handles TimerMonitorBlink.Tick
        LabelBackups.ForeColor = Color.Blue
        LabelRestores.ForeColor = Color.Blue
        ' Stopping here makes the blink timer fire once per start.
        TimerMonitorBlink.Stop()
    End Sub

#End Region



End Class
