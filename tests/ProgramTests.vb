Imports System.IO

Public Class ProgramTests

    ' Jobs 1 to 3: the program starts on its window, runs its loop, and ends with code 0 on Escape.
    <Fact>
    Public Sub StartsOnItsWindowAndEndsOnEscape()
        ' The log is deleted first, so the final Contains can only match this run.
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim logFile As String = Path.Combine(folder, "Engine Test Log.txt")
        File.Delete(logFile)

        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(folder, "EngineTest.exe") & """")
        start.UseShellExecute = False
        start.WorkingDirectory = folder
        ' MONO_IOMAP=all lets Mono resolve file paths whose case or separators differ from the
        ' disk.
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using program As Process = Process.Start(start)
            Dim window As String = ""
            Dim waited As New Stopwatch
            waited.Start()
            ' Polls every half second for up to a minute; xdotool prints one window id per line,
            ' and the first is taken.
            Do While window = "" AndAlso waited.Elapsed.TotalSeconds < 60
                Threading.Thread.Sleep(500)
                window = Xdotool("search --onlyvisible --name ""^Engine Test$""").Split(ChrW(10))(0).Trim
            Loop
            Assert.NotEqual("", window)

            ' The loop keeps the program running until Escape is pressed.
            Threading.Thread.Sleep(1000)
            Assert.False(program.HasExited)

            ' Escape goes to that window only, and the program must then exit within 30 seconds
            ' with code 0.
            Xdotool("key --window " & window & " Escape")
            Assert.True(program.WaitForExit(30000), "the program did not end on Escape")
            Assert.Equal(0, program.ExitCode)
        End Using
        ' TVEngine.Init3DWindowed writes this line, showing the engine started.
        Assert.Contains("Engine started windowed on window", File.ReadAllText(logFile))
    End Sub

    Private Function Xdotool(ByVal args As String) As String
        Dim start As New ProcessStartInfo("xdotool", args)
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        Using tool As Process = Process.Start(start)
            ' Output is read to the end before WaitForExit, so a full pipe cannot block the tool.
            Dim output As String = tool.StandardOutput.ReadToEnd()
            tool.WaitForExit()
            Return output
        End Using
    End Function

End Class
