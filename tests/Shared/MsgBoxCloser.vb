Imports System.Reflection

''' <summary>
''' Closes the message boxes that the code under test shows and records their text, so that
''' handlers calling MsgBox can be driven from a test. Each box gets the next queued answer, or
''' else its first button's (OK, Yes, Abort or Retry). It runs on the test's thread and acts while
''' that thread pumps messages (inside the message box, or in WaitFor).
''' </summary>
Public Class MsgBoxCloser
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    ''' <summary>The texts of the boxes shown from another thread than the test's (the forms').</summary>
    Public ReadOnly OffThread As New List(Of String)
    Public ReadOnly Answers As New Queue(Of DialogResult)
    Private WithEvents Ticker As New Timer With {.Interval = 20}

    Public Sub New()
        Ticker.Start()
    End Sub

    Private Sub Ticker_Tick(sender As Object, e As EventArgs) Handles Ticker.Tick
        For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
            If box.GetType().Name = "MessageBoxForm" AndAlso box.Visible AndAlso box.DialogResult = DialogResult.None Then
                Texts.Add(CStr(Field(box, "msgbox_text")))
                If box.InvokeRequired Then OffThread.Add(Texts.Last())
                If Answers.Count > 0 Then
                    box.DialogResult = Answers.Dequeue()
                Else
                    Select Case CType(Field(box, "msgbox_buttons"), MessageBoxButtons)
                        Case MessageBoxButtons.YesNo, MessageBoxButtons.YesNoCancel : box.DialogResult = DialogResult.Yes
                        Case MessageBoxButtons.AbortRetryIgnore : box.DialogResult = DialogResult.Abort
                        Case MessageBoxButtons.RetryCancel : box.DialogResult = DialogResult.Retry
                        Case Else : box.DialogResult = DialogResult.OK
                    End Select
                End If
            End If
        Next
    End Sub

    Private Shared Function Field(box As Form, name As String) As Object
        Return box.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box)
    End Function

    ''' <summary>All the recorded texts, one per line, for assertions on a part of one.</summary>
    Public ReadOnly Property All As String
        Get
            Return String.Join(vbLf, Texts)
        End Get
    End Property

    ''' <summary>Pumps messages until the condition holds; False when the time runs out.</summary>
    Public Shared Function WaitFor(condition As Func(Of Boolean), Optional milliseconds As Integer = 10000) As Boolean
        Dim clock = Stopwatch.StartNew()
        Do Until condition()
            If clock.ElapsedMilliseconds > milliseconds Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Dispose()
    End Sub
End Class
