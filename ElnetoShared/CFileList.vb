''' <summary>The names of the files in FolderName that match FileNameMask, in name order.</summary>
Public Class CFileList
    Public Property FolderName As String
    Public Property FileNameMask As String = "*"

    Private Function Names() As String()
        Dim files() As String = IO.Directory.GetFiles(FolderName, FileNameMask)
        Array.Sort(files, StringComparer.Ordinal)
        Return Array.ConvertAll(files, Function(f) IO.Path.GetFileName(f))
    End Function

    Public Function FileCount() As Integer
        Return Names().Length
    End Function

    ''' <summary>The file name without its folder; index is 1-based.</summary>
    Public Function FileName(ByVal index As Integer) As String
        Return Names()(index - 1)
    End Function
End Class
