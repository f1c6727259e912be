''' <summary>
''' Starts the program as a user does, on the user32 stand-in, and types it Windows' messages.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' This is four levels above the test output folder. The program path, the working directory
    ''' and the stubs folder are all resolved from it.
    ''' </summary>
    Private ReadOnly root As String = IO.Path.GetFullPath(IO.Path.Combine(AppContext.BaseDirectory, "..", "..", "..", ".."))
    Private ReadOnly program As Process

    Public Sub New()
        Dim info As New ProcessStartInfo("mono", "src/bin/Debug/net48/HandleShutDown.exe") With {
            .WorkingDirectory = root, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        ' This makes the program's native user32 calls load from the stubs folder.
        info.Environment("LD_LIBRARY_PATH") = IO.Path.Combine(root, "stubs")
        program = Process.Start(info)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not program.HasExited Then program.Kill()
        program.Dispose()
    End Sub

    Private Shared Function Run(file As String, arguments As String) As String
        ' Stdout is read to the end before waiting, so a full pipe cannot block the child. The
        ' result is trimmed, and is empty when the tool printed nothing.
        Using command = Process.Start(New ProcessStartInfo(file, arguments) With {.RedirectStandardOutput = True})
            Dim output = command.StandardOutput.ReadToEnd()
            command.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    <Theory>
    <InlineData("17 0 0")>
    <InlineData("536 0 0")>
    Public Sub QueryShowsTheBoxAndEndsTheProgram(message As String)
        ' Each line holds the message, wParam and lParam in decimal. 17 is WM_QUERYENDSESSION, and
        ' 536 with wParam 0 is WM_POWERBROADCAST with PBT_APMQUERYSUSPEND.
        program.StandardInput.WriteLine(message)
        program.StandardInput.Flush()
        ' xdotool stops on a window that closes while it searches, so search again until 20 s have passed.
        Dim box = "", deadline = DateTime.Now.AddSeconds(20)
        Do While box = "" AndAlso DateTime.Now < deadline
            box = Run("timeout", "20 xdotool search --sync --name ^OK$")
        Loop
        Assert.NotEqual("", box)
        Assert.False(program.HasExited)
        ' The search output may hold several window ids, one per line, and Return is sent to the
        ' first.
        Run("xdotool", "key --window " & box.Split(vbLf)(0) & " Return")
        Assert.True(program.WaitForExit(20000))
        Assert.Equal(0, program.ExitCode)
    End Sub

    <Theory>
    <InlineData("536 1 0")>
    <InlineData("22 0 0")>
    Public Sub OtherMessageReachesTheWindowsOwnProcedure(message As String)
        program.StandardInput.WriteLine(message)
        program.StandardInput.Flush()
        ' The line is read asynchronously so a silent program fails the test after 20 s instead of
        ' hanging it. For example, "536 1 0" expects "message 536 reached the window's own
        ' procedure".
        Dim line = program.StandardOutput.ReadLineAsync()
        Assert.True(line.Wait(20000))
        Assert.Equal("message " & message.Split(" "c)(0) & " reached the window's own procedure", line.Result)
        Assert.False(program.HasExited)
    End Sub
End Class
