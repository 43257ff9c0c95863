''' <summary>
''' Starts the built programs beside the tests, as a user starts them; their files are in that folder.
''' </summary>
Public Module Programs
    Function Start(name As String) As Process
        ' Quoting the path keeps a base folder that contains spaces as one argument to the dotnet
        ' host.
        Return Process.Start("dotnet", $"""{Beside(name & ".dll")}""")
    End Function

    Function Beside(file As String) As String
        Return Path.Combine(AppContext.BaseDirectory, file)
    End Function
End Module

Public Class LogTimeStampTests
    <Fact>
    Public Sub EachStartAppendsOneLocalTimeLine()
        Dim log As String = Beside("timestamp_log.txt")
        File.WriteAllText(log, "earlier" & Environment.NewLine)
        ' One second is taken off because the logged time has whole seconds only, so a truncated
        ' stamp can fall just before DateTime.Now.
        Dim before As DateTime = DateTime.Now.AddSeconds(-1)

        Start("LogTimeStamp").WaitForExit()
        Start("LogTimeStamp").WaitForExit()

        Dim lines() As String = File.ReadAllLines(log)
        ' The one seeded line plus one line per start gives 1 + 2 = 3, which shows the program
        ' appends rather than overwrites.
        Assert.Equal(3, lines.Length)
        Assert.Equal("earlier", lines(0))
        For Each line As String In lines.Skip(1)
            Assert.StartsWith("Application started at: ", line)
            ' The stamp begins at index 24, the length of "Application started at: ".
            Dim time As DateTime = DateTime.ParseExact(line.Substring(24), "yyyy-MM-dd HH:mm:ss", Nothing)
            Assert.InRange(time, before, DateTime.Now)
        Next
    End Sub
End Class

Public Class SilentOnTopTests
    <Fact>
    Public Sub FirstStartWritesDefaultSettingsThenWaits()
        Dim settings As String = Beside("settings.txt")
        ' The expected text has no trailing newline, so the file must match exactly.
        Dim expected As String = String.Join(Environment.NewLine, "YourAppName", "2", "10")
        File.Delete(settings)

        Dim program As Process = Start("SyvoVikSilentOnTop")
        Try
            ' The program keeps running, so the test polls up to 100 times at 100 ms, about ten
            ' seconds.
            For tries As Integer = 1 To 100
                If File.Exists(settings) AndAlso File.ReadAllText(settings) = expected Then Exit For
                Thread.Sleep(100)
            Next
            Assert.Equal(expected, File.ReadAllText(settings))
            Assert.False(program.HasExited)
        Finally
            ' Kill sits in Finally so a failed assert still stops the program.
            program.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub RunningProcessWithoutWindowLogsFailed()
        ' The test host's own name guarantees that a process by that name is running.
        Dim name As String = Process.GetCurrentProcess().ProcessName
        ' From the asserted log line, "soon" gives an interval of 2s, the default, and "0" gives 0
        ' minutes.
        File.WriteAllLines(Beside("settings.txt"), {name, "soon", "0"})
        File.Delete(Beside("application.log"))

        Dim program As Process = Start("SyvoVikSilentOnTop")
        Try
            Assert.True(program.WaitForExit(30000))
        Finally
            program.Kill()
        End Try

        Dim line As String = Assert.Single(File.ReadAllLines(Beside("application.log")))
        Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d - ", line)
        ' Substring(19) skips the 19-character stamp already checked by the pattern above.
        Assert.Equal($" - Process: {name}, Interval: 2s, Status: Failed - No main window found within 0 minute(s)", line.Substring(19))
    End Sub
End Class
