' Stand-in for the Jet OLE DB provider, which Mono lacks (its OleDbConnection throws
' NotImplementedException). Compiled into BBloggerUpgrade only on non-Windows machines, it takes the
' place of System.Data.OleDb with the members that ClassBBloggerUpd calls, and opens the connection
' string's Data Source as an SQLite database through Mono.Data.Sqlite: on such a machine the .mdb
' files are SQLite files.
Imports System.IO
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection

        Public Property ConnectionString As String = ""
        Friend Connection As SqliteConnection

        Public ReadOnly Property State As ConnectionState
            Get
                If Connection Is Nothing Then Return ConnectionState.Closed
                Return Connection.State
            End Get
        End Property

        ''' <summary>
        ''' Opens the Data Source as Windows would find it: backslashes as separators and each name
        ''' matched regardless of case. A file that does not exist fails and is not created.
        ''' </summary>
        Public Sub Open()
            Dim Source As String = ""
            For Each Part As String In ConnectionString.Split(";"c)
                If Part.Trim.StartsWith("Data Source=", StringComparison.OrdinalIgnoreCase) Then
                    Source = Part.Substring(Part.IndexOf("="c) + 1).Trim
                End If
            Next
            Connection = New SqliteConnection("Data Source=" & FindPath(Source) & ";FailIfMissing=True")
            Connection.Open()
        End Sub

        Public Sub Close()
            If Connection IsNot Nothing Then Connection.Close()
        End Sub

        Private Shared Function FindPath(ByVal WindowsPath As String) As String
            Dim Found As String = If(WindowsPath.StartsWith("/") OrElse WindowsPath.StartsWith("\"), "/", Directory.GetCurrentDirectory)
            For Each Name As String In WindowsPath.Split("/"c, "\"c)
                If Name = "" Then Continue For
                Dim NextPath As String = Path.Combine(Found, Name)
                If Not File.Exists(NextPath) AndAlso Not Directory.Exists(NextPath) AndAlso Directory.Exists(Found) Then
                    For Each Entry As String In Directory.GetFileSystemEntries(Found)
                        If String.Equals(Path.GetFileName(Entry), Name, StringComparison.OrdinalIgnoreCase) Then NextPath = Entry
                    Next
                End If
                Found = NextPath
            Next
            Return Found
        End Function

    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Private ReadOnly Command As SqliteCommand
        Private ReaderGiven As Boolean

        Public Sub New(ByVal CommandText As String, ByVal Connection As OleDbConnection)
            Command = New SqliteCommand(CommandText, Connection.Connection)
        End Sub

        Public Function ExecuteReader() As OleDbDataReader
            ReaderGiven = True
            Return New OleDbDataReader(Command.ExecuteReader())
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return Command.ExecuteNonQuery()
        End Function

        ''' <summary>A reader handed out stays readable after the command's Using block.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If Not ReaderGiven Then Command.Dispose()
        End Sub

    End Class

    Public Class OleDbDataReader

        Private ReadOnly Reader As SqliteDataReader

        Friend Sub New(ByVal Reader As SqliteDataReader)
            Me.Reader = Reader
        End Sub

        Public ReadOnly Property HasRows As Boolean
            Get
                Return Reader.HasRows
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Name As String) As Object
            Get
                Return Reader(Name)
            End Get
        End Property

        Public Function Read() As Boolean
            Return Reader.Read()
        End Function

        Public Sub Close()
            Reader.Close()
        End Sub

    End Class

End Namespace
