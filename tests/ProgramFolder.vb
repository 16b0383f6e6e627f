Imports System.Runtime.InteropServices
Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program reads and writes beside its own exe (Application.StartupPath). Under dotnet test that
''' would be the SDK's test host folder, so Mono's command line is pointed at the test folder, where
''' the build puts BBloggerUpgrade.exe. The .mdb files are SQLite files, as the Jet stand-in reads them.
''' </summary>
Module ProgramFolder

    <DllImport("__Internal")>
    Private Function mono_runtime_set_main_args(argc As Integer, argv As String()) As Integer
    End Function

    Function Folder() As String
        mono_runtime_set_main_args(1, {Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BBloggerUpgrade.exe")})
        Return Application.StartupPath
    End Function

    ''' <summary>A new database in the program folder, made by the given statements.</summary>
    Sub MakeDb(name As String, ParamArray statements As String())
        Dim file As String = Path.Combine(Folder(), name)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.Delete(file)
        For Each statement As String In statements
            Query(name, statement)
        Next
    End Sub

    ''' <summary>Runs one statement with @p0, @p1... as its values; returns the first column of the first row.</summary>
    Function Query(name As String, statement As String, ParamArray values As Object()) As Object
        Using con As New SqliteConnection("Data Source=" & Path.Combine(Folder(), name))
            con.Open()
            Using cmd As New SqliteCommand(statement, con)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

End Module
