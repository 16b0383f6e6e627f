' Wraps access to several Jet OLE DB (.mdb) databases: a log database, a manager database, a DXCC
' database and one award database chosen by name on each call. Callers open connections through
' the OpenConnTo helpers and run SQL through the reader or non-query helpers. These report a
' SqlState code instead of throwing, since every method swallows its exceptions. Award data is
' counted by GetRecordCountAward and written by WriteReferenceMia, and both reopen the one shared
' award connection against a different file. LoadPersonalManager copies manager rows from the log
' database into manager.mdb, GetResource returns localized text chosen by MyLanguage, and
' UploadInfo downloads a text file over HTTP.
Imports System.IO
Imports System.Net

Public Class ClassBBloggerUpd


    ''' <summary>
    ''' The log and manager connections get fixed paths in New, but the award connection only gets
    ''' its ConnectionString in OpenConnToDBAward, so it has to be opened through that method before
    ''' any award query.
    ''' </summary>
    Private ObjConDBLog As System.Data.OleDb.OleDbConnection
    Private ObjConManager As System.Data.OleDb.OleDbConnection
    Private ObjConDBDxcc As System.Data.OleDb.OleDbConnection
    Private ObjConDBAward As System.Data.OleDb.OleDbConnection

    ''' <summary>
    ''' Val turns the configured Language text into a number; non-numeric text gives 0, which is
    ''' ITALIAN, and a number outside 0 to 4 reaches the Case Else branch in GetResource.
    ''' </summary>
    Public MyLanguage As Lingua = Val(LeggeFileIniBBLogger("MainConfiguration", "Language"))

    ''' <summary>
    ''' Only builds the connection objects, without opening any of them; every path is relative to
    ''' Application.StartupPath\filesdatabase.
    ''' </summary>
    Public Sub New()
        ObjConDBLog = New System.Data.OleDb.OleDbConnection
        ObjConManager = New System.Data.OleDb.OleDbConnection
        ObjConDBLog.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Application.StartupPath & "\filesdatabase\db_log.mdb;Jet OLEDB:Database Password=DB_PASSWORD"
        ObjConManager.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Application.StartupPath & "\filesdatabase\manager.mdb;Jet OLEDB:Database Password=DB_PASSWORD"

        ObjConDBDxcc = New System.Data.OleDb.OleDbConnection
        ObjConDBAward = New System.Data.OleDb.OleDbConnection

        ObjConDBDxcc.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Application.StartupPath & "\filesdatabase\dxcc.mdb;Jet OLEDB:Database Password=DB_PASSWORD"
    End Sub

    ''' <summary>
    ''' Picks the resource set from MyLanguage, and any value not named in the enum falls back to
    ''' English. A key missing from the set gives Nothing from GetString, while an exception leaves
    ''' the empty string.
    ''' </summary>
    Public Function GetResource(ByVal parResourceCode As String) As String
        Dim StrReturn As String = String.Empty

        Try
            Select Case MyLanguage

                Case ClassBBloggerUpd.Lingua.ITALIAN
                    StrReturn = My.Resources.ResourceIT.ResourceManager.GetString(parResourceCode)

                Case ClassBBloggerUpd.Lingua.ENGLISH
                    StrReturn = My.Resources.ResourceEN.ResourceManager.GetString(parResourceCode)

                Case ClassBBloggerUpd.Lingua.FRENCH
                    StrReturn = My.Resources.ResourceFR.ResourceManager.GetString(parResourceCode)

                Case ClassBBloggerUpd.Lingua.GERMAN
                    StrReturn = My.Resources.ResourceGE.ResourceManager.GetString(parResourceCode)

                Case ClassBBloggerUpd.Lingua.SPANISH
                    StrReturn = My.Resources.ResourceSP.ResourceManager.GetString(parResourceCode)

                Case Else
                    StrReturn = My.Resources.ResourceEN.ResourceManager.GetString(parResourceCode)

            End Select

        Catch ex As Exception

        End Try

        Return StrReturn
    End Function

    ''' <summary>
    ''' Closes only an open connection, so it can be called after any read without checking state
    ''' first; the next OpenConnToDBLog then reopens it.
    ''' </summary>
    Sub CloseDBLog()
        Try
            If ObjConDBLog.State = ConnectionState.Open Then ObjConDBLog.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Opens the log connection if needed, runs ParSql and hands the reader back through ParReader.
    ''' The reader stays open after the command is disposed, and callers close it themselves, as
    ''' LoadPersonalManager does. On failure ParReader is left as it was and ExecSqlError is
    ''' returned.
    ''' </summary>
    Function OpenReaderOnDataBase(ByVal ParSql As String, ByRef ParReader As System.Data.OleDb.OleDbDataReader) As SqlState
        'apertura della connessione al database log    
        OpenReaderOnDataBase = SqlState.ExecSqlOK
        Try
            If OpenConnToDBLog() = SqlState.ExecSqlOK Then

                Using cmdReaderLocal As New System.Data.OleDb.OleDbCommand(ParSql, ObjConDBLog)
                    ParReader = cmdReaderLocal.ExecuteReader
                End Using
            Else
                OpenReaderOnDataBase = SqlState.ExecSqlError
            End If
        Catch ex As Exception
            OpenReaderOnDataBase = SqlState.ExecSqlError
        End Try
    End Function

    ''' <summary>
    ''' An already open connection counts as success, and only a Closed one is opened; a failed Open
    ''' returns ExecSqlError instead of throwing.
    ''' </summary>
    Function OpenConnToDBLog() As SqlState
        OpenConnToDBLog = SqlState.ExecSqlOK
        'apertura della connessione al database log    
        Try
            If ObjConDBLog.State = ConnectionState.Closed Then
                ObjConDBLog.Open()
            End If
        Catch ex As Exception
            OpenConnToDBLog = SqlState.ExecSqlError
        End Try
    End Function

    ''' <summary>
    ''' Expects ObjConDBAward to be opened already by OpenConnToDBAward. The result is ExecSqlOK
    ''' only if ExecuteReader returns without throwing.
    ''' </summary>
    Private Function OpenReaderOnDBAward(ByVal ParSql As String, ByRef ParReader As System.Data.OleDb.OleDbDataReader) As SqlState
        Try
            Using cmdReaderLocal As New System.Data.OleDb.OleDbCommand(ParSql, ObjConDBAward)
                ParReader = cmdReaderLocal.ExecuteReader
                OpenReaderOnDBAward = SqlState.ExecSqlOK
            End Using
        Catch ex As Exception
            OpenReaderOnDBAward = SqlState.ExecSqlError
        End Try
    End Function


    ''' <summary>
    ''' Points the shared award connection at filesaward\&lt;DbName&gt;.mdb, for example DbName
    ''' "IOTA" opens filesaward\IOTA.mdb. Any open connection is closed first because an
    ''' OleDbConnection refuses a new ConnectionString while it is open.
    ''' </summary>
    Public Function OpenConnToDBAward(ByVal DbName As String) As SqlState
        OpenConnToDBAward = SqlState.ExecSqlOK
        Try
            Dim StrConnection As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Application.StartupPath & "\filesaward\" & DbName & ".mdb;Jet OLEDB:Database Password=DB_PASSWORD"

            If ObjConDBAward.State = ConnectionState.Open Then
                ObjConDBAward.Close()
            End If
            ObjConDBAward.ConnectionString = StrConnection
            ObjConDBAward.Open()
        Catch ex As Exception
            OpenConnToDBAward = SqlState.ExecSqlError
        End Try
    End Function

    ''' <summary>
    ''' Same open-if-closed pattern as the log database, using the connection string set in New.
    ''' </summary>
    Private Function OpenConnToDBDXCC() As SqlState
        OpenConnToDBDXCC = SqlState.ExecSqlOK
        'apertura della connessione al database dxcc    
        Try
            If ObjConDBDxcc.State = ConnectionState.Closed Then
                ObjConDBDxcc.Open()
            End If
        Catch ex As Exception
            OpenConnToDBDXCC = SqlState.ExecSqlError
        End Try
    End Function

    ''' <summary>
    ''' Runs a statement that returns no rows against the log database and leaves the connection
    ''' open afterwards. It reports an error when the open fails or the command throws.
    ''' </summary>
    Function ExecSqlOnDBLog(ByVal ParSql As String) As SqlState
        ExecSqlOnDBLog = SqlState.ExecSqlOK

        Try
            If OpenConnToDBLog() = SqlState.ExecSqlOK Then
                Using cmdSql As New System.Data.OleDb.OleDbCommand(ParSql, ObjConDBLog)
                    cmdSql.ExecuteNonQuery()
                End Using
            Else
                ExecSqlOnDBLog = SqlState.ExecSqlError
            End If
        Catch ex As Exception
            ExecSqlOnDBLog = SqlState.ExecSqlError
        End Try
    End Function

    ''' <summary>
    ''' dbName selects both the award file and the count query. A name outside the five cases leaves
    ''' StrSql empty, so the reader call fails and the result stays 0. The award connection is
    ''' closed at the end on every path.
    ''' </summary>
    Function GetRecordCountAward(ByVal dbName As String) As Integer
        Dim CountNumber As Integer
        Dim ReaderLocal As System.Data.OleDb.OleDbDataReader = Nothing
        Try
            Dim StrSql As String = ""

            Select Case dbName

                Case "ABBEYS"
                    StrSql = "SELECT count(ID) as N FROM tabellaabbazie"

                Case "DCI"
                    StrSql = "SELECT count(ID) as N FROM DCI"

                Case "IOTA"
                    StrSql = "SELECT count(ID) as N FROM IOTA"

                Case "AWDDIRECTIONS"
                    StrSql = "SELECT count(ID) as N FROM AWDDIR"

                Case "IOCA"
                    StrSql = "SELECT count(ID) as N FROM IOCA"

            End Select

            If OpenConnToDBAward(dbName) = SqlState.ExecSqlOK Then

                If OpenReaderOnDBAward(StrSql, ReaderLocal) = SqlState.ExecSqlOK Then

                    ' The count query yields one row; the loop keeps the last N read, so the
                    ' result is that count, or 0 when no row comes back.
                    If ReaderLocal.HasRows Then
                        While ReaderLocal.Read()
                            CountNumber = ReaderLocal("N")
                        End While
                    End If
                End If
                ReaderLocal = Nothing
            End If

        Catch ex As Exception
        End Try
        ObjConDBAward.Close()
        GetRecordCountAward = CountNumber
    End Function

    ''' <summary>
    ''' One island reference. WriteReferenceMia maps DXCC, MIA, IOTA, LOCAL, ISLAND_NAME and COMMENT
    ''' to the mia columns dxcc, codice, iota, awd, nome and notes, and it does not read IOCA.
    ''' </summary>
    Structure IslandRef
        Dim DXCC As String
        Dim LOCAL As String
        Dim ISLAND_NAME As String
        Dim MIA As String
        Dim IOCA As String
        Dim IOTA As String
        Dim COMMENT As String
    End Structure

    Structure ISLAND
        Dim REF As String
        Dim NAME As String
        Dim GROUP As String
        Dim DELETED As Boolean
        Dim VALID_FROM As Date
        Dim VALID_UNTIL As Date
    End Structure

    Enum SqlState
        ExecSqlOK = 0
        ExecSqlError = 1
        ExecSqlDuplicate = 2
        ExecSqlDuplicateOnOtherBand = 3
        ExecSqlDuplicateOnSomeBandOtherMode = 4
        ExecSqlDuplicateOnOtherBandMode = 5
        ExecSqlUnknow = 6
    End Enum

    ''' <summary>
    ''' These numeric values are what MyLanguage receives from the Language setting after Val.
    ''' </summary>
    Enum Lingua
        ITALIAN = 0
        ENGLISH = 1
        SPANISH = 2
        GERMAN = 3
        FRENCH = 4
    End Enum

    ''' <summary>
    ''' Inserts or updates a row of the mia table in the MIA award file, keyed by codice. An
    ''' identical existing row gives ExecSqlDuplicate, a differing one is rewritten by UPDATE, and a
    ''' missing one is inserted. The result stays ExecSqlUnknow when the connection or reader fails
    ''' or an exception occurs.
    ''' </summary>
    Function WriteReferenceMia(ByVal Pr As ClassBBloggerUpd.IslandRef) As SqlState
        WriteReferenceMia = SqlState.ExecSqlUnknow
        Dim ReaderLocal As System.Data.OleDb.OleDbDataReader = Nothing

        Try
            Dim StrSQL As String = String.Empty

            If OpenConnToDBAward("MIA") = SqlState.ExecSqlOK Then

                StrSQL = "SELECT * FROM mia WHERE codice=" & CTsql(Pr.MIA) & ""

                If OpenReaderOnDBAward(StrSQL, ReaderLocal) = SqlState.ExecSqlOK Then
                    If ReaderLocal.HasRows Then
                        ' Each row with the same codice is compared in turn. With several such
                        ' rows the result reflects the last one, and every UPDATE rewrites all
                        ' rows with that codice.
                        While ReaderLocal.Read()

                            ' Concatenating with "" turns a DBNull column into an empty string, so
                            ' a null column matches an empty field. "?" in the name is compared as
                            ' an apostrophe, so "L?ISOLA" matches a stored "L'ISOLA". All five
                            ' tests must hold for a duplicate.
                            If ReaderLocal("dxcc") & "" = Pr.DXCC And _
                            ReaderLocal("iota") & "" = Pr.IOTA And _
                            ReaderLocal("awd") & "" = Pr.LOCAL And _
                            ReaderLocal("nome") & "" = Pr.ISLAND_NAME.Replace("?", "'") And _
                            ReaderLocal("notes") & "" = Pr.COMMENT Then

                                WriteReferenceMia = SqlState.ExecSqlDuplicate

                            Else
                                'esiste ma c'e' qualcosa da modificare
                                StrSQL = "UPDATE mia SET "

                                StrSQL = StrSQL & "dxcc=" & CTsql(Pr.DXCC) & ","
                                StrSQL = StrSQL & "iota=" & CTsql(Pr.IOTA) & ","
                                StrSQL = StrSQL & "awd=" & CTsql(Pr.LOCAL) & ","
                                ' The name gets the same "?" to apostrophe replacement as in the
                                ' comparison, so a later call with the same data is seen as a
                                ' duplicate.
                                StrSQL = StrSQL & "nome=" & CTsql(Pr.ISLAND_NAME.Replace("?", "'")) & ","
                                StrSQL = StrSQL & "notes=" & CTsql(Pr.COMMENT)

                                StrSQL = StrSQL & " where codice=" & CTsql(Pr.MIA)

                                Using cmdSql As New System.Data.OleDb.OleDbCommand(StrSQL, ObjConDBAward)
                                    cmdSql.ExecuteNonQuery()
                                    WriteReferenceMia = SqlState.ExecSqlOK
                                End Using

                            End If
                        End While
                    Else
                        'inserisco nel database
                        StrSQL = "INSERT INTO mia ("
                        ' The column order here has to match the order of the values appended
                        ' below; codice takes Pr.MIA and awd takes Pr.LOCAL.
                        StrSQL = StrSQL & "dxcc,codice,iota,awd,nome,notes"
                        StrSQL = StrSQL & ") VALUES ("

                        StrSQL = StrSQL & CTsql(Pr.DXCC) & ","
                        StrSQL = StrSQL & CTsql(Pr.MIA) & ","
                        StrSQL = StrSQL & CTsql(Pr.IOTA) & ","
                        StrSQL = StrSQL & CTsql(Pr.LOCAL) & ","
                        StrSQL = StrSQL & CTsql(Pr.ISLAND_NAME.Replace("?", "'")) & ","
                        StrSQL = StrSQL & CTsql(Pr.COMMENT) & ")"

                        Using cmdSql As New System.Data.OleDb.OleDbCommand(StrSQL, ObjConDBAward)
                            cmdSql.ExecuteNonQuery()
                            WriteReferenceMia = SqlState.ExecSqlOK
                        End Using

                    End If
                End If

                ' Closes the award connection on the paths that opened it, so the next award call
                ' starts from a closed state.
                If ObjConDBAward.State = ConnectionState.Open Then
                    ObjConDBAward.Close()
                End If

            End If

        Catch ex As Exception
        End Try
        ReaderLocal = Nothing
    End Function

    ''' <summary>
    ''' Maps a country name to a DXCC prefix by exact, case-sensitive match, punctuation included,
    ''' so "BALEARIC IS." matches but "Balearic Is" does not. For example, "CRETE" returns "SV9",
    ''' and any name not listed returns String.Empty.
    ''' </summary>
    Function CountryMiaToDxcc(ByVal ParCountry As String) As String
        CountryMiaToDxcc = String.Empty
        Try

            Select Case ParCountry
                Case "DODECANESE"
                    CountryMiaToDxcc = "SV5"
                Case "EGYPT"
                    CountryMiaToDxcc = "SU"
                Case "FRANCE"
                    CountryMiaToDxcc = "F"
                Case "GREECE"
                    CountryMiaToDxcc = "SV"
                Case "CEUTA & MELILLA"
                    CountryMiaToDxcc = "EA9"
                Case "BALEARIC IS."
                    CountryMiaToDxcc = "EA6"
                Case "ALGERIA"
                    CountryMiaToDxcc = "7X"
                Case "ALBANIA"
                    CountryMiaToDxcc = "ZA"
                Case "CORSICA"
                    CountryMiaToDxcc = "TK"
                Case "CRETE"
                    CountryMiaToDxcc = "SV9"
                Case "ITALY"
                    CountryMiaToDxcc = "I"
                Case "LEBANON"
                    CountryMiaToDxcc = "OD"
                Case "LIBYA"
                    CountryMiaToDxcc = "5A"
                Case "MALTA"
                    CountryMiaToDxcc = "9H"
                Case "SARDINIA"
                    CountryMiaToDxcc = "IS"
                Case "SERBIA & M."
                    CountryMiaToDxcc = "YU"
                Case "CYPRUS"
                    CountryMiaToDxcc = "5B4"
                Case "CROATIA"
                    CountryMiaToDxcc = "9A"
                Case "SPAIN"
                    CountryMiaToDxcc = "EA"
                Case "SYRIA"
                    CountryMiaToDxcc = "YK"
                Case "TUNISIA"
                    CountryMiaToDxcc = "3V"
                Case "TURKEY"
                    CountryMiaToDxcc = "TA"
                Case "ISRAEL"
                    CountryMiaToDxcc = "4X"
            End Select

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' One manager row, holding trimmed text from the mymanagers columns manag, call, info and
    ''' anno.
    ''' </summary>
    Structure InfoManager
        Dim ManagerCall As String
        Dim ManagerYear As String
        Dim ManagerInfo As String
        Dim Manager As String
    End Structure

    ''' <summary>
    ''' Reads every row of mymanagers in the log database and passes each one to CheckingManager.
    ''' Afterwards it closes the reader and then the log connection.
    ''' </summary>
    Sub LoadPersonalManager()
        Try
            Dim ReaderLocal As System.Data.OleDb.OleDbDataReader = Nothing
            Dim StrSQL As String = ""

            StrSQL = "SELECT * FROM mymanagers"

            If OpenReaderOnDataBase(StrSQL, ReaderLocal) = SqlState.ExecSqlOK Then
                If ReaderLocal.HasRows Then
                    ' A single InfoManager is reused for all rows, and all four fields are
                    ' overwritten on each pass, so no value carries over from the previous row.
                    Dim MyManager As InfoManager : MyManager = Nothing

                    While ReaderLocal.Read()
                        ' DBNull.ToString gives an empty string, so null columns become "" rather
                        ' than raising an error.
                        MyManager.Manager = ReaderLocal("manag").ToString.Trim & ""
                        MyManager.ManagerCall = ReaderLocal("call").ToString.Trim & ""
                        MyManager.ManagerInfo = ReaderLocal("info").ToString.Trim & ""
                        MyManager.ManagerYear = ReaderLocal("anno").ToString.Trim & ""

                        ' CheckingManager may in turn query and write mymanagers through the same
                        ' log connection while this reader is still reading it.
                        CheckingManager(MyManager)
                    End While

                End If
                ReaderLocal.Close()
                ReaderLocal = Nothing

            End If
            CloseDBLog()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the call and manag pair in the managers table of manager.mdb. If the pair is
    ''' absent, it inserts the pair with info2 empty and then passes it to CheckingPersonalManager.
    ''' The manager connection is opened and closed on each call.
    ''' </summary>
    Sub CheckingManager(ByVal ParManager As InfoManager)
        Dim sql As String

        Try
            If ObjConManager.State = ConnectionState.Closed Then
                ObjConManager.Open()
            End If

            If ObjConManager.State = ConnectionState.Open Then
                Dim ReaderLocal As System.Data.OleDb.OleDbDataReader = Nothing
                sql = "select call,manag from managers where"

                sql = sql & " call=" & CTsql(ParManager.ManagerCall) & " and"

                sql = sql & " manag=" & CTsql(ParManager.Manager)

                Using cmdLocal As New System.Data.OleDb.OleDbCommand(sql, ObjConManager)
                    ReaderLocal = cmdLocal.ExecuteReader
                End Using


                ' When the pair already exists nothing is written and CheckingPersonalManager is
                ' not called.
                If Not ReaderLocal.HasRows Then

                    sql = "INSERT INTO managers ("
                    sql = sql & "call,"
                    sql = sql & "manag,"
                    sql = sql & "anno,"
                    sql = sql & "info,"
                    sql = sql & "info2"
                    sql = sql & ") VALUES ("
                    sql = sql & CTsql(ParManager.ManagerCall) & ","
                    sql = sql & CTsql(ParManager.Manager) & ","
                    sql = sql & CTsql(ParManager.ManagerYear) & ","
                    sql = sql & CTsql(ParManager.ManagerInfo) & ","
                    ' info2 has no matching InfoManager field, so it is always written as the
                    ' CTsql form of an empty string.
                    sql = sql & CTsql("") & ")"

                    Using cmdSql As New System.Data.OleDb.OleDbCommand(sql, ObjConManager)
                        cmdSql.ExecuteNonQuery()
                    End Using
                    ReaderLocal = Nothing

                    CheckingPersonalManager(ParManager)
                End If
                ' This runs whether or not a row was inserted, so the connection is closed before
                ' the next row of LoadPersonalManager arrives.
                ObjConManager.Close()
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Checks mymanagers in the log database for the same call and manag pair, and inserts the row
    ''' through ExecSqlOnDBLog when it is missing. The log connection is left open for the caller to
    ''' close.
    ''' </summary>
    Sub CheckingPersonalManager(ByVal ParManager As InfoManager)
        Dim sql As String
        Try
            Dim ReaderLocal As System.Data.OleDb.OleDbDataReader = Nothing
            sql = "select call,manag from mymanagers where"
            sql = sql & " call=" & CTsql(ParManager.ManagerCall) & " and"
            sql = sql & " manag=" & CTsql(ParManager.Manager)

            If OpenReaderOnDataBase(sql, ReaderLocal) = SqlState.ExecSqlOK Then
                If Not ReaderLocal.HasRows Then
                    sql = "INSERT INTO mymanagers ("
                    sql = sql & "call,"
                    sql = sql & "manag,"
                    sql = sql & "anno,"
                    sql = sql & "info"
                    sql = sql & ") VALUES ("
                    sql = sql & CTsql(ParManager.ManagerCall) & ","
                    sql = sql & CTsql(ParManager.Manager) & ","
                    sql = sql & CTsql(ParManager.ManagerYear) & ","
                    sql = sql & CTsql(ParManager.ManagerInfo) & ")"
                    ExecSqlOnDBLog(sql)
                End If
                ReaderLocal.Close()
            End If
            ReaderLocal = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the whole text read from the UpdateInfoUrl setting, or from a built-in address when
    ''' that setting is empty. It returns "" when ReteDisponibile is not True or when the download
    ''' or read throws.
    ''' </summary>
    Function UploadInfo() As String
        UploadInfo = ""
        Try
            If ReteDisponibile() = True Then
                Dim uriVar As String = LeggeFileIniBBLogger("MainConfiguration", "UpdateInfoUrl")
                If uriVar = "" Then uriVar = "https://www.radioclub.example/bbupd.txt"
                ' The nested Using blocks dispose the reader, the stream and the client in reverse
                ' order, even when reading throws.
                Using DataSiteNet As WebClient = New WebClient
                    Using MyStream As Stream = DataSiteNet.OpenRead(uriVar)

                        Using MyStreamReader As New StreamReader(MyStream)
                            UploadInfo = MyStreamReader.ReadToEnd()
                        End Using
                    End Using
                End Using
            End If

        Catch ex As Exception
        End Try
    End Function

End Class
