''' <summary>
''' Checks GetResource in ClassBBloggerUpd: every text code must give a non-empty string for each
''' language value tried, with 9 answering in English. A new instance takes its language from
''' BBLconfig.ini, and gives Annulla when that file is absent.
''' </summary>
Public Class LanguageTests

    Private ReadOnly Codes As String() = {"String1", "String2", "String3", "String4", "String5", "String6", "StringFileavl",
        "Btnannulla", "MsgNoRete", "StrDownIncorso", "StrDownloadCompl", "StrAggFilecompletato"}

    <Fact>
    Public Sub EveryLanguageHasEveryTextAndOthersAreEnglish()
        Dim upd As New ClassBBloggerUpd
        For Each language As Integer In {0, 1, 2, 3, 4, 9}
            upd.MyLanguage = CType(language, ClassBBloggerUpd.Lingua)
            For Each code As String In Codes
                Assert.False(String.IsNullOrEmpty(upd.GetResource(code)), language & " " & code)
            Next
        Next
        ' The loop leaves MyLanguage at 9, which must give the English text; German has its own.
        Assert.Equal("Cancel", upd.GetResource("Btnannulla"))
        upd.MyLanguage = ClassBBloggerUpd.Lingua.GERMAN
        Assert.Equal("Abbrechen", upd.GetResource("Btnannulla"))
    End Sub

    <Fact>
    Public Sub LanguageComesFromTheIniFile()
        Dim ini As String = Path.Combine(Folder(), "BBLconfig.ini")
        File.Delete(ini)
        Assert.Equal("Annulla", New ClassBBloggerUpd().GetResource("Btnannulla"))
        ScriviFileIniBBlogger("MainConfiguration", "Language", "1")
        ' Language 1 under MainConfiguration switches a newly built instance to English.
        Assert.Equal("Cancel", New ClassBBloggerUpd().GetResource("Btnannulla"))
    End Sub

End Class
