''' <summary>
''' Hides the form and replaces its window procedure with WndProc, so it can watch for system
''' messages. A logoff query or a suspend query shows a message box and then ends the process. Every
''' other message goes on to the saved previous procedure.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Keeping the delegate in a field keeps it alive while native code holds a pointer to it.
    ''' </summary>
    Private procDelegate As SubClassProcDelegate

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '重定向默认的窗体过程
        preWinProc = GetWindowLong(Me.Handle.ToInt32(), GWL_WNDPROC)
        procDelegate = New SubClassProcDelegate(AddressOf WndProc)
        SetWindowLong(Me.Handle.ToInt32(), GWL_WNDPROC, procDelegate)
        ' Zero opacity keeps the form unseen while its handle still receives messages.
        Me.Opacity = 0
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Windows 自定义窗体过程实现
    ''' </summary>
    ''' <param name="hwnd">窗口句柄</param>
    ''' <param name="Msg">消息常量</param>
    ''' <param name="wParam">其他信息</param>
    ''' <param name="lParam">其他信息</param>
    ''' <returns>消息处理结果</returns>
    Public Function WndProc(ByVal hwnd As Integer,
                            ByVal Msg As Integer, ByVal wParam As Integer,
                            ByVal lParam As Integer) As Integer
        If Msg = WM_QUERYENDSESSION Then
            MsgBox("要注销吗？文档都保存了吗？", vbInformation, "提示")
            End
        ElseIf Msg = WM_POWERBROADCAST Then
            ' Only the suspend query is intercepted. Other power events fall through and are
            ' forwarded.
            If wParam = PBT_APMQUERYSUSPEND Then
                MsgBox("要关机吗？文档都保存了吗？", vbInformation, "提示")
                End
            End If
        End If
        ' 处理未拦截的Windows消息
        Return CallWindowProc(preWinProc, hwnd, Msg, wParam, lParam)
    End Function
End Class
