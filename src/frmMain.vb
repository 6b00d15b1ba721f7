' Sends text files of commands to a USB HID device, one 64-byte output report per line, and waits
' for a reply report before sending the next line. FindTheHid finds the device by the vendor and
' product IDs typed in the text boxes, keeps a query handle and opens separate read and write
' handles. SendFileToMaicon, SendKeyMouseCode, SendCodeByOneLine and GetRetInfo then share these
' handles through form fields. The combo box holds a newest-first list of at most ten file names,
' loaded from and saved to an ini file, and Buttons 5 to 9 send its first five entries. When a
' .txt path is given on the command line, the form sends it at load and closes without writing the
' ini file.
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Runtime
Imports Microsoft.Win32.SafeHandles
Imports System.Runtime.InteropServices
Imports System.Globalization

Public Class frmMain

    Public Structure GUID

        Dim Data1 As Long
        Dim Data2 As Integer
        Dim Data3 As Integer
        Dim Data4() As Byte

    End Structure

    Public Structure SP_DEVICE_INTERFACE_DATA
        Dim cbSize As Long
        Dim InterfaceClassGuid As GUID
        Dim Flags As Long
        Dim Reserved As Long
    End Structure

    Public Structure SP_DEVICE_INTERFACE_DETAIL_DATA
        Dim cbSize As Long
        Dim DevicePath As Byte
    End Structure

    Public Structure SP_DEVINFO_DATA
        Dim cbSize As Long
        Dim ClassGuid As GUID
        Dim DevInst As Long
        Dim Reserved As Long
    End Structure

    ' Interface to the DeviceManagement DLL

    Public Const DIGCF_PRESENT As Integer = 2
    Public Const DIGCF_DEVICEINTERFACE As Integer = &H10


    ' Winbase.cfh defines.

    Const FORMAT_MESSAGE_IGNORE_INSERTS As Integer = &H200
    Public Const FORMAT_MESSAGE_FROM_SYSTEM As Integer = &H1000
    Const FORMAT_MESSAGE_MAX_WIDTH_MASK As Integer = &HFF
    Const FORMAT_MESSAGE_FROM_HMODULE As Integer = &H800
    Const LOAD_LIBRARY_AS_DATAFILE As Integer = 2

    Const MODULE_NAME As String = "Hid"

    ''' <summary>
    ''' Length of every report built or read here; SendCodeByOneLine fits a report ID, at most 61
    ''' characters and CR LF into it: 1 + 61 + 2 = 64.
    ''' </summary>
    Private Const USB_HID_SEND_DATA_MAX As Integer = 64                    'MyDevicespecific Feature Report Size
    '*** Feature Report と Output Report で送受信する  *****************************
    Private Const USB_HID_ENABLE As Boolean = True                       '真 : HID送信をする。

    Private deviceNotificationHandle As IntPtr
    Private exclusiveAccess As Boolean
    ''' <summary>
    ''' Opened with no read or write access and kept only for the matched device; FindTheHid uses it
    ''' for attribute and capability queries, and GetRetInfo passes it to the input report read.
    ''' </summary>
    Private hidHandle As SafeFileHandle
    Private hidUsage As String
    Private myDevicePathName As String
    ''' <summary>
    ''' Nothing until FindTheHid opens it after the read handle opens; SendCodeByOneLine refuses to
    ''' send while it is Nothing.
    ''' </summary>
    Private writeHandle As SafeFileHandle
    Dim Capabilities As Hid.HIDP_CAPS
    Dim DataString As String
    Dim DetailData As Long
    Dim DetailDataBuffer() As Byte
    Dim DeviceAttributes As Hid.HIDD_ATTRIBUTES
    Dim DevicePathName As String
    Dim DeviceInfoSet As Long
    Dim ErrorString As String
    Dim HidDevice As SafeFileHandle
    Dim LastDevice As Boolean
    ''' <summary>
    ''' Set by FindTheHid on an ID match; SendFileToMaicon searches again only while it is False,
    ''' and a failed send clears it.
    ''' </summary>
    Dim MyDeviceDetected As Boolean
    Dim MyDeviceInfoData As SP_DEVINFO_DATA
    Dim MyDeviceInterfaceDetailData As SP_DEVICE_INTERFACE_DETAIL_DATA
    Dim MyDeviceInterfaceData As SP_DEVICE_INTERFACE_DATA
    Dim OutputReportData() As Byte = New Byte(200) {}      ' ASCII + InReportID + mode
    Dim PreparsedData As Long
    Dim ReadReportData() As Byte = New Byte(200) {}
    Dim DeviceDetected As Long
    Dim MyDebugging As New Debugging
    Dim MyDeviceManagement As New DeviceManagement
    Dim readHandle As SafeFileHandle
    Dim MyHid As New Hid
    ''' <summary>
    ''' Receives the Integer count from GetInputReportBufferSize through implicit conversion to
    ''' String.
    ''' </summary>
    Dim inputReportBufferSize As String
    ''' <summary>
    ''' Set to this form in Load; FindTheHid hands its window handle to device notification
    ''' registration, so it must be set before any search.
    ''' </summary>
    Friend FrmMy As frmMain
    ''' <summary>
    ''' True after a command-line send, which keeps the Closed handler from writing the ini file and
    ''' settings.
    ''' </summary>
    Dim NonWriteiniFile As Boolean

    ''' <summary>
    ''' Same values as the text box defaults in GetVendorAndProductIDsFromTextBoxes; inside
    ''' FindTheHid, locals of the same names parsed from the text boxes shadow these constants.
    ''' </summary>
    Const MyVendorID As Integer = &H4D8            ' 1240 = &H4d8   PICマイコン デバイスID
    Const MyProductID As Integer = &H55            '   85 = &H55


    Private IniObj As New IniClass

    Private Declare Sub RtlMoveMemory Lib "KERNEL32" (ByRef hpvDest As Integer, ByVal hpvSource As Integer, ByVal cbCopy As Integer)
    Private Declare Sub RtlMoveMemory Lib "KERNEL32" (ByRef hpvDest As Byte, ByVal hpvSource As Integer, ByVal cbCopy As Integer)

    Private Declare Function LoadLibraryEx Lib "kernel32.dll" Alias "LoadLibraryExA" (ByVal lpFileName As String, ByVal hFile As Integer, ByVal dwFlags As Integer) As Integer
    Private Declare Function FreeLibrary Lib "kernel32.dll" (ByVal hModule As Integer) As Integer

    ''' <summary>
    ''' Fills in the default IDs when a box is empty, then parses both boxes as bare hex digits, so
    ''' "04d8" gives 1240, while a "0x" prefix or other text raises FormatException, which is shown
    ''' and rethrown.
    ''' </summary>
    Private Sub GetVendorAndProductIDsFromTextBoxes(ByRef myVendorID As Integer, ByRef myProductID As Integer)

        Try
            If txtVendorID.Text = "" Then
                txtVendorID.Text = "04d8"
            End If

            If txtProductID.Text = "" Then
                txtProductID.Text = "0055"
            End If

            myVendorID = Integer.Parse(txtVendorID.Text, System.Globalization.NumberStyles.AllowHexSpecifier)
            myProductID = Integer.Parse(txtProductID.Text, System.Globalization.NumberStyles.AllowHexSpecifier)
        Catch ex As Exception
            DisplayException(Name, ex)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Asks the Hid helper how many input buffers the driver keeps for hidHandle, so a handle must
    ''' already be open.
    ''' </summary>
    Private Sub GetInputReportBufferSize()

        Dim numberOf_inputBuffers As Integer

        Try
            MyHid.GetNumberOfInputBuffers(hidHandle, numberOf_inputBuffers)
            inputReportBufferSize = numberOf_inputBuffers
        Catch ex As Exception
            DisplayException(Name, ex)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when a HID whose vendor and product IDs match the text boxes is found; control
    ''' runs from enumeration by the HID class GUID, through a trial open of each path, to
    ''' notification registration and the opening of the read and write handles.
    ''' </summary>
    Private Function FindTheHid() As Boolean

        Dim DevicePathName(127) As String
        Dim deviceFound As Boolean
        Dim hidGuid As System.Guid
        Dim memberIndex As Integer
        Dim myProductID As Integer
        Dim myVendorID As Integer
        Dim result As Boolean

        Try
            MyDeviceDetected = False

            ' Handles left from an earlier search are closed; the write handle is cleared so that
            ' a search that opens none stops the send with the handle error.
            If (hidHandle IsNot Nothing) Then hidHandle.Close()
            If (readHandle IsNot Nothing) Then readHandle.Close()
            If (writeHandle IsNot Nothing) Then writeHandle.Close()
            writeHandle = Nothing

            GetVendorAndProductIDsFromTextBoxes(myVendorID, myProductID)

            Hid.HidD_GetHidGuid(hidGuid)
            ' Fills the 128-slot path array with device interface paths of the HID class; the loop
            ' below walks the slots from 0 until a match or until all 128 have been tried.
            deviceFound = MyDeviceManagement.FindDeviceFromGuid(hidGuid, DevicePathName)

            If deviceFound = True Then
                memberIndex = 0

                Do
                    ' Access 0 opens the device for attribute queries only, which needs no read or
                    ' write rights; a failed open just moves on to the next path.
                    hidHandle = FileIO.CreateFile(DevicePathName(memberIndex), 0, FileIO.FILE_SHARE_READ Or FileIO.FILE_SHARE_WRITE, IntPtr.Zero, FileIO.OPEN_EXISTING, 0, 0)
                    If Not (hidHandle.IsInvalid) Then

                        ' The attributes call needs Size to hold the structure's byte size before
                        ' it is made.
                        DeviceAttributes.Size = System.Runtime.InteropServices.Marshal.SizeOf(DeviceAttributes)

                        result = Hid.HidD_GetAttributes(hidHandle, DeviceAttributes)

                        If (result = True) Then

                            ' On a match hidHandle stays open and ends the loop; a mismatch or
                            ' failed attribute query closes the handle, so only the chosen
                            ' device's handle survives.
                            If (DeviceAttributes.VendorID = myVendorID) And (DeviceAttributes.ProductID = myProductID) Then
                                MyDeviceDetected = True
                                myDevicePathName = DevicePathName(memberIndex)


                            Else
                                MyDeviceDetected = False

                                hidHandle.Close()

                            End If
                        Else
                            MyDeviceDetected = False

                            hidHandle.Close()

                        End If
                    End If
                    memberIndex = memberIndex + 1

                Loop Until ((MyDeviceDetected = True) Or (memberIndex = DevicePathName.Length))

            End If

            If (MyDeviceDetected = True) Then
                ' Device found.

                result = MyDeviceManagement.RegisterForDeviceNotifications(myDevicePathName, FrmMy.Handle, hidGuid, deviceNotificationHandle)

                ' Capabilities are read whether or not registration succeeded; the read and write
                ' handles below are opened only when it did.
                Capabilities = MyHid.GetDeviceCapabilities(hidHandle)

                If (result = True) Then
                    ' Get a handle for reading Input Reports.

                    hidUsage = MyHid.GetHidUsage(MyHid.Capabilities)
                    ' Uses hidHandle, still open from the match, to read the driver's input buffer
                    ' count.
                    GetInputReportBufferSize()

                    ' Overlapped handle for input reports; if it cannot be opened, exclusiveAccess
                    ' is set and no write handle is opened, so later sends are refused.
                    readHandle = FileIO.CreateFile(myDevicePathName, FileIO.GENERIC_READ, FileIO.FILE_SHARE_READ Or FileIO.FILE_SHARE_WRITE, IntPtr.Zero, FileIO.OPEN_EXISTING, FileIO.FILE_FLAG_OVERLAPPED, 0)

                    If readHandle.IsInvalid Then
                        exclusiveAccess = True

                    Else
                        writeHandle = FileIO.CreateFile(myDevicePathName, FileIO.GENERIC_WRITE, FileIO.FILE_SHARE_READ Or FileIO.FILE_SHARE_WRITE, IntPtr.Zero, FileIO.OPEN_EXISTING, 0, 0)

                        ' Drops input reports queued before this search, so an old report is not
                        ' taken as the reply to the first line sent.
                        MyHid.FlushQueue(readHandle)

                    End If
                End If
            End If

            ' Reflects the ID match only, even when registration or the handle opens above did not
            ' succeed.
            FindTheHid = MyDeviceDetected

        Catch ex As Exception
            DisplayException(Name, ex)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Shared, so it needs no form instance; shows the exception message, the given module name and
    ''' the name of the method that threw. Every handler here shows errors through it and then
    ''' rethrows.
    ''' </summary>
    Public Shared Sub DisplayException(ByVal moduleName As String, ByVal e As Exception)

        Dim message As String
        Dim caption As System.String

        ' Create an error message.

        message = "Exception: " & e.Message & ControlChars.CrLf & _
            "Module: " & moduleName & ControlChars.CrLf & _
            "Method: " & e.TargetSite.Name

        caption = "Unexpected Exception"

        MessageBox.Show(message, caption, MessageBoxButtons.OK)

    End Sub

    Private Sub Startup()

        ' Do stuff to initialize things.

        DeviceDetected = CLng(FindTheHid())

        If (DeviceDetected <> -1) Then

        End If

    End Sub

    ''' <summary>
    ''' Persists My.Settings; the Closed handler calls it only when it also writes the ini file.
    ''' </summary>
    Private Sub ExitDown()

        My.Settings.Save()

    End Sub

    ''' <summary>
    ''' Returns the command-line path only when it ends in ".txt" and names an existing file;
    ''' otherwise it returns "".
    ''' </summary>
    Function GetCodeTextFileName() As String
        Dim LenCmd As Integer
        Dim ParamCmd As String
        Dim codeTextFileName As String
        Dim ptr As Integer

        ParamCmd = Environment.CommandLine
        ' Keeps what follows the first ".exe" plus one more character, the closing quote or the
        ' space, then trims. For "C:\t\app.exe" D:\c\a.txt this leaves D:\c\a.txt, and "" when
        ' nothing follows ".exe".
        ParamCmd = Trim(Mid(ParamCmd, InStr(ParamCmd, ".exe") + 5))
        LenCmd = ParamCmd.Length()

        ' InStr is 1-based, so ".txt" ends the string exactly when LenCmd - ptr = 3: for
        ' D:\c\a.txt, length 10 and ptr 7 give 3, while a.txt.bak gives 9 - 2 = 7 and is rejected.
        ptr = InStr(ParamCmd, ".txt")

        codeTextFileName = ""
        If ParamCmd <> "" And ptr > 0 And ((LenCmd - ptr) = 3) Then
            If System.IO.File.Exists(ParamCmd) Then
                codeTextFileName = ParamCmd
            End If
        End If

        Return (codeTextFileName)

    End Function

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Show()
            ' FrmMy must be set before SendFileToMaicon, because a send may start a device search
            ' that uses FrmMy.Handle.
            FrmMy = Me

            Dim codeTextFileName = GetCodeTextFileName()
            If codeTextFileName <> "" Then
                SendFileToMaicon(codeTextFileName)
                ' At this point the ini file has not yet been read into the combo box, so the flag
                ' keeps the Closed handler from writing this nearly empty list over the stored
                ' one.
                NonWriteiniFile = True
                Me.Close()
            Else
                NonWriteiniFile = False
            End If

            ' Shows the last write time of the executable.
            Text = Text & "      Ver1.1 Updated : " & System.IO.File.GetLastWriteTime(System.Windows.Forms.Application.ExecutablePath)
            Button1.Focus()

            GetIniSendCordFileName()

            ' Lets frmMain_KeyDown see keys before the focused control, which the Alt and Ctrl
            ' shortcuts depend on.
            KeyPreview = True

        Catch ex As Exception
            DisplayException(Name, ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Loads the IDs and up to ten file names from the ini file; names are read from FileName1
    ''' upward, and reading stops at the first empty value, so a gap hides every later name.
    ''' </summary>
    Private Sub GetIniSendCordFileName()
        Dim cIndex As Integer
        Dim cName As String
        Dim cNum As Integer

        '########### Iniファイル読込み          ##########'
        '/////////////////////////////////////////////////////////////
        'Get the current working directory

        IniObj.GetDirIniFile()

        txtVendorID.Text = IniObj.GetINIValue("VendorID", "VENDOR_PRODUCT", IniObj.IniFullFileName)
        txtProductID.Text = IniObj.GetINIValue("ProductID", "VENDOR_PRODUCT", IniObj.IniFullFileName)

        cNum = 1
        Do
            cName = IniObj.GetINIValue("FileName" & Trim(Str(cNum)), "SENDFILES", IniObj.IniFullFileName)

            If cName = "" Then
                Exit Do
            End If

            Me.ComboBox1.Items.Add(cName)

            cNum = cNum + 1

        Loop Until cNum > 10

        Dim SelectedIndexStr As String

        SelectedIndexStr = IniObj.GetINIValue("cIndex", "SENDFILES", IniObj.IniFullFileName)

        If SelectedIndexStr <> "" Then
            ' Integer.Parse throws on a non-numeric value, and this method has no handler, so the
            ' error reaches the Load handler's Catch. A stored -1, written when nothing was
            ' selected, passes the count check and leaves no item selected.
            cIndex = Integer.Parse(SelectedIndexStr)

            If ComboBox1.Items.Count > cIndex Then
                ComboBox1.SelectedIndex = cIndex
            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes all ten FileName keys, blank for unused slots, so names left from a longer earlier
    ''' list are cleared and the reader stops in the right place; cIndex is the current selection,
    ''' -1 when none.
    ''' </summary>
    Private Sub SetIniSendCordFileName()
        Dim cIndex As Integer
        Dim cName As String
        Dim cNum As Integer

        '########### Iniファイル書込み          ##########'
        '/////////////////////////////////////////////////////////////

        IniObj.SetINIValue(txtVendorID.Text, "VendorID", "VENDOR_PRODUCT", IniObj.IniFullFileName)
        IniObj.SetINIValue(txtProductID.Text, "ProductID", "VENDOR_PRODUCT", IniObj.IniFullFileName)

        cNum = 0
        Do
            If cNum < ComboBox1.Items.Count Then
                cName = ComboBox1.GetItemText(ComboBox1.Items(cNum))
            Else
                cName = ""
            End If

            IniObj.SetINIValue(cName, "FileName" & Trim(Str(cNum + 1)), "SENDFILES", IniObj.IniFullFileName)

            cNum = cNum + 1

        Loop Until cNum > 9

        cIndex = ComboBox1.SelectedIndex
        IniObj.SetINIValue(cIndex, "cIndex", "SENDFILES", IniObj.IniFullFileName)

    End Sub

    ''' <summary>
    ''' Clicking the form background moves focus off the combo box, which ends the Down and Enter
    ''' handling that KeyDown gives it.
    ''' </summary>
    Private Sub frmMain_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        If (ComboBox1.Focused) Then
            Button1.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Puts the combo text at the top of the list unless an item with exactly that text exists,
    ''' keeping at most ten items with the newest first.
    ''' </summary>
    Private Sub ComboBox1_TextAdd()
        Dim cIndex As Integer
        Dim cName(10) As String
        Dim cNum As Integer
        Dim cCount As Integer = ComboBox1.Items.Count       ' 文字列数のカウンタをセットする。
        Dim EditingText As String
        Dim ptr As Integer

        'コンボボックス入力の検出
        EditingText = ComboBox1.Text()

        cIndex = -1
        ' Searching from -1 starts at the first item, so the whole list is checked.
        cIndex = ComboBox1.FindStringExact(EditingText, cIndex)

        If cIndex <> -1 Then
            Exit Sub        '見つかると戻る
        End If
        '見つからないと登録(一番上に登録を行う)

        cCount = cCount + 1
        ' With ten items already, the count stays 10 and the oldest item is dropped: for items A
        ' to J, adding K fills cName with K and A to J in eleven slots, and only the first ten, K
        ' to I, are put back.
        If cCount > 10 Then
            cCount = 10         ' 登録数が10件を超えた。
        End If

        '先頭には追加文字列を入れる
        cName(0) = EditingText

        '登録がある
        If cCount > 1 Then
            ptr = 1
            For cNum = 0 To (ComboBox1.Items.Count - 1)
                cName(ptr) = ComboBox1.GetItemText(ComboBox1.Items(cNum))
                ptr = ptr + 1
            Next
        End If

        'コンボボックスと配列内容を一致させる！
        ComboBox1.Items().Clear()
        ' The list is rebuilt from the array because the new entry has to come first.
        For cNum = 0 To (cCount - 1)
            ComboBox1.Items.Add(cName(cNum))
        Next

    End Sub

    '************************************************
    '* focusMoveOfSendKey                           *
    '************************************************
    Private Sub focusMoveOfSendKey(ByVal KeyCode As System.Windows.Forms.Keys)

        '転送ボタンにフォーカスが移っていないの？
        If (Not (Button5.Focused Or Button6.Focused Or Button7.Focused Or Button8.Focused Or Button9.Focused)) Then
            ' 最初の処理
            '左方向キー
            If (KeyCode = Keys.Left) Then
                ' When focus comes from outside the row, Left lands on Button9, the last send
                ' button, and any other key lands on Button5, the first.
                Button9.Focus()
            Else
                Button5.Focus()
            End If

        Else      ' 既に転送キーにフォーカスを移している処理

            '左方向キー
            If (KeyCode = Keys.Left) Then
                ' Inside the row, Left steps one button toward Button5 and Right one toward
                ' Button9, staying put at either end; each button's Enter handler then selects the
                ' matching combo item.
                If Button5.Focused Then
                    Button5.Focus()
                ElseIf Button6.Focused Then
                    Button5.Focus()
                ElseIf Button7.Focused Then
                    Button6.Focus()
                ElseIf Button8.Focused Then
                    Button7.Focus()
                ElseIf Button9.Focused Then
                    Button8.Focus()
                End If

            Else      ' 右方向キー

                If Button5.Focused Then
                    Button6.Focus()
                ElseIf Button6.Focused Then
                    Button7.Focus()
                ElseIf Button7.Focused Then
                    Button8.Focus()
                ElseIf Button8.Focused Then
                    Button9.Focus()
                ElseIf Button9.Focused Then
                    Button9.Focus()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Handles keys for the whole form because KeyPreview is set in Load. While the combo box has
    ''' focus, Down opens its list and Enter adds its text; Alt with a digit is handled only when it
    ''' does not have focus.
    ''' </summary>
    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Try

            If (ComboBox1.Focused) Then
                Select Case e.KeyCode
                    'コンボボックスがドロップダウンしていない状態で
                    'カーソルキー下を押すとドロップダウンする
                    Case Keys.Down
                        ComboBox1.DroppedDown = True

                    Case Keys.Enter
                        ComboBox1_TextAdd()

                End Select

            ElseIf e.Alt Then

                ' Alt with the digits 1 to 5 moves focus from any control except the combo box;
                ' a plain digit is left to the control, so IDs can be typed.
                Select Case e.KeyCode

                    '###########################################################################'
                    '　　　↓ 初期フォーカス(転送1ボタン）(ALT+1キー) ↓　'
                    '###########################################################################'
                    Case Keys.D1
                        Button5.Focus()

                        '###########################################################################'
                        '　　　↓ 転送2ボタン にフォーカスを移す。(ALT+2キー) ↓　　　　　　　　　　　　'
                        '###########################################################################'
                    Case Keys.D2
                        Button6.Focus()

                        '###########################################################################'
                        '　　　↓ 転送3ボタン にフォーカスを移す。(ALT+3キー) ↓　　　　　　　　　　　　'
                        '###########################################################################'
                    Case Keys.D3
                        Button7.Focus()

                        '###########################################################################'
                        '　　　↓ 転送4ボタン にフォーカスを移す。(ALT+4キー) ↓　　　　　　　　　　　　'
                        '###########################################################################'
                    Case Keys.D4
                        Button8.Focus()

                        '###########################################################################'
                        '　　　↓ 転送5ボタン にフォーカスを移す。(ALT+5キー) ↓　　　　　　　　　　　　'
                        '###########################################################################'
                    Case Keys.D5
                        Button9.Focus()

                End Select

            End If

            ' The Control shortcuts are checked even when the combo box has focus, so Ctrl+Left or
            ' Ctrl+Right also moves focus from the combo box into the send-button row.
            If e.Control = True Then

                Select Case e.KeyCode
                    '###########################################################################'
                    '　　　↓ 戻る？ transfer key (control+left) ↓　'
                    '###########################################################################'
                    Case Keys.Left
                        Call focusMoveOfSendKey(Keys.Left)

                        '###########################################################################'
                        '　　　↓ 進める？　transfer key (control+right) ↓ '
                        '###########################################################################'
                    Case Keys.Right
                        Call focusMoveOfSendKey(Keys.Right)

                End Select

            End If


        Catch ex As Exception
            DisplayException(Name, ex)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Saves the ini file and settings on a normal close; after a command-line send both are
    ''' skipped.
    ''' </summary>
    Private Sub frmMain_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed

        If NonWriteiniFile = False Then 'ファイル名がない？ 
            SetIniSendCordFileName()
            ExitDown()
        End If

    End Sub

    ''' <summary>
    ''' Returns False after telling the user when the name is empty or names no existing file.
    ''' </summary>
    Private Function fileNameExistCheck(ByVal fileName As String) As Boolean
        Try

            If (fileName = "") Then
                MessageBox.Show("**Error** コンボボックスに登録がありません。")
                Return (False)      ' ファイルなし
            End If

            If (System.IO.File.Exists(fileName) = False) Then
                MessageBox.Show("**Error** The file doesn't exist.")
                Return (False)
            End If

            Return (True)

        Catch ex As Exception
            DisplayException(Name, ex)
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Reads one 64-byte input report through the interrupt-transfer helper and accepts it only
    ''' when byte 1 is 153 and byte 2 is 0. Every early exit leaves the function at its default
    ''' value False, which SendCodeByOneLine treats as a failed reply.
    ''' </summary>
    Private Function GetRetInfo(ByVal lineNo As Integer, ByVal SendParams As String) As Boolean

        Dim InputReportData() As Byte = Nothing

        Dim InputOk As Boolean
        Try

            Dim MyInputReportViaInterruptTransfer As New Hid.InputReportViaInterruptTransfer

            If (readHandle Is Nothing) Then
                MessageBox.Show("**Error** readHandle Handle is invalid")
                Exit Function
            End If

            Array.Resize(InputReportData, USB_HID_SEND_DATA_MAX)
            MyInputReportViaInterruptTransfer.Read(hidHandle, readHandle, writeHandle, MyDeviceDetected, InputReportData, InputOk) 'Non-OSO

            If (InputOk = False) Then
                MessageBox.Show("**Error** The attempt to read a Feature report failed.")
                Exit Function
            End If

            If (InputReportData(1) = 153) And (InputReportData(2) = 0) Then
            Else
                ' The message carries the line number and the text sent, so the rejected line can
                ' be found in the file.
                MessageBox.Show("**Error** LineNo " & lineNo & " : data = " & SendParams)
                Exit Function
            End If

            GetRetInfo = True

        Catch ex As Exception
            DisplayException(Name, ex)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Builds one output report from a line, writes it and waits for the device's reply through
    ''' GetRetInfo, so lines go out strictly one at a time.
    ''' </summary>
    Private Function SendCodeByOneLine(ByVal lineNo As Integer, ByVal SendParams As String) As Boolean

        Dim indexDataSend As Integer
        Dim OutputReportData() As Byte = Nothing
        Dim len As Integer = SendParams.Length

        Try
            Dim MyOutputReportViaInterruptTransfer As New Hid.OutputReportViaInterruptTransfer

            ' The local buffer starts as Nothing, so Array.Resize makes a fresh zeroed 64-byte
            ' array on each call and no bytes from an earlier, longer line remain after the CR LF.
            Array.Resize(OutputReportData, USB_HID_SEND_DATA_MAX)    'Feature Reportデータ用バッファサイズを延長する
            '******************************************************************************************'
            'ASCIIで61文字に"CR+LF"を加えて、index=0に、Feature Report ID = 1' を入れる。   '
            '******************************************************************************************'
            If (len > 61) Then
                ' An over-long line is reported and then cut to its first 61 characters, which are
                ' still sent.
                MessageBox.Show("**Error**１行の文字数が制限を超えています。(ASCIIで61文字以下)")
                len = 61
            End If

            ' Byte 0 is the report ID; the text starts at byte 1.
            OutputReportData(0) = 1

            ' The loop leaves indexDataSend at len + 1, where CR goes: "abc" gives 1, 'a', 'b',
            ' 'c', 13, 10 and then zeros, an empty line gives 1, 13, 10, and at 61 characters LF
            ' lands on index 63, the last byte.
            For indexDataSend = 1 To len
                ' A character whose Asc value lies outside 0 to 255 makes CByte throw, which the
                ' Catch shows and rethrows.
                OutputReportData(indexDataSend) = CByte(Asc(Mid(SendParams, indexDataSend, 1)))
            Next

            '**************************************'
            'CR コードの後にLF コードを追加する。  '
            '**************************************'
            OutputReportData(indexDataSend) = &HD           'CR 13 (0x0d)
            OutputReportData(indexDataSend + 1) = &HA       'Lf 10 (0x0A)

            '*************************************************************************'
            SendCodeByOneLine = True     '成功！

            ' The report is built before this check, so a missing write handle is found only here;
            ' the handle is Nothing when no search has opened one.
            If (writeHandle Is Nothing) Then
                MessageBox.Show("**Error** writeHandle Handle is invalid")
                SendCodeByOneLine = False '失敗！'
                Exit Function
            End If

            Dim result As Boolean = MyOutputReportViaInterruptTransfer.Write(OutputReportData, writeHandle)

            If (result = False) Then
                MessageBox.Show("**Error** The attempt to write a Feature report failed.")
                SendCodeByOneLine = False '失敗！
                Exit Function
            End If

            'エラーメッセージ応答を呼び出し
            If GetRetInfo(lineNo, SendParams) = False Then
                ' A missing or rejected reply stops the file here; GetRetInfo has already shown
                ' its own message first.
                MessageBox.Show("**Error** return confirm from micon")
                SendCodeByOneLine = False '失敗！
                Exit Function
            End If


            '正常終了
            SendCodeByOneLine = True

        Catch ex As Exception
            DisplayException(Name, ex)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Sends a file line by line and returns False at the first line the device does not take,
    ''' after earlier lines have already gone out. Blank and comment lines are skipped but still
    ''' counted, so lineNo matches the line in the file.
    ''' </summary>
    Private Function SendKeyMouseCode(ByVal fileName As String) As Boolean
        Dim sr As System.IO.StreamReader = Nothing
        Try
            Dim index As Integer
            Dim line As String
            Dim SendresultOk As Boolean = True     ' true = 正常送信, false = 異常終了
            Dim lineNo As Integer = 0

            '***********************************'
            'ファイルの内容を行単位で読み込む。  '
            '***********************************'
            sr = New System.IO.StreamReader(fileName)

            '***********************************'
            ' Peek: 次に読み取る文字を返します。 '
            ' ストリームの終わりに達している    ' 
            '     -1 - End of Stream            '
            '***********************************'
            Do While sr.Peek() >= 0
                '************************************************************************'
                'StreamReader から行を読み取ります。
                '************************************************************************'
                line = sr.ReadLine()
                lineNo = lineNo + 1

                '####################################################################'
                '空行の時は line.Length = 0
                '空行でなければ以下の処理を行う
                '####################################################################'
                If (line.Length <> 0) Then

                    index = line.IndexOf("//", 0)
                    ' A "//" within the first seven characters marks the whole line as a comment;
                    ' a later one cuts off the rest. Example: "  // note" has index 2 and is
                    ' skipped, while "MOVE 10 20 // go" has index 11 and sends "MOVE 10 20 " with
                    ' its trailing space.
                    If (0 <= index) And (index <= 6) Then
                        'コメント行と判定の場合は処理をスキップ
                    Else
                        If (0 <= index) Then
                            line = Microsoft.VisualBasic.Left(line, index)
                        End If

                        '###########################################################
                        '各行ごとに Usbポートへの送信処理を行う。
                        '###########################################################
                        Dim result As Boolean = SendCodeByOneLine(lineNo, line)
                        If (result = False) Then        'usb送信を失敗？
                            MessageBox.Show("**Error** usb Hid Send")
                            SendresultOk = False   '失敗！
                            Exit Do
                        End If
                    End If

                End If
            Loop

            ' Reached after the last line and after an early Exit Do alike, so the reader is
            ' closed on both paths.
            sr.Close()

            SendKeyMouseCode = SendresultOk
        Catch ex As Exception
            ' The file is closed before a failed line's exception is shown and rethrown.
            If (sr IsNot Nothing) Then sr.Close()
            DisplayException(Name, ex)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Checks the file, records the combo text in the list, searches for the device only when none
    ''' is known, and then sends the file.
    ''' </summary>
    Private Sub SendFileToMaicon(ByVal fileName As String)

        Try
            If (fileNameExistCheck(fileName) = False) Then
                Exit Sub
            End If

            '【1】入力 ComboBox ＝>編集用ComboBoxの要素に追加する
            ComboBox1_TextAdd()      'コンボボックス項目登録1行目に追加 num=0

            If (MyDeviceDetected = False) Then      ' usb 機器にコネクトされていない？
                MyDeviceDetected = FindTheHid()

                If (MyDeviceDetected = False) Then
                    MessageBox.Show("**Error** 対象HID機器に接続出来ません。")
                    Exit Sub
                End If
            End If

            '*************************************************************************'
            'result = 成功 or 失敗の結果
            '*************************************************************************'
            Dim result As Boolean = SendKeyMouseCode(fileName)

            If (result = True) Then        '成功
                ' The CallBackTimers object is set up before the success message is shown and
                ' stopped once the message is dismissed.
                Dim callbackTimers As New CallBackTimers	'//wait
                callbackTimers.WaitTimersSet()	'//wait set

                MessageBox.Show("○送信が正常に終了しました。" & vbCrLf & "fileName = " & fileName)
                callbackTimers.KillTimerFunc()

            Else            ' 失敗
                ' Forgetting the device makes the next send call FindTheHid, which closes and
                ' reopens the handles.
                MyDeviceDetected = False
                MessageBox.Show("**Error** コマンドデータ送信異常です。")

            End If

        Catch ex As Exception
            DisplayException(Name, ex)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Sends whatever the combo text holds, whether typed, dropped or selected.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim fileName As String
        fileName = ComboBox1.Text
        Try

            SendFileToMaicon(fileName)

        Catch ex As Exception
            DisplayException(Name, ex)
            Throw
        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' After a Yes, every item that exactly matches the combo text is removed; the Retry loop
    ''' repeats the search until none is left, and the box then shows the first remaining item or
    ''' stays empty.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button3.Click

        Dim flag As Boolean = False
        Dim cIndex As Integer
        Dim fileName As String

        fileName = ComboBox1.Text       ' 文字列格納

        '【1】確認メッセージ => 削除
        Dim result As DialogResult = MessageBox.Show("ほんとうに削除しますか?", "削除", MessageBoxButtons.YesNo)
        If result = DialogResult.No Then
            Exit Sub
        End If

Retry:
        cIndex = -1
        cIndex = ComboBox1.FindStringExact(fileName, cIndex)
        If cIndex <> -1 Then
            ComboBox1.Items.RemoveAt(cIndex)
            flag = True
            GoTo Retry
        End If

        If flag Then
            ComboBox1.Text = ""

            If ComboBox1.Items.Count > 0 Then
                ComboBox1.Text = ComboBox1.GetItemText(ComboBox1.Items(0))
            End If

        End If

    End Sub

    ''' <summary>
    ''' Adds the combo text to the top of the list, as Enter in the combo box does.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button4.Click
        ComboBox1_TextAdd()
    End Sub

    ''' <summary>
    ''' Buttons 5 to 9 send list items 0 to 4; with fewer items, a button only shows an error.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button5.Click

        Dim fileName As String

        Try
            If (ComboBox1.Items.Count >= 1) Then
                fileName = ComboBox1.GetItemText(ComboBox1.Items(0))
                SendFileToMaicon(fileName)
            Else
                MessageBox.Show("**Error** コンボボックスに登録がありません。")
            End If

        Catch ex As Exception
            DisplayException(Name, ex)
            Throw
        End Try
    End Sub

    Private Sub Button6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button6.Click

        Dim fileName As String

        Try
            If (ComboBox1.Items.Count >= 2) Then
                fileName = ComboBox1.GetItemText(ComboBox1.Items(1))
                SendFileToMaicon(fileName)
            Else
                MessageBox.Show("**Error** コンボボックスに登録がありません。")
            End If

        Catch ex As Exception
            DisplayException(Name, ex)
            Throw
        End Try
    End Sub

    Private Sub Button7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button7.Click

        Dim fileName As String

        Try
            If (ComboBox1.Items.Count >= 3) Then
                fileName = ComboBox1.GetItemText(ComboBox1.Items(2))
                SendFileToMaicon(fileName)
            Else
                MessageBox.Show("**Error** コンボボックスに登録がありません。")
            End If

        Catch ex As Exception
            DisplayException(Name, ex)
            Throw
        End Try
    End Sub

    Private Sub Button8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button8.Click

        Dim fileName As String

        Try
            If (ComboBox1.Items.Count >= 4) Then
                fileName = ComboBox1.GetItemText(ComboBox1.Items(3))
                SendFileToMaicon(fileName)
            Else
                MessageBox.Show("**Error** コンボボックスに登録がありません。")
            End If

        Catch ex As Exception
            DisplayException(Name, ex)
            Throw
        End Try
    End Sub

    Private Sub Button9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button9.Click

        Dim fileName As String

        Try
            If (ComboBox1.Items.Count >= 5) Then
                fileName = ComboBox1.GetItemText(ComboBox1.Items(4))
                SendFileToMaicon(fileName)
            Else
                MessageBox.Show("**Error** コンボボックスに登録がありません。")
            End If

        Catch ex As Exception
            DisplayException(Name, ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Focusing a send button selects its list item, so moving with Alt and a digit or Ctrl and an
    ''' arrow shows which file the button will send.
    ''' </summary>
    Private Sub Button5_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button5.Enter
        If ComboBox1.Items.Count >= 1 Then
            ComboBox1.SelectedIndex = 0
        End If
    End Sub


    Private Sub Button6_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button6.Enter
        If ComboBox1.Items.Count >= 2 Then
            ComboBox1.SelectedIndex = 1
        End If
    End Sub

    Private Sub Button7_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button7.Enter

        If ComboBox1.Items.Count >= 3 Then
            ComboBox1.SelectedIndex = 2
        End If
    End Sub

    Private Sub Button8_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button8.Enter

        If ComboBox1.Items.Count >= 4 Then
            ComboBox1.SelectedIndex = 3
        End If
    End Sub

    Private Sub Button9_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button9.Enter
        If ComboBox1.Items.Count >= 5 Then
            ComboBox1.SelectedIndex = 4
        End If
    End Sub

    ''' <summary>
    ''' Offers a copy effect only for file drops; other data gets no effect and cannot be dropped.
    ''' </summary>
    Private Sub ComboBox1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ComboBox1.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    ''' <summary>
    ''' Only the first dropped file is used, and only if it exists; it goes into the combo text and
    ''' joins the list when it is sent or added.
    ''' </summary>
    Private Sub ComboBox1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ComboBox1.DragDrop
        Dim files = e.Data.GetData(DataFormats.FileDrop)
        Dim fileName As String = files(0)

        If Not (System.IO.File.Exists(fileName)) Then Exit Sub

        ComboBox1.Text = fileName

    End Sub

End Class
