Public Class Logging

    Public Enum LogType
        [ERROR]
    End Enum

    'Returns the log file of that type, in the logs folder beside the launcher
    Public Shared Function CreateLogFile(type As LogType) As String
        Dim folder As String = Path.Combine(Application.StartupPath, "logs")
        Directory.CreateDirectory(folder)
        Return Path.Combine(folder, type.ToString() & ".log")
    End Function

    'Appends a line: the time, the function's name and the message.
    'writeConsole also prints it; withThread names the thread (DownloadFile runs on the worker and the UI thread)
    Public Shared Sub WriteLogs(writeConsole As Boolean, functionName As String, message As String, logFile As String, withThread As Boolean)
        Dim line As String = Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " [" & functionName & "] "
        If withThread Then
            line &= "(thread " & Threading.Thread.CurrentThread.ManagedThreadId & ") "
        End If
        line &= message
        If writeConsole Then
            Console.WriteLine(line)
        End If
        File.AppendAllText(logFile, line & Environment.NewLine)
    End Sub

End Class
