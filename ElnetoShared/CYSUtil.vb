''' <summary>
''' The settings application name (the current profile), message boxes and language strings
''' shared by the programs.
''' </summary>
Public Class CYSUtil
    Private Shared m_appTitle As String = "ElnetoSoftware"
    Private Shared m_productNamespace As String = "ElnetoSoftware"

    Public Shared Sub YSUtil_Initialize(ByVal appTitle As String, ByVal productNamespace As String)
        m_appTitle = appTitle
        m_productNamespace = productNamespace
    End Sub

    ''' <summary>The application name under which GetSetting and SaveSetting keep the settings.</summary>
    Public Shared Function YSUtil_GetAppTitle() As String
        Return m_appTitle
    End Function

    ''' <summary>Shows the message and writes the same text to the log. Buttons take MsgBoxStyle values.</summary>
    Public Shared Function YSUtil_MsgBox(ByVal message As String, ByVal buttons As Integer, ByVal title As String) As MsgBoxResult
        SharedGlobals.WriteToLog(title, message)
        Return MsgBox(message, CType(buttons, MsgBoxStyle), title)
    End Function

    ''' <summary>
    ''' Loads the product's strings from the file named after the product namespace beside the
    ''' program: one "number=text" line each.
    ''' </summary>
    Public Shared Sub YSUtil_LoadLanguageStrings(ByRef strings As Collection, ByVal productNamespace As String)
        strings = New Collection()
        For Each line As String In IO.File.ReadAllLines(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, productNamespace & ".lng"))
            Dim equals As Integer = line.IndexOf("="c)
            If equals > 0 AndAlso Not strings.Contains(line.Substring(0, equals)) Then
                strings.Add(line.Substring(equals + 1), line.Substring(0, equals))
            End If
        Next
    End Sub

    ''' <summary>The string with that number, or an empty string when there is none.</summary>
    Public Shared Function YSUtil_GetHelpForControl(ByVal strings As Collection, ByVal id As String) As String
        If strings Is Nothing OrElse Not strings.Contains(id) Then Return ""
        Return CStr(strings(id))
    End Function
End Class
