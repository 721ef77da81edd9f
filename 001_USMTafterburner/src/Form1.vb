' Lets the user pick backed-up app settings and copy them back into place on Windows 10. A
' semicolon-separated list file under the local app data folder drives everything. On the first
' timer tick its lines are read into ListBoxLines, and every name whose backup exists is offered
' in CheckedListBoxBackups. Checking items runs a per-app readiness check that may uncheck them
' again, and the restore button stays enabled only while something remains checked. The restore
' handler matches each checked name back to its line and copies the backup source over the
' destination.
Imports System.IO

Public Class Form1

    ''' <summary>
    ''' Read once when the form is created and used both to refuse non-10 systems and to gate the
    ''' Sticky Notes case.
    ''' </summary>
    Dim osInfo As OperatingSystem = Environment.OSVersion

    ''' <summary>
    ''' List file in which each line holds name, display name, readiness-check path, backup source
    ''' path, destination path, and FILE or DIRECTORY, all relative to an app data folder.
    ''' </summary>
    Public FileToRead As String = Environ("LOCALAPPDATA") & "\USMTModernAppsBackup\ModernAppSettingsBackup.lst"

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load
        '''''''''DEFAULT BUTTON STATUS ''''''
        ButtonRestoreSettings.Enabled = False
        ' The list is loaded in the first timer tick, after Load has returned, rather than inside
        ' Load itself.
        Timer1.Start()

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick


        ' Stopping first makes the loading run exactly once.
        Timer1.Stop()

        If Not osInfo.Version.Major = 10 Then
            MsgBox("OS version is not Windows 10" & vbCrLf & vbCrLf & "USMT afterburner only restores Sticky notes" & vbCrLf & "and 'Windows 10 Modern App' settings to Windows 10!" & vbCrLf & vbCrLf & "USMT afterburner will now close", MsgBoxStyle.Exclamation, "Wrong OS version ")
            Application.Exit()
            ' Application.Exit does not end the current method, so the sub is left explicitly to
            ' skip loading the list.
            Exit Sub
        End If

        If My.Computer.FileSystem.FileExists(FileToRead) Then

            Try
                Dim myfile As New StreamReader(FileToRead)

                Do While (myfile.Peek() <> -1)
                    ' Raw lines are kept in ListBoxLines, and the later handlers search it by name
                    ' instead of reading the file again.
                    ListBoxLines.Items.Add(myfile.ReadLine())
                Loop
                myfile.Close()

                For i = 0 To ListBoxLines.Items.Count - 1
                    ' Any line containing "<!--" anywhere is treated as a comment and skipped, and
                    ' so is a line with fewer than the six fields below, e.g. a blank one.
                    If ListBoxLines.Items.Item(i).IndexOf("<!--") = -1 And ListBoxLines.Items.Item(i).Split(New Char() {";"c}).Length >= 6 Then
                        Dim linestring As String() = ListBoxLines.Items.Item(i).Split(New Char() {";"c})
                        If linestring(0).Trim = "Legacy Sticky Notes" And osInfo.Version.Major = 10 Then
                            ' Sticky Notes backups are looked up under the roaming APPDATA folder,
                            ' while every other entry uses LOCALAPPDATA.
                            If My.Computer.FileSystem.FileExists(Environ("APPDATA") & linestring(3).Trim()) Then

                                CheckedListBoxBackups.Items.Add(linestring(0))
                            End If
                        Else
                            ' The type field is compared case-insensitively. A line whose type is
                            ' neither DIRECTORY nor FILE is never listed, and no line is listed
                            ' unless its backup source exists.
                            If (linestring(5).ToUpper.Trim = "DIRECTORY") Then
                                If My.Computer.FileSystem.DirectoryExists(Environ("LOCALAPPDATA") & linestring(3).Trim()) Then
                                    CheckedListBoxBackups.Items.Add(linestring(0))
                                End If
                            End If
                            If (linestring(5).ToUpper.Trim = "FILE") Then
                                If My.Computer.FileSystem.FileExists(Environ("LOCALAPPDATA") & linestring(3).Trim()) Then
                                    CheckedListBoxBackups.Items.Add(linestring(0))
                                End If

                            End If
                        End If
                    End If
                Next

            Catch ex As Exception
                ' The form stays open after this, showing any items added before the error.
                MsgBox("Error reading Backup list. Error: " & ex.Message)
            End Try

        Else
            MsgBox("Backup not found. - Windows 10 Modern Apps settings restore tool will close now.")
            Application.Exit()
        End If
    End Sub


    Private Sub CheckedListBoxBackups_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CheckedListBoxBackups.SelectedIndexChanged

        If CheckedListBoxBackups.CheckedItems.Count > 0 Then
            Dim flaggedItem As String = ""
            Dim item As Object


            ' Every checked item is rechecked on each selection change, so a warning can appear
            ' again for an item that was already checked.
            For Each item In CheckedListBoxBackups.CheckedItems


                For i = 0 To ListBoxLines.Items.Count - 1
                    Dim linestring As String() = ListBoxLines.Items.Item(i).Split(New Char() {";"c})

                    If linestring(0).Trim = item.ToString.Trim Then
                        ' Other apps must already have created the readiness file, which means
                        ' they were started once. Sticky Notes is the reverse: that file must not
                        ' exist yet, or the old notes would not be imported.
                        If Not linestring(0).Trim = "Legacy Sticky Notes" And Not My.Computer.FileSystem.FileExists(Environ("LOCALAPPDATA") & linestring(2).Trim) Then
                            MsgBox("Please start AND close " & vbCrLf & "'" & linestring(1).Trim & "'" & vbCrLf & "Or Install from 'Microsoft Store' if not installed," & vbCrLf & "before attempting to restore settings.")
                            flaggedItem = linestring(0).Trim
                        ElseIf linestring(0).Trim = "Legacy Sticky Notes" And My.Computer.FileSystem.FileExists(Environ("LOCALAPPDATA") & linestring(2).Trim) Then
                            MsgBox("'" & linestring(1).Trim & "' has already been started and will therefore NOT import old Sticky Notes" & vbCrLf & vbCrLf & "Please CLOSE Sticky Notes if open and Reset: " & vbCrLf & vbCrLf & "Right-click 'Windows Start' and select  'Apps & Features' > Sticky Notes > Advanced Options > Reset" & vbCrLf & vbCrLf & "and reset Sticky Notes." & vbCrLf & "Then restore old Sticky Notes :-)")
                            flaggedItem = linestring(0).Trim
                        End If
                    End If

                Next
            Next

            ' Only the last flagged name is kept in flaggedItem.
            If Not flaggedItem = "" Then
                For i = 0 To CheckedListBoxBackups.Items.Count - 1
                    ' Only the item of that name is unchecked.
                    If (CheckedListBoxBackups.Items(i).ToString.Trim = flaggedItem) Then
                        CheckedListBoxBackups.SetItemChecked(i, False)
                    End If
                Next
            End If

            ' The button state follows whatever remains checked after the unchecking above.
            If CheckedListBoxBackups.CheckedItems.Count > 0 Then
                ButtonRestoreSettings.Enabled = True
            Else
                ButtonRestoreSettings.Enabled = False
            End If

        Else
            ButtonRestoreSettings.Enabled = False
        End If

    End Sub

    Private Sub ButtonRestoreSettings_Click(sender As Object, e As EventArgs) Handles ButtonRestoreSettings.Click

        For Each item As Object In CheckedListBoxBackups.CheckedItems
            For i = 0 To ListBoxLines.Items.Count - 1
                Dim linestring As String() = ListBoxLines.Items.Item(i).Split(New Char() {";"c})

                If linestring(0).Trim = item.ToString.Trim Then
                    Try
                        If linestring(0).Trim = "Legacy Sticky Notes" Then
                            ' Every copy overwrites the destination. Sticky Notes copies from
                            ' roaming APPDATA to LOCALAPPDATA, and all other entries copy within
                            ' LOCALAPPDATA.
                            My.Computer.FileSystem.CopyFile(Environ("APPDATA") & linestring(3).Trim(), Environ("LOCALAPPDATA") & linestring(4).Trim(), True)
                        Else
                            If (linestring(5).ToUpper.Trim = "DIRECTORY") Then
                                My.Computer.FileSystem.CopyDirectory(Environ("LOCALAPPDATA") & linestring(3).Trim(), Environ("LOCALAPPDATA") & linestring(4).Trim(), True)
                            End If
                            If (linestring(5).ToUpper.Trim = "FILE") Then
                                My.Computer.FileSystem.CopyFile(Environ("LOCALAPPDATA") & linestring(3).Trim(), Environ("LOCALAPPDATA") & linestring(4).Trim(), True)

                            End If
                        End If

                    Catch ex As Exception
                        MsgBox("Settings were not copied. Please check that '" & linestring(1) & "' is closed." & vbCrLf & vbCrLf & " Message: " & ex.Message)
                        ' The first failed copy ends the whole restore. Copies already made stay
                        ' in place, later items are skipped, and the success message is not shown.
                        Return
                    End Try

                End If

            Next
        Next

        ' Reached only when every checked item's copy step finished without an exception.
        MsgBox("Congratulations. " & vbCrLf & vbCrLf & "Settings were copied succesfully")

    End Sub
End Class
