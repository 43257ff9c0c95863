Imports System.IO
Imports System.Reflection
Module Program
    ' === IMPORTS para manipulação de janelas ===
    Private Declare Function SetWindowPos Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr,
                                  ByVal X As Integer, ByVal Y As Integer,
                                  ByVal cx As Integer, ByVal cy As Integer,
                                  ByVal wFlags As Integer) As Boolean

    Private Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean

    Private Declare Function ShowWindow Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean

    ' Constantes para SetWindowPos
    Private Const HWND_TOPMOST As Integer = -1
    Private Const HWND_NOTOPMOST As Integer = -2
    ''' <summary>
    ''' SWP_NOMOVE and SWP_NOSIZE are combined with Or, so only the Z-order changes.
    ''' </summary>
    Private Const SWP_NOMOVE As Integer = &H2
    Private Const SWP_NOSIZE As Integer = &H1
    ''' <summary>
    ''' Restores a minimized window before it is brought to the front.
    ''' </summary>
    Private Const SW_RESTORE As Integer = 9

    ' === Valores padrão ===
    Private Const DEFAULT_INTERVAL As Integer = 2 ' segundos
    Private Const DEFAULT_WAIT_WINDOW As Integer = 10 ' minutos

    ''' <summary>
    ''' Aguarda o processo e a sua janela principal, e a mantém no topo
    ''' </summary>
    Sub Main()
        CreateDefaultSettings()
        Dim settings As Settings = ReadSettings()

        WaitForProcess(settings.ProcessName, settings.Interval)

        ' Aguarda a janela principal; com 0 minutos procura uma só vez
        Dim deadline As DateTime = DateTime.Now.AddMinutes(settings.WindowWaitTime)
        Do
            For Each proc As Process In Process.GetProcessesByName(settings.ProcessName)
                Dim hWnd As IntPtr = proc.MainWindowHandle
                If hWnd <> IntPtr.Zero Then
                    ShowWindow(hWnd, SW_RESTORE)
                    Dim success As Boolean = SetWindowPos(hWnd, New IntPtr(HWND_TOPMOST), 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE)
                    SetForegroundWindow(hWnd)
                    WriteToLog(settings.ProcessName, settings.Interval, success)
                    Return
                End If
            Next
            If DateTime.Now >= deadline Then Exit Do
            System.Threading.Thread.Sleep(settings.Interval * 1000)
        Loop

        WriteToLog(settings.ProcessName, settings.Interval, False, $"No main window found within {settings.WindowWaitTime} minute(s)")
    End Sub

    ''' <summary>
    ''' Obtém o caminho do diretório do executável
    ''' </summary>
    Private Function GetApplicationPath() As String
        Return Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)
    End Function

    ''' <summary>
    ''' Escreve no log
    ''' </summary>
    Private Sub WriteToLog(ByVal processName As String, ByVal interval As Integer, ByVal success As Boolean, Optional ByVal message As String = "")
        Try
            Dim logPath As String = Path.Combine(GetApplicationPath(), "application.log")
            Dim timestamp As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
            Dim status As String = If(success, "Success", "Failed")
            Dim logEntry As String = $"{timestamp} - Process: {processName}, Interval: {interval}s, Status: {status}"

            If Not String.IsNullOrEmpty(message) Then
                logEntry &= $" - {message}"
            End If

            ' AppendAllText creates the log on first use. Any failure is swallowed, so logging
            ' never stops the monitoring.
            File.AppendAllText(logPath, logEntry & Environment.NewLine)
        Catch ex As Exception
            ' Silenciosamente ignora erros de log
        End Try
    End Sub

    ''' <summary>
    ''' Lê as configurações de um arquivo de settings
    ''' </summary>
    Private Function ReadSettings() As Settings
        Try
            Dim settingsPath As String = Path.Combine(GetApplicationPath(), "settings.txt")

            If File.Exists(settingsPath) Then
                Dim lines() As String = File.ReadAllLines(settingsPath)
                Dim processName As String = "YourAppName"
                Dim interval As Integer = DEFAULT_INTERVAL
                Dim windowWaitTime As Integer = DEFAULT_WAIT_WINDOW
                Dim parsedValue As Integer

                ' Linha 1: Nome do processo
                If lines.Length > 0 Then
                    ' An empty first line gives an empty process name.
                    processName = lines(0).Trim()
                End If

                ' Linha 2: Intervalo em segundos
                If lines.Length > 1 Then
                    ' A line that does not parse keeps the default. parsedValue is only copied on
                    ' success, so a failed parse never leaves 0 behind.
                    If Integer.TryParse(lines(1).Trim(), parsedValue) Then interval = parsedValue
                End If

                ' Linha 3: Timeout em minutos
                If lines.Length > 2 Then
                    If Integer.TryParse(lines(2).Trim(), parsedValue) Then windowWaitTime = parsedValue
                End If

                Return New Settings With {.ProcessName = processName, .Interval = interval, .WindowWaitTime = windowWaitTime}
            End If
        Catch ex As Exception
            ' Usa valores padrão em caso de erro
        End Try

        ' This is reached when the file is missing or reading it throws.
        Return New Settings With {.ProcessName = "YourAppName", .Interval = DEFAULT_INTERVAL, .WindowWaitTime = DEFAULT_WAIT_WINDOW}
    End Function

    ''' <summary>
    ''' Cria arquivo de settings padrão se não existir
    ''' </summary>
    Private Sub CreateDefaultSettings()
        Try
            Dim settingsPath As String = Path.Combine(GetApplicationPath(), "settings.txt")

            If Not File.Exists(settingsPath) Then
                ' The line order must match ReadSettings: name, then interval in seconds, then
                ' wait time in minutes.
                Dim defaultContent As String = $"YourAppName{Environment.NewLine}{DEFAULT_INTERVAL}{Environment.NewLine}{DEFAULT_WAIT_WINDOW}"
                File.WriteAllText(settingsPath, defaultContent)
            End If
        Catch ex As Exception
            ' Silenciosamente ignora erros
        End Try
    End Sub

    ''' <summary>
    ''' Monitora se um processo está em execução
    ''' </summary>
    Private Function WaitForProcess(ByVal processName As String, ByVal checkInterval As Integer) As Boolean
        ' The loop only exits when a matching process is found. WindowWaitTime plays no part here.
        While True
            Try

                Dim processes() As Process = Process.GetProcessesByName(processName)

                If processes.Length > 0 Then
                    ' Processo encontrado!
                    Return True
                End If

                ' Processo não encontrado, aguarda o intervalo
                System.Threading.Thread.Sleep(checkInterval * 1000)

            Catch ex As Exception
                ' Erro ao monitorar - log e continua
                WriteToLog(processName, checkInterval, False, $"Error while monitoring: {ex.Message}")
                ' Sleeping after an error too keeps a repeating failure from spinning the loop and
                ' flooding the log. The interval is in seconds, so 2 becomes 2000 ms.
                System.Threading.Thread.Sleep(checkInterval * 1000)
            End Try
        End While
    End Function

End Module

''' <summary>
''' Classe para armazenar configurações
''' </summary>
Public Class Settings
    Public Property ProcessName As String
    Public Property Interval As Integer
    Public Property WindowWaitTime As Integer
End Class
