Imports System.Threading

''' <summary>The program run as its users run it, DICOM.exe under Mono, driven through the X display.</summary>
Public Class ProcessTests
    Implements IDisposable

    Private ReadOnly m_Dir As String = NewTempDir()
    Private ReadOnly m_Started As New List(Of Process)

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Process In m_Started
            If Not p.HasExited Then p.Kill()
        Next
    End Sub

    ''' <summary>Starts the program; its single-instance lock lies in this test's own temporary folder.</summary>
    Private Function StartProgram() As Process
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DICOM.exe") & """") With {.UseShellExecute = False, .WorkingDirectory = m_Dir}
        psi.EnvironmentVariables("TMPDIR") = m_Dir
        Dim p As Process = Process.Start(psi)
        m_Started.Add(p)
        Return p
    End Function

    ''' <summary>The X window of the main form (titled DICOM変換), once it is shown.</summary>
    Private Function MainWindow() As String
        For i As Integer = 1 To 120
            Dim ids As String() = Run("xdotool", "search --name ""^DICOM""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
            If ids.Length > 0 AndAlso IsNumeric(ids(0)) Then Return ids(0)
            Thread.Sleep(500)
        Next
        Throw New TimeoutException("The main window did not appear")
    End Function

    <Fact>
    Public Sub Start_SecondInstanceIsRefusedAndEnds()
        Dim first As Process = StartProgram()
        MainWindow()
        Dim second As Process = StartProgram()
        ' The second instance waits on 既に起動しています in the middle of the screen; with the
        ' pointer over it, Enter answers it and the instance ends. (Mono may fail in a finalizer
        ' on the way out, so the exit code is not looked at.)
        Assert.False(second.WaitForExit(3000))
        For i As Integer = 1 To 60
            Run("xdotool", "mousemove --polar 0 0 key Return")
            If second.WaitForExit(500) Then Exit For
        Next
        Assert.True(second.HasExited)
        Assert.False(first.HasExited)
    End Sub

    <Fact>
    Public Sub Close_EndsTheProgram()
        Dim program As Process = StartProgram()
        ' 終了 lies at (457, 401) in the panel at (0, 44), and is 79 x 47.
        Run("xdotool", "mousemove --window " & MainWindow() & " 496 468 click 1")
        Assert.True(program.WaitForExit(20000))
        Assert.Equal(0, program.ExitCode)
    End Sub

End Class
