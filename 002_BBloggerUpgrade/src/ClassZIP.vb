Imports System.IO
Imports System.IO.Compression

''' <summary>
''' Unpacks a downloaded zip and tells its caller through unzipComplete when the files are in place.
''' </summary>
Public Class ClassZIP

    Public Event unzipComplete()

    Public Sub Uncompress(ByVal ZipFileName As String, ByVal DestinationPath As String)
        Using Archive As ZipArchive = ZipFile.OpenRead(ZipFileName)
            For Each Entry As ZipArchiveEntry In Archive.Entries
                If Entry.Name <> "" Then
                    Entry.ExtractToFile(Path.Combine(DestinationPath, Entry.Name), True)
                End If
            Next
        End Using
        RaiseEvent unzipComplete()
    End Sub

End Class
