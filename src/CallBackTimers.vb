''' <summary>
''' Closes the success message box of a send after a short wait, as its OK button would, so that a
''' command-line send ends by itself.
''' </summary>
Public Class CallBackTimers

    ' How long the box stays open, in milliseconds.
    Private Const WAIT_TIME As Integer = 2000

    Private WithEvents waitTimer As New System.Windows.Forms.Timer

    ''' <summary>
    ''' Starts the wait; call it just before the message box opens.
    ''' </summary>
    Public Sub WaitTimersSet()
        waitTimer.Interval = WAIT_TIME
        waitTimer.Start()
    End Sub

    ''' <summary>
    ''' Stops the wait; call it when the message box has closed.
    ''' </summary>
    Public Sub KillTimerFunc()
        waitTimer.Dispose()
    End Sub

    Private Sub waitTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles waitTimer.Tick
        waitTimer.Stop()
        ' Space presses the focused button of the open message box, its only button OK.
        SendKeys.SendWait(" ")
    End Sub

End Class
