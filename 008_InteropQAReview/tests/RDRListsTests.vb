''' <summary>
''' Tests fill a SmartCombobox from people XML built by Person, through RDRReviewerList and
''' RDRTranscriptionistList. Their items read "Last, First (Login: login, group)" in alphabetical
''' order, and SelectedLogin maps the chosen item back to its login. The reviewer list adds an All
''' item, selected at first with an empty login, and raises SelectionChange once per user pick; a
''' repeated login leaves it empty and logs an error naming its Init. The transcriptionist list
''' preselects only the item whose login equals the given one.
''' </summary>
Public Class RDRListsTests

    Private Shared Function Person(ByVal element As String, ByVal login As String, ByVal last As String, ByVal first As String) As String
        Return "<" & element & "><login>" & login & "</login><lastName>" & last & "</lastName><firstName>" & first & "</firstName>" &
               "<billingGroupDescription>Group A</billingGroupDescription></" & element & ">"
    End Function

    <Fact>
    Public Sub TheReviewerListOffersAllAndEachReviewer()
        Dim combo As New SmartCombobox()
        Using Host(combo)
            Dim reviewers As New RDRReviewerList()
            Dim changes As Integer = 0
            AddHandler reviewers.SelectionChange, Sub() changes += 1
            reviewers.Init("<InfoResponse>" & Person("reviewer", "zz", "Zorn", "Zoe") & Person("reviewer", "ab", "Abel", "Al") & "</InfoResponse>", combo)
            ' All sorts among the names, between Abel and Zorn.
            Assert.Equal({"Abel, Al (Login: ab, Group A)", "All", "Zorn, Zoe (Login: zz, Group A)"}, Items(combo))
            Assert.Equal("All", combo.ComboSelectionText)
            Assert.Equal("", reviewers.SelectedLogin)
            Pick(combo, "Zorn, Zoe (Login: zz, Group A)")
            Assert.Equal("zz", reviewers.SelectedLogin)
            Assert.Equal(1, changes)
        End Using
    End Sub

    <Fact>
    Public Sub ARepeatedReviewerLeavesTheListUnfilled()
        Dim combo As New SmartCombobox()
        Using Host(combo)
            Dim reviewers As New RDRReviewerList()
            reviewers.Init("<InfoResponse>" & Person("reviewer", "ab", "Abel", "Al") & Person("reviewer", "ab", "Abel", "Al") & "</InfoResponse>", combo)
            Assert.Empty(Items(combo))
            ' The error may land in the error log or in the main log, so both are searched.
            Assert.Contains("RDRReviewerList.Init", ErrorLog() & IO.File.ReadAllText(IO.Path.Combine(Folder, "Logs", "tests.log")))
        End Using
    End Sub

    <Fact>
    Public Sub TheTranscriptionistListSelectsExactlyTheGivenLogin()
        Dim xml As String = "<InfoResponse>" & Person("transcriptionist", "john", "Abel", "John") & Person("transcriptionist", "jo", "Zorn", "Jo") & "</InfoResponse>"
        Dim combo As New SmartCombobox()
        Using Host(combo)
            Dim transcriptionists As New RDRTranscriptionistList()
            ' jo is a prefix of john, whose item is listed first, so only an exact login match
            ' selects Zorn.
            transcriptionists.Init(xml, combo, "jo")
            Assert.Equal("Zorn, Jo (Login: jo, Group A)", combo.ComboSelectionText)
            Assert.Equal("jo", transcriptionists.SelectedLogin)

            Dim absent As New RDRTranscriptionistList()
            absent.Init(xml, combo, "nobody")
            Assert.Equal(-1, combo.ComboBox1.SelectedIndex)
        End Using
    End Sub
End Class
