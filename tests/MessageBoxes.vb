Imports System.Reflection

''' <summary>
''' Answers the message boxes that open while an action runs, and keeps their texts in order.
''' </summary>
Friend Class MessageBoxes

    Public ReadOnly Texts As New List(Of String)
    Private ReadOnly answers As Queue(Of DialogResult)
    Private ReadOnly answered As New HashSet(Of Form)
    Private WithEvents poll As New Timer With {.Interval = 50}

    ''' <summary>
    ''' Runs action, answering the boxes in turn with answers, and with OK when they run out.
    ''' </summary>
    Public Shared Function During(ByVal action As Action, ByVal ParamArray answers() As DialogResult) As List(Of String)
        Dim boxes As New MessageBoxes(answers)
        boxes.poll.Start()
        Try
            action()
        Finally
            boxes.poll.Dispose()
        End Try
        Return boxes.Texts
    End Function

    Private Sub New(ByVal answers() As DialogResult)
        Me.answers = New Queue(Of DialogResult)(answers)
    End Sub

    Private Sub poll_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles poll.Tick
        For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
            If box.GetType().Name = "MessageBoxForm" AndAlso box.Visible AndAlso answered.Add(box) Then
                Texts.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                box.DialogResult = If(answers.Count > 0, answers.Dequeue(), DialogResult.OK)
            End If
        Next
    End Sub

End Class
