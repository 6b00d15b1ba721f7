''' <summary>
''' Sending a command file to the device, from the window and from the command line, through the
''' stand-in device, whose log shows each line that reached it.
''' </summary>
Public Class SendTests
    Implements IDisposable

    Private Const Success As String = "○送信が正常に終了しました。" & vbCrLf & "fileName = "
    Private ReadOnly folder As String = NewFolder()
    Private ReadOnly deviceLog As String = Path.Combine(folder, "device.log")

    Public Sub New()
        Environment.SetEnvironmentVariable("STUB_HID_LOG", deviceLog)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each name As String In {"STUB_HID_LOG", "STUB_HID_DEVICES", "STUB_HID_REPLY"}
            Environment.SetEnvironmentVariable(name, Nothing)
        Next
    End Sub

    Private Function CommandFile(ByVal name As String, ByVal ParamArray lines() As String) As String
        Dim fileName As String = Path.Combine(folder, name)
        File.WriteAllLines(fileName, lines)
        Return fileName
    End Function

    Private Function Sent() As String()
        Return If(File.Exists(deviceLog), File.ReadAllLines(deviceLog), {})
    End Function

    <Fact>
    Public Sub SendDeliversTheLinesToTheDeviceWithTheIdsInTheBoxes()
        Environment.SetEnvironmentVariable("STUB_HID_DEVICES", "1234:5678 04d8:0055")
        Dim codes As String = CommandFile("codes.txt", "MOVE 10 20", "", "// comment", "   // indented", "KEY A // tail", "CLICK LEFT // tail")
        Dim form As frmMain = OpenForm()
        form.ComboBox1.Text = codes

        Assert.Equal({Success & codes}, MessageBoxes.During(AddressOf form.Button1.PerformClick))
        Assert.Equal({"MOVE 10 20", "CLICK LEFT "}, Sent())
        Assert.Equal({codes}, Items(form))
        Assert.Equal("04d8", form.txtVendorID.Text)
        Assert.Equal("0055", form.txtProductID.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub SendButtonsSendTheirListItemOrSayItIsMissing()
        Dim first As String = CommandFile("first.txt", "KEY 1")
        Dim second As String = CommandFile("second.txt", "KEY 2")
        File.WriteAllLines("IniFileBack.txt", {"[SENDFILES]", "FileName1=" & first, "FileName2=" & second})
        Dim form As frmMain = OpenForm()

        form.Button6.Focus()
        Assert.Equal(second, form.ComboBox1.Text)
        Assert.Equal({Success & second}, MessageBoxes.During(AddressOf form.Button6.PerformClick))
        Assert.Equal({"**Error** コンボボックスに登録がありません。"}, MessageBoxes.During(AddressOf form.Button7.PerformClick))
        Assert.Equal({"KEY 2"}, Sent())
        form.Close()
    End Sub

    <Fact>
    Public Sub SendSaysWhyItStops()
        Dim codes As String = CommandFile("codes.txt", "// first", "KEY A", "KEY B")
        Dim form As frmMain = OpenForm()

        form.ComboBox1.Text = ""
        Assert.Equal({"**Error** コンボボックスに登録がありません。"}, MessageBoxes.During(AddressOf form.Button1.PerformClick))
        form.ComboBox1.Text = Path.Combine(folder, "missing.txt")
        Assert.Equal({"**Error** The file doesn't exist."}, MessageBoxes.During(AddressOf form.Button1.PerformClick))
        form.ComboBox1.Text = codes
        form.txtVendorID.Text = "1234"
        Assert.Equal({"**Error** 対象HID機器に接続出来ません。"}, MessageBoxes.During(AddressOf form.Button1.PerformClick))
        form.txtVendorID.Text = "04d8"
        Environment.SetEnvironmentVariable("STUB_HID_REPLY", "153,1")
        Assert.Equal({"**Error** LineNo 2 : data = KEY A", "**Error** return confirm from micon", "**Error** usb Hid Send", "**Error** コマンドデータ送信異常です。"},
                     MessageBoxes.During(AddressOf form.Button1.PerformClick))
        Assert.Equal({"KEY A"}, Sent())
        form.Close()
    End Sub

    <Fact>
    Public Sub LongLinesAreCutToTheSixtyOneCharactersAReportHolds()
        Dim codes As String = CommandFile("codes.txt", New String("a"c, 61), New String("b"c, 62))
        Dim form As frmMain = OpenForm()
        form.ComboBox1.Text = codes

        Assert.Equal({"**Error**１行の文字数が制限を超えています。(ASCIIで61文字以下)", Success & codes},
                     MessageBoxes.During(AddressOf form.Button1.PerformClick))
        Assert.Equal({New String("a"c, 61), New String("b"c, 61)}, Sent())
        form.Close()
    End Sub

    <Fact>
    Public Sub CommandLineSendEndsByItselfWithoutWritingTheSettingsFile()
        CommandFile("codes.txt", "KEY B", "// done")
        Dim start As New ProcessStartInfo("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UsbMouseKeyPcSoftware.exe") & " codes.txt") With {.UseShellExecute = False, .WorkingDirectory = folder}

        Using program As Process = Process.Start(start)
            Dim ended As Boolean = program.WaitForExit(30000)
            If Not ended Then program.Kill()
            Assert.True(ended)
        End Using
        Assert.Equal({"KEY B"}, Sent())
        Assert.False(File.Exists(Path.Combine(folder, "IniFileBack.txt")))
    End Sub

End Class
