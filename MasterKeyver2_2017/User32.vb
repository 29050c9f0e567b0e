Imports System.Text
''' <summary>
''' Win32 declarations for scanning top-level window titles. The A aliases read titles as ANSI text
''' in the system code page.
''' </summary>
Public Class User32
    Declare Function GetWindowText Lib "user32.dll" Alias _
        "GetWindowTextA" (ByVal hWnd As Integer, ByVal lpString As StringBuilder, ByVal nMaxCount As Integer) As Integer

    Declare Function GetWindowTextLength Lib "user32.dll" Alias _
        "GetWindowTextLengthA" (ByVal hWnd As IntPtr) As Integer

    Declare Function EnumWindows Lib "user32.dll" Alias _
        "EnumWindows" (ByVal lpEnumFunc As EnumWindowsProc, ByVal lParam As IntPtr) As Boolean

    Declare Function EnumChildWindows Lib "user32.dll" (ByVal hWndParent As Integer, ByVal lpEnumFunc As EnumWindowsProc, ByVal lParam As Integer) As Boolean

    Declare Function SendMessage Lib "user32.dll" Alias _
        "SendMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Public Const WM_CLOSE As Integer = &H10
    Public Const WM_LBUTTONDOWN As Integer = &H201
    Public Const WM_LBUTTONUP As Integer = &H202
    Public Const BM_SETSTATE As Integer = &HF3
    Public Const BM_CLICK As Integer = &HF5

    Delegate Function EnumWindowsProc(ByVal hWnd As Integer, ByVal lParam As Integer) As Boolean
End Class
