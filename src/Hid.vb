Imports System.Runtime.InteropServices
Imports System.Threading
Imports Microsoft.Win32.SafeHandles

''' <summary>
''' hid.dll's calls for one HID device: its attributes and capabilities, its queue of input
''' reports, and the reports written to it and read from it by interrupt transfer.
''' </summary>
Public Class Hid

    Private Const HIDP_STATUS_SUCCESS As Int32 = &H110000

    Public Capabilities As HIDP_CAPS

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure HIDD_ATTRIBUTES
        Dim Size As Int32
        Dim VendorID As UInt16
        Dim ProductID As UInt16
        Dim VersionNumber As UInt16
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure HIDP_CAPS
        Dim Usage As UInt16
        Dim UsagePage As UInt16
        Dim InputReportByteLength As UInt16
        Dim OutputReportByteLength As UInt16
        Dim FeatureReportByteLength As UInt16
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=17)> Dim Reserved() As UInt16
        Dim NumberLinkCollectionNodes As UInt16
        Dim NumberInputButtonCaps As UInt16
        Dim NumberInputValueCaps As UInt16
        Dim NumberInputDataIndices As UInt16
        Dim NumberOutputButtonCaps As UInt16
        Dim NumberOutputValueCaps As UInt16
        Dim NumberOutputDataIndices As UInt16
        Dim NumberFeatureButtonCaps As UInt16
        Dim NumberFeatureValueCaps As UInt16
        Dim NumberFeatureDataIndices As UInt16
    End Structure

    <DllImport("hid.dll", SetLastError:=True)> _
    Public Shared Function HidD_FlushQueue(ByVal HidDeviceObject As SafeFileHandle) As <MarshalAs(UnmanagedType.U1)> Boolean
    End Function

    <DllImport("hid.dll", SetLastError:=True)> _
    Public Shared Function HidD_FreePreparsedData(ByVal PreparsedData As IntPtr) As <MarshalAs(UnmanagedType.U1)> Boolean
    End Function

    <DllImport("hid.dll", SetLastError:=True)> _
    Public Shared Function HidD_GetAttributes(ByVal HidDeviceObject As SafeFileHandle, ByRef Attributes As HIDD_ATTRIBUTES) As <MarshalAs(UnmanagedType.U1)> Boolean
    End Function

    <DllImport("hid.dll", SetLastError:=True)> _
    Public Shared Sub HidD_GetHidGuid(ByRef HidGuid As System.Guid)
    End Sub

    <DllImport("hid.dll", SetLastError:=True)> _
    Public Shared Function HidD_GetNumInputBuffers(ByVal HidDeviceObject As SafeFileHandle, ByRef NumberBuffers As Int32) As <MarshalAs(UnmanagedType.U1)> Boolean
    End Function

    <DllImport("hid.dll", SetLastError:=True)> _
    Public Shared Function HidD_GetPreparsedData(ByVal HidDeviceObject As SafeFileHandle, ByRef PreparsedData As IntPtr) As <MarshalAs(UnmanagedType.U1)> Boolean
    End Function

    <DllImport("hid.dll", SetLastError:=True)> _
    Public Shared Function HidP_GetCaps(ByVal PreparsedData As IntPtr, ByRef Capabilities As HIDP_CAPS) As Int32
    End Function

    ''' <summary>
    ''' Reads the device's capabilities into Capabilities and returns them.
    ''' </summary>
    Public Function GetDeviceCapabilities(ByVal hidHandle As SafeFileHandle) As HIDP_CAPS
        Dim preparsedData As IntPtr

        If HidD_GetPreparsedData(hidHandle, preparsedData) Then
            If HidP_GetCaps(preparsedData, Capabilities) <> HIDP_STATUS_SUCCESS Then
                Capabilities = New HIDP_CAPS
            End If
            HidD_FreePreparsedData(preparsedData)
        End If

        Return Capabilities
    End Function

    ''' <summary>
    ''' The usage page and usage of the device's top-level collection, as "UsagePage FF00 Usage 0001".
    ''' </summary>
    Public Function GetHidUsage(ByVal MyCapabilities As HIDP_CAPS) As String
        Return String.Format("UsagePage {0:X4} Usage {1:X4}", MyCapabilities.UsagePage, MyCapabilities.Usage)
    End Function

    Public Function GetNumberOfInputBuffers(ByVal hidDeviceObject As SafeFileHandle, ByRef numberOfInputBuffers As Int32) As Boolean
        Return HidD_GetNumInputBuffers(hidDeviceObject, numberOfInputBuffers)
    End Function

    ''' <summary>
    ''' Drops the input reports that the device has queued.
    ''' </summary>
    Public Function FlushQueue(ByVal hidHandle As SafeFileHandle) As Boolean
        Return HidD_FlushQueue(hidHandle)
    End Function

    ''' <summary>
    ''' Writes one output report, report ID first, on a handle opened for writing.
    ''' </summary>
    Public Class OutputReportViaInterruptTransfer

        Public Function Write(ByVal outputReportBuffer() As Byte, ByVal writeHandle As SafeFileHandle) As Boolean
            Dim numberOfBytesWritten As Int32

            Return FileIO.WriteFile(writeHandle, outputReportBuffer, outputReportBuffer.Length, numberOfBytesWritten, IntPtr.Zero)
        End Function

    End Class

    ''' <summary>
    ''' Reads one input report on the overlapped read handle.
    ''' </summary>
    Public Class InputReportViaInterruptTransfer

        ' How long Read waits for an input report, in milliseconds.
        Private Const READ_TIMEOUT As Int32 = 3000

        ''' <summary>
        ''' Fills inputReportBuffer with the next input report. When none comes within READ_TIMEOUT,
        ''' the read is cancelled, the three handles are closed, and success and myDeviceDetected
        ''' are False.
        ''' </summary>
        Public Sub Read(ByVal hidHandle As SafeFileHandle, ByVal readHandle As SafeFileHandle, ByVal writeHandle As SafeFileHandle, ByRef myDeviceDetected As Boolean, ByRef inputReportBuffer() As Byte, ByRef success As Boolean)
            Dim eventObject As IntPtr = FileIO.CreateEvent(IntPtr.Zero, False, False, "")
            Dim hidOverlapped As New NativeOverlapped
            Dim nonManagedBuffer As IntPtr = Marshal.AllocHGlobal(inputReportBuffer.Length)
            Dim nonManagedOverlapped As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(hidOverlapped))
            Dim numberOfBytesRead As Int32

            Try
                hidOverlapped.EventHandle = eventObject
                Marshal.StructureToPtr(hidOverlapped, nonManagedOverlapped, False)

                success = FileIO.ReadFile(readHandle, nonManagedBuffer, inputReportBuffer.Length, numberOfBytesRead, nonManagedOverlapped)

                If Not success Then
                    ' The read is pending: wait for the report to arrive.
                    If FileIO.WaitForSingleObject(eventObject, READ_TIMEOUT) = FileIO.WAIT_OBJECT_0 Then
                        success = FileIO.GetOverlappedResult(readHandle, nonManagedOverlapped, numberOfBytesRead, False)
                    Else
                        FileIO.CancelIo(readHandle)
                        hidHandle.Close()
                        readHandle.Close()
                        writeHandle.Close()
                        myDeviceDetected = False
                    End If
                End If

                If success Then
                    Marshal.Copy(nonManagedBuffer, inputReportBuffer, 0, numberOfBytesRead)
                End If
            Finally
                Marshal.FreeHGlobal(nonManagedOverlapped)
                Marshal.FreeHGlobal(nonManagedBuffer)
                FileIO.CloseHandle(eventObject)
            End Try
        End Sub

    End Class

End Class
