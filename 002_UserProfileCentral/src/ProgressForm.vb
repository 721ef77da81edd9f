Imports System.ComponentModel

Public Class ProgressForm

    ''' <summary>
    ''' Public so other code can read it; it is reset to 0 on load, on shown and on closing, so each
    ''' display starts the bar empty.
    ''' </summary>
    Public progressCount As Integer = 0
    Private Sub ProgressForm_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        progressCount = 0

    End Sub


    Private Sub ProgressForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        progressCount = 0

        Timer1.Start()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Each tick shows the count, then adds 2, so from 0 the bar shows 0, 2, …, 100 over 51 ticks
    ''' and stops on the tick that displays 100; the equality test is met only because an even start
    ''' is stepped by 2.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        If progressCount = 100 Then
            Timer1.Stop()
        End If

        ProgressBar1.Value = progressCount
        progressCount += 2
        Me.Refresh()

    End Sub

    Private Sub ProgressForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        ' Puts the form at a fixed offset of (213, 80) from UPCmain.PositionUPCmain.
        Me.Location = New System.Drawing.Point((UPCmain.PositionUPCmain.X) + 213, (UPCmain.PositionUPCmain.Y) + 80)
        progressCount = 0

        Timer1.Start()
        Me.Refresh()
    End Sub
End Class
