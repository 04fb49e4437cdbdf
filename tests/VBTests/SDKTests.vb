Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports PriviZo.SDK.Utility
Imports Xunit

''' <summary>
''' The SDK's (002/003) INI, SQLite and unzip rules that the RSS function's jobs do not reach.
''' </summary>
Public Class SDKTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own uniquely named temp folder, because xUnit builds a new instance per
    ''' test, so INI, database and zip files never collide between tests.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "sdk" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete removes everything a test wrote; SqlErrorIsReturnedNotThrown closes
        ' its connection in a Finally first, so the database file is not held open here.
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>
    ''' Two keys go into News before one goes into Blogs, which fixes the section order (News,
    ''' Blogs) and key order (World, Sport) that the asserts expect.
    ''' </summary>
    Private Function WriteChannels() As String
        Dim ini As String = Path.Combine(folder, "channels.ini")
        IniClass.SetIniSectionKey("News", "World", "http://a/rss", ini)
        IniClass.SetIniSectionKey("News", "Sport", "http://b/rss", ini)
        IniClass.SetIniSectionKey("Blogs", "Tech", "http://c/rss", ini)
        Return ini
    End Function

    <Fact>
    Public Sub IniListsSectionsAndKeys()
        Dim ini As String = WriteChannels()

        Assert.Equal(New String() {"News", "Blogs"}, IniClass.GetIniAllSection(ini))
        ' Key names come back as one string with a null char after each name; looking up "news",
        ' "NEWS" and "sport" checks that section and key names match regardless of case.
        Assert.Equal("World" & vbNullChar & "Sport" & vbNullChar, IniClass.GetIniSectionAllKey("news", ini))
        Assert.Equal("http://b/rss", IniClass.GetIniSectionKey("NEWS", "sport", ini))
    End Sub

    <Fact>
    Public Sub IniDeletesKeysAndSections()
        Dim ini As String = WriteChannels()

        IniClass.DeleteSectionKey("News", "World", ini)
        ' Only Sport remains after World is deleted, and it keeps its trailing null char.
        Assert.Equal("Sport" & vbNullChar, IniClass.GetIniSectionAllKey("News", ini))
        IniClass.DeleteSection("News", ini)
        Assert.Equal(New String() {"Blogs"}, IniClass.GetIniAllSection(ini))
    End Sub

    <Fact>
    Public Sub IniSetAllKeyReplacesEntriesAndEmptyListLeavesEmptySection()
        Dim ini As String = Path.Combine(folder, "channels.ini")
        IniClass.SetIniSectionKey("News", "World", "http://a/rss", ini)

        ' The list holds key=value pairs separated by null chars; afterwards News holds exactly
        ' Tech and Art in that order, and the earlier World entry is gone.
        IniClass.SetIniSectionAllKey("News", "Tech=http://c/rss" & vbNullChar & "Art=http://d/rss", ini)
        Assert.Equal("Tech" & vbNullChar & "Art" & vbNullChar, IniClass.GetIniSectionAllKey("News", ini))
        Assert.Equal("http://d/rss", IniClass.GetIniSectionKey("News", "Art", ini))

        ' An empty list still creates the Mine section after News, and listing its keys gives an
        ' empty string, not a lone null char.
        IniClass.SetIniSectionAllKey("Mine", String.Empty, ini)
        Assert.Equal(New String() {"News", "Mine"}, IniClass.GetIniAllSection(ini))
        Assert.Equal("", IniClass.GetIniSectionAllKey("Mine", ini))
    End Sub

    <Fact>
    Public Sub SqlErrorIsReturnedNotThrown()
        Dim conn = SQLiteClass.GetSQLiteConnection("Data Source=" & Path.Combine(folder, "rss.db") & ";Version=3")
        Try
            Dim err As String = String.Empty
            ' Failure shows as -1 plus error text in err, which must name the missing table,
            ' instead of an exception.
            Assert.Equal(-1, SQLiteClass.ExecuteNoneQuery("insert into [missing] values(1)", conn, Nothing, Nothing, err))
            Assert.Contains("missing", err)

            err = String.Empty
            ' A failing query gives Nothing rather than throwing, with the message again in err.
            Assert.Null(SQLiteClass.ExecuteSQL("select * from [missing]", conn, err))
            Assert.Contains("missing", err)
        Finally
            conn.Close()
        End Try
    End Sub

    <Fact>
    Public Sub UnzipCreatesSubFolders()
        Dim source As String = Path.Combine(folder, "src")
        Directory.CreateDirectory(Path.Combine(source, "NdImages"))
        File.WriteAllText(Path.Combine(source, "NewsInfo.xml"), "<x/>")
        File.WriteAllText(Path.Combine(source, "NdImages", "a.jpg"), "jpg")
        Dim zipFile As String = Path.Combine(folder, "news.zip")
        Call New FastZip().CreateZip(zipFile, source, True, Nothing)

        ' The target ends in a backslash and neither Site nor Channel exists yet, so unzip must
        ' create the target folder and the NdImages subfolder from the zip's entry paths.
        Dim target As String = Path.Combine(folder, "Site", "Channel") & "\"
        Common2.unzip(zipFile, target)

        Assert.Equal("<x/>", File.ReadAllText(Path.Combine(folder, "Site", "Channel", "NewsInfo.xml")))
        Assert.Equal("jpg", File.ReadAllText(Path.Combine(folder, "Site", "Channel", "NdImages", "a.jpg")))
    End Sub
End Class
