''' <summary>
''' The list of command files, and the keys of the window.
''' </summary>
Public Class ListTests

    <Fact>
    Public Sub AddedNamesGoOnTopOnceAndTheOldestDropsPastTen()
        NewFolder()
        Dim form As frmMain = OpenForm()
        For n As Integer = 1 To 10
            form.ComboBox1.Text = "file" & n & ".txt"
            form.Button4.PerformClick()
        Next
        form.ComboBox1.Text = "file11.txt"
        form.ComboBox1.Focus()
        Raise(form, "OnKeyDown", New KeyEventArgs(Keys.Enter))
        form.ComboBox1.Text = "FILE5.TXT"
        form.Button4.PerformClick()

        Assert.Equal(Enumerable.Range(2, 10).Reverse().Select(Function(n) "file" & n & ".txt"), Items(form))
        form.Close()
    End Sub

    <Fact>
    Public Sub DroppedFileBecomesTheComboTextOnlyWhenItExists()
        Dim folder As String = NewFolder()
        Dim codes As String = Path.Combine(folder, "codes.txt")
        File.WriteAllText(codes, "")
        Dim form As frmMain = OpenForm()

        Raise(form.ComboBox1, "OnDragDrop", Dropped(Path.Combine(folder, "missing.txt")))
        Assert.Equal("", form.ComboBox1.Text)
        Raise(form.ComboBox1, "OnDragDrop", Dropped(codes))
        Assert.Equal(codes, form.ComboBox1.Text)
        form.Close()
    End Sub

    Private Shared Function Dropped(ByVal fileName As String) As DragEventArgs
        Return New DragEventArgs(New DataObject(DataFormats.FileDrop, {fileName}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
    End Function

    <Fact>
    Public Sub DeleteAsksThenRemovesEveryEntryOfTheName()
        NewFolder("[SENDFILES]", "FileName1=a.txt", "FileName2=b.txt", "FileName3=A.TXT")
        Dim form As frmMain = OpenForm()
        form.ComboBox1.Text = "a.txt"

        Assert.Equal({"ほんとうに削除しますか?"}, MessageBoxes.During(AddressOf form.Button3.PerformClick, DialogResult.No))
        Assert.Equal({"a.txt", "b.txt", "A.TXT"}, Items(form))
        MessageBoxes.During(AddressOf form.Button3.PerformClick, DialogResult.Yes)
        Assert.Equal({"b.txt"}, Items(form))
        Assert.Equal("b.txt", form.ComboBox1.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub AltDigitsAndCtrlArrowsMoveFocusAlongTheSendRow()
        NewFolder("[SENDFILES]", "FileName1=a.txt", "FileName2=b.txt", "FileName3=c.txt")
        Dim form As frmMain = OpenForm()

        form.txtProductID.Focus()
        Raise(form, "OnKeyDown", New KeyEventArgs(Keys.D5))
        Assert.True(form.txtProductID.Focused)
        Raise(form, "OnKeyDown", New KeyEventArgs(Keys.Alt Or Keys.D3))
        Assert.True(form.Button7.Focused)
        Assert.Equal(2, form.ComboBox1.SelectedIndex)
        Raise(form, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.Right))
        Raise(form, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.Right))
        Raise(form, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.Right))
        Assert.True(form.Button9.Focused)
        form.ComboBox1.Focus()
        Raise(form, "OnKeyDown", New KeyEventArgs(Keys.Alt Or Keys.D1))
        Assert.True(form.ComboBox1.Focused)
        Raise(form, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.Left))
        Assert.True(form.Button9.Focused)
        form.ComboBox1.Focus()
        Raise(form, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 5, 150, 0))
        Assert.True(form.Button1.Focused)
        form.Close()
    End Sub

End Class
