''' <summary>
''' The settings file read at the start and written on close, the profile rules of the stand-in
''' for kernel32 that they rest on, and the folders that IniClass shows.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub StartReadsIdsNamesUpToTheFirstGapAndSelection()
        NewFolder("[VENDOR_PRODUCT]", "VendorID=1234", "ProductID=5678", "[SENDFILES]",
                  "FileName1=a.txt", "FileName2=b.txt", "FileName3=c.txt", "FileName4=", "FileName5=e.txt", "cIndex=1")

        Dim form As frmMain = OpenForm()

        Assert.StartsWith("MouseKeyboard      Ver1.1 Updated : ", form.Text)
        Assert.Equal("1234", form.txtVendorID.Text)
        Assert.Equal("5678", form.txtProductID.Text)
        Assert.Equal({"a.txt", "b.txt", "c.txt"}, Items(form))
        Assert.Equal(1, form.ComboBox1.SelectedIndex)
        form.Close()
    End Sub

    <Fact>
    Public Sub ExitWritesIdsListAndSelectionBack()
        Dim folder As String = NewFolder("[SENDFILES]", "FileName1=a.txt", "FileName2=b.txt", "FileName3=c.txt")
        Dim form As frmMain = OpenForm()
        form.txtVendorID.Text = "abcd"
        form.ComboBox1.Text = "new.txt"
        form.Button4.PerformClick()
        form.ComboBox1.SelectedIndex = 2

        form.Button2.PerformClick()

        Dim ini As New IniClass
        Dim fileName As String = folder & "\IniFileBack.txt"
        Assert.Equal("abcd", ini.GetINIValue("VendorID", "VENDOR_PRODUCT", fileName))
        Assert.Equal("", ini.GetINIValue("ProductID", "VENDOR_PRODUCT", fileName))
        Assert.Equal({"new.txt", "a.txt", "b.txt", "c.txt", ""},
                     Enumerable.Range(1, 5).Select(Function(n) ini.GetINIValue("FileName" & n, "SENDFILES", fileName)))
        Assert.Equal("2", ini.GetINIValue("cIndex", "SENDFILES", fileName))
    End Sub

    <Fact>
    Public Sub ProfileReadMatchesNamesInAnyCaseAndCutsLongValues()
        Dim folder As String = NewFolder("[vendor_product]", " vendorid = 04d8 ", "[sendfiles]", "filename1=" & New String("x"c, 300))
        Dim ini As New IniClass
        Dim fileName As String = folder & "\IniFileBack.txt"

        Assert.Equal("04d8", ini.GetINIValue("VendorID", "VENDOR_PRODUCT", fileName))
        Assert.Equal(New String("x"c, 255), ini.GetINIValue("FileName1", "SENDFILES", fileName))
        Assert.Equal("", ini.GetINIValue("ProductID", "VENDOR_PRODUCT", fileName))
        Assert.Equal("", ini.GetINIValue("VendorID", "VENDOR_PRODUCT", folder & "\missing.txt"))
    End Sub

    <Fact>
    Public Sub ProfileWriteReplacesInPlaceAndAddsWhatIsMissing()
        Dim folder As String = NewFolder("; kept", "[vendor_product]", "vendorid=04d8", "", "[sendfiles]", "filename1=a.txt")
        Dim ini As New IniClass
        Dim fileName As String = folder & "\IniFileBack.txt"

        Assert.True(ini.SetINIValue("0055", "ProductID", "VENDOR_PRODUCT", fileName))
        Assert.True(ini.SetINIValue("b.txt", "FileName1", "SENDFILES", fileName))
        Assert.True(ini.SetINIValue("1", "cIndex", "NEW", fileName))
        Assert.True(ini.SetINIValue("v", "k", "S", folder & "\created.txt"))

        Assert.Equal({"; kept", "[vendor_product]", "vendorid=04d8", "ProductID=0055", "", "[sendfiles]", "filename1=b.txt", "[NEW]", "cIndex=1"},
                     File.ReadAllLines(Path.Combine(folder, "IniFileBack.txt")))
        Assert.Equal({"[S]", "k=v"}, File.ReadAllLines(Path.Combine(folder, "created.txt")))
    End Sub

    <Fact>
    Public Sub FileNameUsedRecentlyShowsTheStartupAndRecentFolders()
        Dim texts As List(Of String) = MessageBoxes.During(Sub() Call New IniClass().FileNameUsedRecently())

        Assert.Equal({"StartupPath => " & Application.StartupPath,
                      "FileNameUsedRecently => " & Environment.GetEnvironmentVariable("HOME") & "/Recent"}, texts)
    End Sub

End Class
