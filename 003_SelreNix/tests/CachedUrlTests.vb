Imports System.IO

''' <summary>
''' CachedUrl stores one row per realm and institution in InstitutionUrl.xml under AppPath. Each
''' check reads through a new instance, so values must come back from the file.
''' </summary>
Public Class CachedUrlTests

    Private Shared Function NewCache(ByVal dir As String) As CachedUrl
        Dim cache As New CachedUrl()
        cache.AppPath = dir
        Return cache
    End Function

    <Fact>
    Public Sub APutUrlIsReadBackByANewCache()
        Dim dir As String = NewAppFolder()
        ' The apostrophe in the institution name checks that a quote inside the key is handled.
        NewCache(dir).PutURLInCache("ProdURL", "O'Brien Clinic", "https://obc/servlet", "chooser", "rt/path", "11", "OBC", "7", "stem")
        Assert.True(File.Exists(Path.Combine(dir, "InstitutionUrl.xml")))

        Dim reader As CachedUrl = NewCache(dir)
        Assert.Equal("https://obc/servlet", reader.GetURLFromCache("ProdURL", "O'Brien Clinic"))
        ' URLCacheExists and the properties below are filled from the row that was found.
        Assert.True(reader.URLCacheExists)
        Assert.Equal("rt/path", reader.RealTimePath)
        Assert.Equal("chooser", reader.RealTimeTemplateChooser)
        Assert.Equal("11", reader.InstitutionID)
        Assert.Equal("OBC", reader.InstitutionDirectory)
        Assert.Equal("7", reader.CurrentLocationID)
        Assert.Equal("stem", reader.CurrentUrlStem)
    End Sub

    <Fact>
    Public Sub AnInstitutionThatIsNotCachedGivesNothing()
        Dim dir As String = NewAppFolder()
        NewCache(dir).PutURLInCache("ProdURL", "North", "https://north", "c", "p", "1", "N", "2", "s")
        Dim reader As CachedUrl = NewCache(dir)
        ' A miss returns "" and sets URLCacheExists to False.
        Assert.Equal("", reader.GetURLFromCache("ProdURL", "South"))
        Assert.False(reader.URLCacheExists)
        ' The realm is part of the key.
        Assert.Equal("", reader.GetURLFromCache("devURL", "North"))
    End Sub

    <Fact>
    Public Sub ASecondPutReplacesTheRowOfItsRealmAndInstitution()
        Dim dir As String = NewAppFolder()
        Dim cache As CachedUrl = NewCache(dir)
        cache.PutURLInCache("ProdURL", "North", "https://old", "c", "p", "1", "N", "2", "s")
        cache.PutURLInCache("devURL", "North", "https://dev", "c", "p", "1", "N", "2", "s")
        ' The third put replaces the ProdURL/North row, which leaves two rows.
        cache.PutURLInCache("ProdURL", "North", "https://new", "c", "p", "1", "N", "2", "s")

        Dim saved As New DataSet()
        saved.ReadXml(Path.Combine(dir, "InstitutionUrl.xml"))
        Assert.Equal(2, saved.Tables("DatabaseURLs").Rows.Count)
        Assert.Equal("https://new", NewCache(dir).GetURLFromCache("ProdURL", "North"))
        Assert.Equal("https://dev", NewCache(dir).GetURLFromCache("devURL", "North"))
    End Sub

    <Fact>
    Public Sub APutAfterALookupOfAnotherEntryKeepsThatEntry()
        Dim dir As String = NewAppFolder()
        NewCache(dir).PutURLInCache("ProdURL", "North", "https://north", "c", "p", "1", "N", "2", "s")
        Dim cache As CachedUrl = NewCache(dir)
        ' A lookup comes first, so the later put must not drop the entry that was looked up.
        Assert.Equal("https://north", cache.GetURLFromCache("ProdURL", "North"))
        cache.PutURLInCache("devURL", "South", "https://south", "c", "p", "1", "S", "2", "s")
        Assert.Equal("https://north", NewCache(dir).GetURLFromCache("ProdURL", "North"))
        Assert.Equal("https://south", NewCache(dir).GetURLFromCache("devURL", "South"))
    End Sub

    <Fact>
    Public Sub ARowThatCannotBeReadLeavesLaterLookupsReadingTheCache()
        Dim dir As String = NewAppFolder()
        NewCache(dir).PutURLInCache("ProdURL", "North", "https://north", "c", "p", "1", "N", "2", "s")
        NewCache(dir).PutURLInCache("ProdURL", "South", "https://south", "c", "p", "1", "S", "2", "s")
        Dim file As String = Path.Combine(dir, "InstitutionUrl.xml")
        Dim saved As New DataSet()
        saved.ReadXml(file)
        ' Clearing RealTimePath makes the South row unreadable.
        saved.Tables("DatabaseURLs").Select("institution = 'South'")(0)("RealTimePath") = DBNull.Value
        saved.WriteXml(file)
        Dim cache As CachedUrl = NewCache(dir)
        Assert.Equal("", cache.GetURLFromCache("ProdURL", "South"))
        ' The same instance still reads North after the failed lookup.
        Assert.Equal("https://north", cache.GetURLFromCache("ProdURL", "North"))
    End Sub

    <Fact>
    Public Sub AnUnknownRealmIsReportedOnceALookup()
        Dim cache As CachedUrl = NewCache(NewAppFolder())
        Dim boxes As New List(Of String)
        ' The unknown realm shows a modal box. The WinForms timer keeps firing inside that box's
        ' message loop, records its label and closes it.
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       For Each box As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                           boxes.Add(box.Controls.OfType(Of Label)().Select(Function(l) l.Text).FirstOrDefault())
                                           box.Close()
                                       Next
                                   End Sub
            timer.Start()
            Assert.Equal("", cache.GetURLFromCache("TestURL", "North"))
        End Using
        ' Exactly one box appears per lookup.
        Assert.Single(boxes)
    End Sub

    <Fact>
    Public Sub ABlankRealmOrInstitutionWritesNothing()
        Dim dir As String = NewAppFolder()
        ' A realm of only whitespace, like the empty institution below, must create no file.
        NewCache(dir).PutURLInCache(" ", "North", "https://x", "c", "p", "1", "N", "2", "s")
        NewCache(dir).PutURLInCache("ProdURL", "", "https://x", "c", "p", "1", "N", "2", "s")
        Assert.False(File.Exists(Path.Combine(dir, "InstitutionUrl.xml")))
    End Sub
End Class
