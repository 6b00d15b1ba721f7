' Reads and writes key values in Windows INI files through the kernel32 profile-string functions,
' and works out where the program's backup INI file lives. GetDirIniFile sets the public folder
' and file fields from the command line or the current directory, and callers can then pass
' IniFullFileName to GetINIValue and SetINIValue. FileNameUsedRecently only shows message boxes
' with the startup path and the shell's recent-items folder.
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms

Public Class IniClass
    Private Const CSIDL_RECENT As Integer = 8
    Private Const CSIDL_SENDTO As Integer = 9
    ''' <summary>
    ''' Both path fields stay Nothing until GetDirIniFile runs.
    ''' </summary>
    Public IniFullFolderName As String
    Public IniFullFileName As String
    Private Const IniFileBackUp As String = "IniFileBack.txt"

    <DllImport("shell32.dll")> _
    Public Shared Function SHGetSpecialFolderLocation(ByVal hWndOwner As Integer, ByVal nFolder As Integer, ByRef ListId As Integer) As Integer
    End Function

    ''' <summary>
    ''' Sizes the buffer that SHGetPathFromIDList fills in FileNameUsedRecently.
    ''' </summary>
    Private Const MAX_PATH As Integer = 260

    <DllImport("shell32.dll", CharSet:=CharSet.Auto)> _
    Private Shared Function SHGetPathFromIDList(ByVal pidl As IntPtr, ByVal pszPath As StringBuilder) As Integer

    End Function

    <DllImport("KERNEL32.DLL", CharSet:=CharSet.Auto)> _
    Public Shared Function GetPrivateProfileString(ByVal lpAppName As  _
        String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal  _
        lpReturnedString As System.Text.StringBuilder, ByVal nSize As Int32, _
        ByVal lpFileName As String) As Int32
    End Function

    <DllImport("KERNEL32.DLL")> _
    Public Shared Function WritePrivateProfileString(ByVal lpAppName As  _
        String, ByVal lpKeyName As String, ByVal lpString As String, ByVal  _
        lpFileName As String) As Int32
    End Function

    <DllImport("KERNEL32.DLL", CharSet:=CharSet.Auto)> _
    Public Shared Function GetPrivateProfileInt(ByVal lpAppName As  _
        String, ByVal lpKeyName As String, ByVal nDefault As Int32, ByVal  _
        lpFileName As String) As Int32

    End Function

    ''' <summary>
    ''' Returns the stored text, or an empty string when the key or section is absent.
    ''' </summary>
    Public Function GetINIValue(ByVal key As String, ByVal Section As  _
    String, ByVal ININame As String) As String
        Dim strTemp As String
        Dim iPosition As Integer
        Dim sbTemp As New StringBuilder
        sbTemp.Capacity = 256
        ' "ERROR" is the default the API copies back for a missing key, and values longer than the
        ' 255 characters the buffer holds come back truncated.
        GetPrivateProfileString(Section, key, "ERROR", sbTemp,  _
        sbTemp.Capacity, ININame)
        iPosition = InStrRev(sbTemp.ToString, "ERROR")
        ' Only a result whose last "ERROR" starts at position 1 is cleared, so a missing key and a
        ' stored value of exactly "ERROR" both give "", while "MY ERROR" is kept.
        If iPosition = 1 Then
            strTemp = ""
        Else
            strTemp = sbTemp.ToString
        End If
        Return strTemp
    End Function

    Public Function SetINIValue(ByVal Value As String, ByVal key As  _
    String, ByVal Section As String, ByVal ININame As String) As  _
    Boolean
        ' The API's nonzero result converts to True, and zero converts to False.
        Return WritePrivateProfileString(Section, key, Value,  _
        ININame)
    End Function


    Public Sub GetDirIniFile()
        Dim DirAppFull As String = System.Environment.CommandLine()
        ' This drops everything up to ".exe" plus one more character, such as a closing quote. For
        ' "C:\a\t.exe" D:\x it keeps "D:\x", so the first argument is used as the folder; it keeps
        ' "" when nothing follows ".exe".
        DirAppFull = Trim(Mid(DirAppFull, InStr(DirAppFull, ".exe") + 5))
        'recuperer que Chemin 
        If DirAppFull = "" Or System.IO.Directory.Exists(DirAppFull) = False Then
            ' Falls back to the working directory when no argument was given or the argument names
            ' no existing folder.
            DirAppFull = System.IO.Directory.GetCurrentDirectory()
        End If
        IniFullFolderName = DirAppFull     ' recuperer  le folder ou ce trouve le fichier
        ' Appends a separator so that "C:\data" becomes "C:\data\IniFileBack.txt".
        If Microsoft.VisualBasic.Right(DirAppFull, 1) <> "\"c Then
            DirAppFull = DirAppFull & "\"c
        End If
        IniFullFileName = DirAppFull & IniFileBackUp
    End Sub

    Public Sub FileNameUsedRecently()
        Dim lpList As Integer
        Dim lpListPath As New StringBuilder(MAX_PATH)
        Dim DirAppStartUp As String
        Dim popupText As String
        SHGetSpecialFolderLocation(0, CSIDL_RECENT, lpList)
        ' Turns the item ID list into a file-system path, and the second message below is shown
        ' only when a non-empty path comes back.
        SHGetPathFromIDList(lpList, lpListPath)
        DirAppStartUp = System.Windows.Forms.Application.StartupPath
        popupText = "StartupPath => " + DirAppStartUp
        MessageBox.Show(popupText)
        If lpListPath.ToString <> "" Then
            'Position du Folder avec C:\WINDOWS\Recent
            Dim DirString As String = lpListPath.ToString
            popupText = "FileNameUsedRecently => " + DirString
            MessageBox.Show(popupText)
        End If
    End Sub


End Class
