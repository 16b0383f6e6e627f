Imports System.IO.Compression
Imports System.Net
Imports System.Threading

''' <summary>
''' The update window as the program opens it, reading the notice and the zips from an HttpListener
''' on 127.0.0.1 that BBLconfig.ini points it at.
''' </summary>
Public Class UpdateTests
    Implements IDisposable

    ''' <summary>
    ''' Bodies the local server returns, keyed by URL path without its leading slash; a test adds
    ''' its zips here before it opens the window.
    ''' </summary>
    Private ReadOnly Served As New Dictionary(Of String, Byte())
    Private ReadOnly Listener As New HttpListener
    Private Window As FormAutoDownload

    Public Sub New()
        ' Port 0 lets the system pick a free loopback port, which is then released so the
        ' HttpListener can bind the same number.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim url As String = "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/"
        probe.Stop()
        Listener.Prefixes.Add(url)
        Listener.Start()
        Dim server As New Thread(
            Sub()
                ' The loop runs while the listener is listening; an HttpListenerException ends the
                ' background thread without failing a test.
                Try
                    While Listener.IsListening
                        Dim context As HttpListenerContext = Listener.GetContext()
                        Dim body As Byte() = Nothing
                        ' A path missing from Served gets a 404 with no body.
                        If Served.TryGetValue(context.Request.Url.AbsolutePath.TrimStart("/"c), body) Then
                            context.Response.ContentLength64 = body.Length
                            context.Response.OutputStream.Write(body, 0, body.Length)
                        Else
                            context.Response.StatusCode = 404
                        End If
                        context.Response.Close()
                    End While
                Catch ex As HttpListenerException
                End Try
            End Sub) With {.IsBackground = True}
        server.Start()

        ' Each test starts from a new ini with English texts and both update URLs pointing at this
        ' server.
        Dim ini As String = Path.Combine(Folder(), "BBLconfig.ini")
        File.Delete(ini)
        ScriviFileIniBBlogger("MainConfiguration", "Language", "1")
        ScriviFileIniBBlogger("MainConfiguration", "UpdateInfoUrl", url & "bbupd.txt")
        ScriviFileIniBBlogger("MainConfiguration", "UpdateFilesUrl", url)
        Served("bbupd.txt") = Text.Encoding.ASCII.GetBytes(String.Join(vbCrLf,
            "<IOTA>20260101<", "<NEWONE>20260101<", "<MANAGER>20260101<", "<OLDAWARD>20260101<",
            "<BBOLD>20260101<", "<BBTEST>20260101<", "<BBLOGGER>100001<"))

        ' Here: IOTA, MANAGER and BBOLD older, NEWONE missing; OLDAWARD and BBTEST newer; BBLOGGER is the
        ' VB runtime, 10.0.0.0, whose digits 100000 pass a 16-bit integer.
        MakeDb("FilesAward/IOTA.mdb", "CREATE TABLE IOTA (ID INTEGER)", "INSERT INTO IOTA VALUES (1), (2), (3)")
        MakeDb("FilesAward/OLDAWARD.mdb", "CREATE TABLE OLDAWARD (ID INTEGER)")
        MakeDb("FilesDatabase/MANAGER.mdb", "CREATE TABLE managers (call TEXT, manag TEXT, anno TEXT, info TEXT, info2 TEXT)")
        MakeDb("FilesDatabase/db_log.mdb", "CREATE TABLE mymanagers (call TEXT, manag TEXT, anno TEXT, info TEXT)")
        Query("FilesDatabase/db_log.mdb", "INSERT INTO mymanagers VALUES (@p0, @p1, '', '')", "EA1AA", "EA1BB")
        File.Delete(Path.Combine(Folder(), "FilesAward/NEWONE.mdb"))
        ' Removes BBOLD backups left by earlier tests, so the download test finds exactly one
        ' BBOLD_*.dll.
        For Each old As String In Directory.GetFiles(Folder(), "BBOLD*.dll")
            File.Delete(old)
        Next
        File.WriteAllText(Path.Combine(Folder(), "BBOLD.dll"), "old")
        File.WriteAllText(Path.Combine(Folder(), "BBTEST.dll"), "test")
        ' The copied assembly that holds Constants gives BBLOGGER.exe a version for the window to
        ' compare with the notice.
        File.Copy(GetType(Constants).Assembly.Location, Path.Combine(Folder(), "BBLOGGER.exe"), True)
        ' Write times before and after the notice's dates decide which local files count as older
        ' and which as newer.
        For Each older As String In {"FilesAward/IOTA.mdb", "FilesDatabase/MANAGER.mdb", "BBOLD.dll"}
            File.SetLastWriteTime(Path.Combine(Folder(), older), New Date(2025, 1, 1))
        Next
        For Each newer As String In {"FilesAward/OLDAWARD.mdb", "BBTEST.dll"}
            File.SetLastWriteTime(Path.Combine(Folder(), newer), New Date(2026, 6, 1))
        Next
    End Sub

    Private Sub OpenWindow()
        ' Puts a WinForms synchronization context on the test thread, so anything the window posts
        ' to it runs here as DoEvents pumps messages.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
        Window = New FormAutoDownload
        Window.Show()
        ' Pumps messages until the window has filled its file list or 20 seconds pass; after that
        ' limit the assertions fail rather than hang.
        Dim limit As Date = Now.AddSeconds(20)
        While Window.CheckFile.Items.Count = 0 AndAlso Now < limit
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>A zip of one file; Mono compresses even at NoCompression, so sizes come from random content.</summary>
    Private Shared Function Zip(name As String, content As Byte()) As Byte()
        Using memory As New MemoryStream
            ' leaveOpen True keeps the MemoryStream readable after the archive is disposed, and
            ' disposing the archive is what writes the zip's central directory, so ToArray returns
            ' a complete zip.
            Using archive As New ZipArchive(memory, ZipArchiveMode.Create, True)
                Using entry As Stream = archive.CreateEntry(name, CompressionLevel.NoCompression).Open()
                    entry.Write(content, 0, content.Length)
                End Using
            End Using
            Return memory.ToArray()
        End Using
    End Function

    <Fact>
    Public Sub ListsTheFilesNewerThereOrMissingHere()
        OpenWindow()
        ' Only files that are older here or missing here are listed, in notice order; OLDAWARD and
        ' BBTEST are newer locally and left out, and every listed item starts checked.
        Assert.Equal({"File Database available : IOTA", "File Database available : NEWONE",
                      "File Database available : MANAGER", "File BBLogger available : BBOLD",
                      "File BBLogger <100001> available : BBLOGGER"},
                     Window.CheckFile.Items.Cast(Of String)().ToArray())
        Assert.Equal(5, Window.CheckFile.CheckedItems.Count)
    End Sub

    <Fact>
    Public Sub DownloadPutsEachFileInPlace()
        ' Random blob padding keeps the served databases from shrinking to almost nothing when
        ' zipped; IOTA serves 5 rows against 3 here, so the report must show 2 new records out of
        ' 5.
        MakeDb("Served/IOTA.mdb", "CREATE TABLE IOTA (ID INTEGER, pad BLOB)", "INSERT INTO IOTA VALUES (1, randomblob(2000)), (2, NULL), (3, NULL), (4, NULL), (5, NULL)")
        MakeDb("Served/MANAGER.mdb", "CREATE TABLE managers (call TEXT, manag TEXT, anno TEXT, info TEXT, info2 TEXT, pad BLOB)")
        Query("Served/MANAGER.mdb", "INSERT INTO managers VALUES (@p0, @p1, '', '', '', randomblob(2000))", "IK1ABC", "IZ1XYZ")
        For Each name As String In {"IOTA", "MANAGER"}
            Served(name & ".zip") = Zip(name & ".mdb", File.ReadAllBytes(Path.Combine(Folder(), "Served", name & ".mdb")))
        Next
        Dim library(1999) As Byte
        Call New Random(7).NextBytes(library)
        Served("BBOLD.zip") = Zip("BBOLD.dll", library)
        ' NEWONE.zip holds three bytes rather than a database, and afterwards neither NEWONE.mdb
        ' nor NEWONE.zip may be left behind.
        Served("NEWONE.zip") = Zip("NEWONE.mdb", {1, 2, 3})

        OpenWindow()
        ' The click downloads every item as checked by default; the report is read before the
        ' window closes.
        Window.BtnOk.PerformClick()
        Dim report As String() = Window.ListBox1.Items.Cast(Of String)().ToArray()
        Window.Close()

        Assert.Contains("Update completed > IOTA new records 2 records in all : 5", report)
        Assert.Equal(5L, Query("FilesAward/IOTA.mdb", "SELECT count(*) FROM IOTA"))
        ' BBOLD.dll must now hold the served bytes, and its old contents must survive once as
        ' BBOLD_ plus twelve digits, the same yyyyMMddHHmm form the next test uses.
        Assert.Equal(library, File.ReadAllBytes(Path.Combine(Folder(), "BBOLD.dll")))
        Dim kept As String = Directory.GetFiles(Folder(), "BBOLD_*.dll").Single()
        Assert.Matches("BBOLD_\d{12}\.dll$", kept)
        Assert.Equal("old", File.ReadAllText(kept))
        ' MANAGER.mdb must match the served copy holding IK1ABC, with EA1AA then added back from
        ' db_log, for 2 rows.
        Assert.Equal(2L, Query("FilesDatabase/MANAGER.mdb", "SELECT count(*) FROM managers"))
        Assert.Equal(1L, Query("FilesDatabase/MANAGER.mdb", "SELECT count(*) FROM managers WHERE call=@p0", "EA1AA"))
        Assert.False(File.Exists(Path.Combine(Folder(), "FilesAward/NEWONE.mdb")))
        Assert.False(File.Exists(Path.Combine(Folder(), "NEWONE.zip")))
    End Sub

    <Fact>
    Public Sub AFailedLibraryUpdateIsReported()
        Dim library(1999) As Byte
        Call New Random(7).NextBytes(library)
        Served("BBOLD.zip") = Zip("BBOLD.dll", library)
        ' Takes the BBOLD_ names for this minute and the next two, covering the minute in which
        ' the update runs; the report must carry a BBOLD.zip line, and BBOLD.dll must keep its old
        ' contents.
        For minute As Integer = 0 To 2
            File.WriteAllText(Path.Combine(Folder(), "BBOLD_" & Now.AddMinutes(minute).ToString("yyyyMMddHHmm") & ".dll"), "kept")
        Next

        OpenWindow()
        Window.BtnOk.PerformClick()
        Dim report As String() = Window.ListBox1.Items.Cast(Of String)().ToArray()
        Window.Close()

        Assert.Contains(report, Function(line) line.StartsWith("BBOLD.zip > "))
        Assert.Equal("old", File.ReadAllText(Path.Combine(Folder(), "BBOLD.dll")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closes any window a failed assertion left open, then closes the listener so the server
        ' loop stops.
        If Window IsNot Nothing AndAlso Not Window.IsDisposed Then Window.Close()
        Listener.Close()
    End Sub

End Class
