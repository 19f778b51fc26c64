''' <summary>
''' Walks a directory tree recursively to list every file path, optionally relative to the root, and
''' uses that listing to return the first file larger than a byte limit, or Nothing.
''' </summary>
Public Class CFindFile

    Public Shared Function Find(sPath As String, Optional ByVal bRelative As Boolean = False) As ArrayList

        Dim arr As New ArrayList

        arr.Clear()


        For Each s As String In System.IO.Directory.GetFiles(sPath, "*", System.IO.SearchOption.AllDirectories)
            If bRelative Then
                ' Removes exactly Len(sPath) characters, so with sPath "C:\a" the file
                ' "C:\a\b.txt" becomes "\b.txt"; the separator stays unless sPath ends with one.
                s = s.Substring(Len(sPath))
            End If
            arr.Add(s)
        Next


        Return arr
    End Function

    Public Shared Function IsFileSizeLimit(sPath As String, iLimitByte As Integer) As String
        Dim sRet As String = Nothing


        For Each sFilePath As String In Find(sPath)

            Dim fi As New System.IO.FileInfo(sFilePath)
            If fi.Length > iLimitByte Then
                sRet = sFilePath
                GoTo Finally_
            End If
        Next


Finally_:

        Return sRet
    End Function

End Class
