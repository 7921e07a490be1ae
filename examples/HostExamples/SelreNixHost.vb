Imports SelreNix

''' <summary>
''' Caches an institution's URL in FOLDER and reads it back with a new CachedUrl, then hands out
''' the URLs of REALM from FOLDER's InfoServersURL.xml.
''' </summary>
Module SelreNixHost
    Sub Run(ByVal args() As String)
        Dim folder As String = args(0), realmName As String = args(1), institution As String = args(2)
        Dim writer As New CachedUrl()
        writer.AppPath = folder
        writer.PutURLInCache(realmName, institution, args(3), "templateChooser", "realTimePath", "1", "DIR", "1", "servlet")

        Dim reader As New CachedUrl()
        reader.AppPath = folder
        Console.WriteLine("cached url: " & reader.GetURLFromCache(realmName, institution))
        Console.WriteLine("institution directory: " & reader.InstitutionDirectory)

        Dim servlets As New AllServletURL()
        servlets.AppPath = folder
        Dim realmValue As Realm = CType([Enum].Parse(GetType(Realm), realmName), Realm)
        Do
            Console.WriteLine("info server: " & servlets.GetNextUrl(realmValue))
        Loop Until servlets.ReachedLastRow(realmName)
    End Sub
End Module
