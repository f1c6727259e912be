''' <summary>
''' Declares the user32 calls and constants for subclassing a window. SetWindowLong with GWL_WNDPROC
''' installs a SubClassProcDelegate as the window's procedure and returns the previous one, which is
''' kept in preWinProc so CallWindowProc can forward messages to it. The delegate must stay
''' referenced while it is installed.
''' </summary>
Module Module1
    ''' <summary>
    ''' 窗口过程委托，与 Form1.WndProc 的签名相同
    ''' </summary>
    Public Delegate Function SubClassProcDelegate(ByVal hwnd As Integer,
                            ByVal Msg As Integer, ByVal wParam As Integer,
                            ByVal lParam As Integer) As Integer

    Public Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
    Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As SubClassProcDelegate) As Integer
    Public Declare Function CallWindowProc Lib "user32" Alias "CallWindowProcA" (ByVal lpPrevWndFunc As Integer, ByVal hwnd As Integer, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Public Const GWL_WNDPROC As Integer = -4
    Public Const WM_QUERYENDSESSION As Integer = &H11
    Public Const WM_POWERBROADCAST As Integer = &H218
    ''' <summary>
    ''' This is the wParam value that marks a WM_POWERBROADCAST as a request for permission to
    ''' suspend.
    ''' </summary>
    Public Const PBT_APMQUERYSUSPEND As Integer = &H0

    ''' <summary>
    ''' 原来的窗口过程
    ''' </summary>
    Public preWinProc As Integer
End Module
