''' <summary>
''' Debugging help for the HID classes. frmMain keeps one but calls no member of it.
''' </summary>
Public Class Debugging

End Class
