Public Module SharedGlobals
    ''' <summary>
    ''' Appends one time-stamped line to the program's log, named after the program, in the temp
    ''' folder (for example /tmp/Tutis.log).
    ''' </summary>
    Public Sub WriteToLog(ByVal location As String, ByVal text As String)
        Dim logName As String = Process.GetCurrentProcess().ProcessName & ".log"
        IO.File.AppendAllText(IO.Path.Combine(IO.Path.GetTempPath(), logName), Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & location & ": " & text & Environment.NewLine)
    End Sub
End Module
