Imports System.Reflection

' The tests share the current folder and the environment of the process, so they run one by one.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: a settings folder of their own, the main window opened on it, and the
''' window's own event handlers raised as Windows Forms raises them.
''' </summary>
Friend Module Fixtures

    ''' <summary>
    ''' Makes a new folder the current one, where the program keeps IniFileBack.txt, and writes
    ''' iniLines there when there are any.
    ''' </summary>
    Function NewFolder(ByVal ParamArray iniLines() As String) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(folder)
        Directory.SetCurrentDirectory(folder)
        If iniLines.Length > 0 Then File.WriteAllLines(Path.Combine(folder, "IniFileBack.txt"), iniLines)
        Return folder
    End Function

    Function OpenForm() As frmMain
        Dim form As New frmMain
        form.Show()
        Return form
    End Function

    Function Items(ByVal form As frmMain) As String()
        Return form.ComboBox1.Items.Cast(Of String).ToArray()
    End Function

    ''' <summary>
    ''' Calls a control's protected On... method, such as OnKeyDown, which raises its event.
    ''' </summary>
    Sub Raise(ByVal target As Control, ByVal onMethod As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(onMethod, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {e})
    End Sub

End Module
