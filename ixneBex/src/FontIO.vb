''' <summary>
''' Font archives: unpacking them and fetching update packages from the font update server.
''' </summary>
Public Module FontIO
    ''' <summary>
    ''' The names of the files in the archive, unpacked into folder (overwriting) when extract is
    ''' True; Nothing when the archive can't be read.
    ''' </summary>
    Public Function DeCompressFile(ByVal zipFileName As String, ByVal folder As String, ByVal extract As Boolean) As ICollection(Of String)
        Try
            Dim names As New List(Of String)
            Using zip As ZipFile = ZipFile.Read(zipFileName)
                For Each entry As ZipEntry In zip
                    If entry.IsDirectory Then Continue For
                    names.Add(entry.FileName)
                    If extract Then entry.Extract(folder, ExtractExistingFileAction.OverwriteSilently)
                Next
            End Using
            Return names
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Downloads name.zip from the update server that the registry value updateServer under
    ''' HKCU\Software\Midanor names into folder, and returns the file name, or "" when nothing came.
    ''' </summary>
    Public Function getHttpFontPackage(ByVal name As String, ByVal folder As String) As String
        Dim server As String = readRegistryValue(MSGTITLE, "updateServer")
        If server.Length = 0 Then Return ""
        Dim fileName As String = name & ".zip"
        Try
            Using client As New Net.WebClient()
                client.DownloadFile(server.TrimEnd("/"c) & "/" & fileName, folder & "\" & fileName)
            End Using
            Return fileName
        Catch
            If File.Exists(folder & "\" & fileName) Then File.Delete(folder & "\" & fileName)
            Return ""
        End Try
    End Function
End Module
