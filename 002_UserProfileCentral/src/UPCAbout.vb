''' <summary>
''' Reads, checks and registers a license serial kept under HKEY_CURRENT_USER\SOFTWARE\UPcentral. On
''' load the stored value is checked and its state shown in LabelExpirationDate. Button1 checks the
''' typed text and, only when it passes, stores it, enables ButtonOK and disables ButtonCancel.
''' ButtonOK is disabled on each load, so confirming requires a passing Button1 check; confirming
''' re-enables UPCmain.GroupBoxSelectPC.
''' </summary>
Public Class UPCAbout


    Private Sub UPCAbout_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Check if registry have UPC serial
        Dim UPCSerial As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "UPCSerial", Nothing)

        ' A VB String compared with Nothing is treated as empty, so an empty registry value also
        ' reaches the "No Serial registered" branch.
        If UPCSerial <> Nothing Then
            TextBoxSerial.Text = UPCSerial

            Dim split As String() = TextBoxSerial.Text.Split("-"c)
            LabelExpirationDate.Text = "-"
            Try
                If TextBoxSerial.Text <> "" And TextBoxSerial.Text.Contains("-") Then
                    ' The parts are strings converted to numbers by the subtraction, so a
                    ' non-numeric part throws into the Catch as a format error; only the first two
                    ' parts are used.
                    If split(0) - 20512051 <> split(1) - 34723472 Then
                        LabelExpirationDate.Text = "Serial mismatch. Contact PrireLio."
                    ElseIf split(1) - 34723472 > UPCmain.dateStrSerialCheck Then
                        ' The derived value must be strictly greater than
                        ' UPCmain.dateStrSerialCheck; an equal value is reported as expired.
                        LabelExpirationDate.Text = "License expire-date: " & CStr(split(1) - 34723472) & "."

                    Else
                        LabelExpirationDate.Text = "Expired. Expire-date: " & CStr(split(1) - 34723472)

                    End If
                Else
                    If TextBoxSerial.Text <> "" Then
                        LabelExpirationDate.Text = "Serial format error. Contact PrireLio."

                    End If
                End If
            Catch ex As Exception
                LabelExpirationDate.Text = "Serial format error. Contact PrireLio."
            End Try


        Else

            LabelExpirationDate.Text = "No Serial registered. Contact PrireLio."
        End If

        ButtonOK.Enabled = False

    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        UPCmain.GroupBoxSelectPC.Enabled = True
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.Close()

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Trimming before the split keeps surrounding whitespace out of the numeric parts and out
        ' of the stored value.
        TextBoxSerial.Text = TextBoxSerial.Text.Trim
        Dim split As String() = TextBoxSerial.Text.Split("-"c)
        LabelExpirationDate.Text = "-"
        Try
            If TextBoxSerial.Text <> "" And TextBoxSerial.Text.Contains("-") Then
                If split(0) - 20512051 <> split(1) - 34723472 Then
                    MsgBox("Serial mismatch. Contact PrireLio.")
                ElseIf split(1) - 34723472 > UPCmain.dateStrSerialCheck Then
                    LabelExpirationDate.Text = "Success. Expire-date: " & CStr(split(1) - 34723472) & "."
                    ' Written only after both checks pass, so a failing serial never replaces the
                    ' stored one.
                    My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\UPcentral", "UPCSerial", TextBoxSerial.Text.Trim)
                    ButtonOK.Enabled = True
                    ButtonCancel.Enabled = False
                Else
                    LabelExpirationDate.Text = "Expired. Expire-date: " & CStr(split(1) - 34723472)

                End If
            Else
                If TextBoxSerial.Text <> "" Then
                    MsgBox("Serial format error. Contact PrireLio.")
                End If
            End If
        Catch ex As Exception
            MsgBox("Serial format error. Contact PrireLio.")
        End Try
    End Sub

    Private Sub TextBoxSerial_TextChanged(sender As Object, e As EventArgs) Handles TextBoxSerial.Leave

    End Sub
End Class
