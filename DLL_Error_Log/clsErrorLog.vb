Public Class clsErrorLog
    ''' <summary>Appends the time and the exception (message and stack) to ErrorLog.txt beside the running program.</summary>
    Public Sub errLog(ByVal ex As Exception)
        IO.File.AppendAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ErrorLog.txt"),
                              Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & ex.ToString() & Environment.NewLine)
    End Sub
End Class
