Imports System.IO

Public Class AllServletURLTests

    ''' <summary>
    ''' The ProdURL rows, indexes 1 and 3, have a devURL row between them, so getting a then b shows
    ''' that rows of other realms are skipped.
    ''' </summary>
    Private Const InfoServers As String =
        "<InfoServers>" &
        "<InfoServer><index>1</index><infoServerURL>https://a</infoServerURL><realm>ProdURL</realm></InfoServer>" &
        "<InfoServer><index>2</index><infoServerURL>https://c</infoServerURL><realm>devURL</realm></InfoServer>" &
        "<InfoServer><index>3</index><infoServerURL>https://b</infoServerURL><realm>ProdURL</realm></InfoServer>" &
        "</InfoServers>"

    Private Shared Function NewServlets(ByVal dir As String) As AllServletURL
        Dim servlets As New AllServletURL()
        ' AppPath is the folder where the list file InfoServersURL.xml is read and written.
        servlets.AppPath = dir
        Return servlets
    End Function

    Private Shared Function UrlsOf(ByVal file As String, ByVal realm As String) As String()
        Dim ds As New DataSet()
        ds.ReadXml(file)
        ' Returns the realm's URLs in table order, which follows the file.
        Return ds.Tables("InfoServer").Select("realm = '" & realm & "'").Select(Function(r) CStr(r("infoServerURL"))).ToArray()
    End Function

    <Fact>
    Public Sub GetNextUrlHandsOutTheRealmsUrlsInFileOrder()
        Dim dir As String = NewAppFolder()
        File.WriteAllText(Path.Combine(dir, "InfoServersURL.xml"), InfoServers)
        Dim servlets As AllServletURL = NewServlets(dir)
        Assert.Equal("https://a", servlets.GetNextUrl(Realm.ProdURL))
        ' False while another ProdURL row remains after a.
        Assert.False(servlets.ReachedLastRow(""))
        Assert.Equal("https://b", servlets.GetNextUrl(Realm.ProdURL))
        Assert.True(servlets.ReachedLastRow(""))
        ' The last row is handed out again until the list is refreshed.
        Assert.Equal("https://b", servlets.GetNextUrl(Realm.ProdURL))
        ' Another realm is served from its own rows.
        Assert.Equal("https://c", servlets.GetNextUrl(Realm.devURL))
        ' devURL has a single row, so its first URL is already its last.
        Assert.True(servlets.ReachedLastRow(""))
    End Sub

    <Fact>
    Public Sub RefreshListFromXMLReplacesTheCurrentRealmsRowsOnly()
        Dim dir As String = NewAppFolder()
        Dim file As String = Path.Combine(dir, "InfoServersURL.xml")
        IO.File.WriteAllText(file, InfoServers)
        Dim servlets As AllServletURL = NewServlets(dir)
        ' This lookup makes devURL the current realm, and the refreshed rows, which carry no
        ' realm, are filed under it.
        servlets.GetNextUrl(Realm.devURL)
        servlets.RefreshListFromXML("<InfoResponse><InfoServer><index>1</index><infoServerURL>https://d</infoServerURL></InfoServer>" &
                                    "<InfoServer><index>2</index><infoServerURL>https://e</infoServerURL></InfoServer></InfoResponse>")
        Assert.True(servlets.ListRefreshed)
        Assert.Equal({"https://d", "https://e"}, UrlsOf(file, "devURL"))
        ' The ProdURL rows stay as they were.
        Assert.Equal({"https://a", "https://b"}, UrlsOf(file, "ProdURL"))
        ' After a refresh, handing out starts again from the first new row.
        Assert.Equal("https://d", servlets.GetNextUrl(Realm.devURL))
        Assert.Equal("https://e", servlets.GetNextUrl(Realm.devURL))
    End Sub

    <Fact>
    Public Sub RefreshListFromXMLReplacesAListFileThatCannotBeRead()
        Dim dir As String = NewAppFolder()
        Dim file As String = Path.Combine(dir, "InfoServersURL.xml")
        IO.File.WriteAllText(file, "<InfoServers><InfoServer>")
        Dim servlets As AllServletURL = NewServlets(dir)
        ' Setting CurrentRealm directly takes the place of a lookup when choosing the realm for
        ' new rows.
        servlets.CurrentRealm = "devURL"
        servlets.RefreshListFromXML("<InfoResponse><InfoServer><index>1</index><infoServerURL>https://d</infoServerURL></InfoServer></InfoResponse>")
        Assert.True(servlets.ListRefreshed)
        ' The truncated file is rewritten with only the new row.
        Assert.Equal({"https://d"}, UrlsOf(file, "devURL"))
    End Sub

    <Fact>
    Public Sub SetURLNodeReadsTheInstitutionUrl()
        Dim servlets As AllServletURL = NewServlets(NewAppFolder())
        ' Leading spaces are accepted; url comes from Institution/URL.
        servlets.SetURLNode("  <InfoResponse><Institution><name>N</name><URL>https://inst</URL></Institution></InfoResponse>")
        Assert.Equal("https://inst", servlets.url)
        ' A response without an Institution clears url to "".
        servlets.SetURLNode("<InfoResponse><InfoServer><index>1</index></InfoServer></InfoResponse>")
        Assert.Equal("", servlets.url)
        servlets.SetURLNode("<InfoResponse><Institution><URL>https://inst</URL></Institution></InfoResponse>")
        ' Text that is not XML also clears a url set by the previous call.
        servlets.SetURLNode("not xml")
        Assert.Equal("", servlets.url)
    End Sub

    <Fact>
    Public Sub TransferIniToXMLWritesTheIniUrlsPerRealm()
        Dim dir As String = NewAppFolder()
        File.WriteAllLines(Path.Combine(dir, "EditScriptClient.ini"),
            {"[Servers]", "ProdURL1=https://p1", "devURL1=https://d1", "ProdURL2=https://p2", "Timeout=30"})
        NewServlets(dir).TransferIniToXML()
        Dim list As String = Path.Combine(dir, "InfoServersURL.xml")
        Assert.Equal({"https://p1", "https://p2"}, UrlsOf(list, "ProdURL"))
        Assert.Equal({"https://d1"}, UrlsOf(list, "devURL"))
        ' A new instance reads the list that TransferIniToXML wrote.
        Assert.Equal("https://p1", NewServlets(dir).GetNextUrl(Realm.ProdURL))
    End Sub

    <Fact>
    Public Sub AMissingListFileGivesAnEmptyStringAndDataSet()
        Dim servlets As AllServletURL = NewServlets(NewAppFolder())
        Dim missing As String = Path.Combine(NewAppFolder(), "InfoServersURL.xml")
        ' A missing file gives an empty string and a DataSet with no tables rather than an
        ' exception.
        Assert.Equal("", servlets.GetAllSErvletStringFromFile(missing))
        Assert.Empty(servlets.AllServletDataSetFromFile(missing).Tables)
        File.WriteAllText(missing, InfoServers)
        Assert.Equal(InfoServers, servlets.GetAllSErvletStringFromFile(missing))
        Assert.Equal(3, servlets.AllServletDataSetFromFile(missing).Tables("InfoServer").Rows.Count)
    End Sub
End Class
