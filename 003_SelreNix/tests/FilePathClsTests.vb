''' <summary>
''' Checks that AppPath gains a trailing backslash, that the realm list drops the repeated ProdURL
''' in first-seen order, and that realm lookup is case-sensitive.
''' </summary>
Public Class FilePathClsTests

    <Fact>
    Public Sub TheRealmListHoldsTheDistinctNamesInFirstSeenOrder()
        Dim dir As String = NewAppFolder()
        Dim paths As New FilePathCls()
        paths.AppPath = dir
        Assert.EndsWith("\", paths.AppPath)
        Assert.Equal({"ProdURL", "devURL", "PlayURL"}, paths.RealmList("LoginRealm.xml"))
        Assert.True(paths.IsValidRealm("devURL"))
        Assert.False(paths.IsValidRealm("DEVURL"))
    End Sub
End Class
