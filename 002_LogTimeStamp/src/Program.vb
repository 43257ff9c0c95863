' Appends a line with the local start time to timestamp_log.txt beside the running assembly.
Imports System.IO


Module Program

    Sub Main(args As String())
        Try
            ' Log the application start time to a text file
            Dim logFilePath As String = Path.Combine(GetApplicationPath(), "timestamp_log.txt")
            ' Local 24-hour time, so 3 pm gives 15:00:00.
            Dim currentTime As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
            Dim logMessage As String = String.Format("Application started at: {0}", currentTime)
            ' Creates the file if absent, and earlier lines are kept.
            File.AppendAllText(logFilePath, logMessage & Environment.NewLine)


        Catch ex As Exception
        End Try
    End Sub

    Private Function GetApplicationPath() As String
        ' Uses the assembly's folder, not the working directory.
        Return Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

End Module
