''' <summary>
''' Runs ClassBBloggerUpd against SQLite files that MakeDb and Query create in the program folder.
''' It covers award record counts, inserting and rewriting MIA references, writing and reading the
''' log database, and copying personal managers from db_log into MANAGER. Each test first builds the
''' tables it needs, so its assertions rest only on rows it inserted itself.
''' </summary>
Public Class DatabaseTests

    <Fact>
    Public Sub AwardRecordsAreCounted()
        MakeDb("FilesAward/IOTA.mdb", "CREATE TABLE IOTA (ID INTEGER)", "INSERT INTO IOTA VALUES (1), (2), (3)")
        Dim upd As New ClassBBloggerUpd
        Assert.Equal(3, upd.GetRecordCountAward("IOTA"))
        ' An award name that has no database made for it is expected to count as zero.
        Assert.Equal(0, upd.GetRecordCountAward("UNKNOWN"))
    End Sub

    <Fact>
    Public Sub MiaReferencesAreInsertedFoundAndRewritten()
        Dim upd As New ClassBBloggerUpd
        File.Delete(Path.Combine(Folder(), "FilesAward/MIA.mdb"))
        Dim ref As New ClassBBloggerUpd.IslandRef With {.MIA = "MI-001", .DXCC = "I", .IOTA = "EU-028", .LOCAL = "", .ISLAND_NAME = "Capri", .COMMENT = ""}
        ' With MIA.mdb deleted, the write must return ExecSqlUnknow and must not create the file.
        Assert.Equal(ClassBBloggerUpd.SqlState.ExecSqlUnknow, upd.WriteReferenceMia(ref))
        Assert.False(File.Exists(Path.Combine(Folder(), "FilesAward/MIA.mdb")))
        MakeDb("FilesAward/MIA.mdb", "CREATE TABLE mia (dxcc TEXT, codice TEXT, iota TEXT, awd TEXT, nome TEXT, notes TEXT)")
        Assert.Equal(ClassBBloggerUpd.SqlState.ExecSqlOK, upd.WriteReferenceMia(ref))
        ' The same reference a second time is a duplicate; once the island name changes, the write
        ' succeeds by rewriting that row, so the count stays at 1.
        Assert.Equal(ClassBBloggerUpd.SqlState.ExecSqlDuplicate, upd.WriteReferenceMia(ref))
        ref.ISLAND_NAME = "Isola di Capri"
        Assert.Equal(ClassBBloggerUpd.SqlState.ExecSqlOK, upd.WriteReferenceMia(ref))
        Assert.Equal("Isola di Capri", Query("FilesAward/MIA.mdb", "SELECT nome FROM mia WHERE codice=@p0", "MI-001"))
        Assert.Equal(1L, Query("FilesAward/MIA.mdb", "SELECT count(*) FROM mia"))
    End Sub

    <Fact>
    Public Sub LogDatabaseIsWrittenAndRead()
        MakeDb("FilesDatabase/db_log.mdb", "CREATE TABLE mymanagers (call TEXT, manag TEXT, anno TEXT, info TEXT)")
        Dim upd As New ClassBBloggerUpd
        Assert.Equal(ClassBBloggerUpd.SqlState.ExecSqlOK, upd.ExecSqlOnDBLog("INSERT INTO mymanagers VALUES (" & CTsql("IK1ABC") & "," & CTsql("IZ1XYZ") & ",'','')"))
        ' A statement on a table that does not exist must give ExecSqlError rather than throw.
        Assert.Equal(ClassBBloggerUpd.SqlState.ExecSqlError, upd.ExecSqlOnDBLog("INSERT INTO missing VALUES (1)"))
        Dim reader As Object = Nothing
        Assert.Equal(ClassBBloggerUpd.SqlState.ExecSqlOK, upd.OpenReaderOnDataBase("SELECT manag FROM mymanagers", reader))
        Assert.True(reader.Read())
        Assert.Equal("IZ1XYZ", reader("manag"))
        upd.CloseDBLog()
        File.Delete(Path.Combine(Folder(), "FilesDatabase/db_log.mdb"))
        ' The connection opens with FailIfMissing, so once the file is deleted a new instance gets
        ' an error rather than a new empty database.
        Assert.Equal(ClassBBloggerUpd.SqlState.ExecSqlError, New ClassBBloggerUpd().ExecSqlOnDBLog("DELETE FROM mymanagers"))
    End Sub

    <Fact>
    Public Sub PersonalManagersAreAddedOnce()
        MakeDb("FilesDatabase/MANAGER.mdb", "CREATE TABLE managers (call TEXT, manag TEXT, anno TEXT, info TEXT, info2 TEXT)")
        Query("FilesDatabase/MANAGER.mdb", "INSERT INTO managers VALUES (@p0, @p1, '', '', '')", "IK1ABC", "IZ1XYZ")
        MakeDb("FilesDatabase/db_log.mdb", "CREATE TABLE mymanagers (call TEXT, manag TEXT, anno TEXT, info TEXT)")
        ' EA1AA/EA1BB goes into db_log twice while IK1ABC/IZ1XYZ is already in MANAGER, so loading
        ' must add one row: 1 existing plus 1 new makes 2, and the new row keeps info 'bureau'.
        For Each pair In {({"IK1ABC", "IZ1XYZ"}), ({"EA1AA", "EA1BB"}), ({"EA1AA", "EA1BB"})}
            Query("FilesDatabase/db_log.mdb", "INSERT INTO mymanagers VALUES (@p0, @p1, '2026', 'bureau')", pair(0), pair(1))
        Next
        Dim upd As New ClassBBloggerUpd
        upd.LoadPersonalManager()
        Assert.Equal(2L, Query("FilesDatabase/MANAGER.mdb", "SELECT count(*) FROM managers"))
        Assert.Equal(1L, Query("FilesDatabase/MANAGER.mdb", "SELECT count(*) FROM managers WHERE call=@p0 AND manag=@p1 AND info=@p2", "EA1AA", "EA1BB", "bureau"))
    End Sub

End Class
