''' <summary>
''' Tests the module helpers. Ini values are written per section and read back with section and key
''' matched regardless of case; a rewrite replaces the earlier value but leaves the same key in
''' another section alone. Text and dates become SQL literals, and MIA country names map to DXCC
''' prefixes, with an empty result for a name not in the list.
''' </summary>
Public Class ModuleGlobalTests

    <Fact>
    Public Sub IniValuesAreWrittenReplacedAndReadBack()
        File.Delete(Path.Combine(Folder(), "BBLconfig.ini"))
        ScriviFileIniBBlogger("MainConfiguration", "Callsign", "IK1ABC")
        ScriviFileIniBBlogger("Other", "Callsign", "EA1AA")
        Assert.Equal("IK1ABC", LeggeFileIniBBLogger("mainconfiguration", "CALLSIGN"))
        ScriviFileIniBBlogger("MainConfiguration", "Callsign", "IZ1XYZ")
        Assert.Equal("IZ1XYZ", LeggeFileIniBBLogger("MainConfiguration", "Callsign"))
        Assert.Equal("EA1AA", LeggeFileIniBBLogger("Other", "Callsign"))
        Assert.Equal("", LeggeFileIniBBLogger("MainConfiguration", "Missing"))
    End Sub

    <Fact>
    Public Sub SqlLiteralsAndMiaCountries()
        Assert.Equal("'it''s'", CTsql("it's"))
        ' Nothing gives an empty string, not a pair of quotes.
        Assert.Equal("", CTsql(Nothing))
        Assert.Equal("#03/05/2026 14:07:09#", DTsql(New Date(2026, 3, 5, 14, 7, 9)))
        Dim upd As New ClassBBloggerUpd
        Assert.Equal("EA6", upd.CountryMiaToDxcc("BALEARIC IS."))
        Assert.Equal("YU", upd.CountryMiaToDxcc("SERBIA & M."))
        Assert.Equal("", upd.CountryMiaToDxcc("Italy"))
    End Sub

End Class
