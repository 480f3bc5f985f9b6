' Stand-in for the product's setup program: it only records that it ran, appending one line
' (time and path) to ElnetoSetup.log in the temp folder, and exits.
Module Setup
    Sub Main()
        IO.File.AppendAllText(IO.Path.Combine(IO.Path.GetTempPath(), "ElnetoSetup.log"), Now.ToString("s") & " " & Reflection.Assembly.GetExecutingAssembly().Location & vbLf)
    End Sub
End Module
