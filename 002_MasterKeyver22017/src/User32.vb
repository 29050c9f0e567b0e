Imports System.Text
''' <summary>
''' Win32 declarations for scanning top-level window titles. The A aliases read titles as ANSI text
''' in the system code page.
''' </summary>
Class User32
    Declare Function GetWindowText Lib "user32.dll" Alias _
        "GetWindowTextA" (ByVal hWnd As Integer, ByVal lpString As StringBuilder, ByVal nMaxCount As Integer) As Integer

    Declare Function GetWindowTextLength Lib "user32.dll" Alias _
        "GetWindowTextLengthA" (ByVal hWnd As IntPtr) As Integer

    Declare Function EnumWindows Lib "user32.dll" Alias _
        "EnumWindows" (ByVal lpEnumFunc As EnumWindowsProc, ByVal lParam As IntPtr) As Boolean

    Delegate Function EnumWindowsProc(ByVal hWnd As Integer, ByVal lParam As Integer) As Boolean
End Class
