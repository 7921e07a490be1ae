Imports System.IO

''' <summary>
''' Tests show a v10MTReviewGridCtl on a host form through Open and check its rows, bookmark events,
''' read-only rules and score. The score is (40 - deductions of the current version's rows) * 100 /
''' 40.
''' </summary>
Public Class v10MTReviewGridCtlTests

    ''' <summary>
    ''' The descriptions come back sorted in the grid's combo column; IDs 31 to 33 and the
    ''' severities fill an added row's cells.
    ''' </summary>
    Private Shared ReadOnly Criteria As String = NewFile(
        "<InfoResponse>" &
        "<Row><errorCriteriaID>31</errorCriteriaID><errorDescription>Wrong dose</errorDescription><severityDescription>Critical</severityDescription><deduction>3</deduction></Row>" &
        "<Row><errorCriteriaID>32</errorCriteriaID><errorDescription>Misspelling</errorDescription><severityDescription>Minor</severityDescription><deduction>0.5</deduction></Row>" &
        "<Row><errorCriteriaID>33</errorCriteriaID><errorDescription>Wrong name</errorDescription><severityDescription>Major</severityDescription><deduction>1</deduction></Row>" &
        "</InfoResponse>")

    ''' <summary>A saved review: bookmarks 2 and 10 of version 2, and 1 of version 1.</summary>
    Private Shared Function SavedReview() As String
        Return NewFile("<InfoResponse>" & Saved(2, "Misspelling", "0.5", "2", "typo") & Saved(10, "Wrong dose", "3", "2", "null") &
                       Saved(1, "Wrong name", "1", "1", "name") & "</InfoResponse>")
    End Function

    ''' <summary>
    ''' Every saved row shares the same reviewer, reviewee, criterion ID 30, severity Minor and root
    ''' escriptionv10bkmk; the element order matches the order SaveGridXML writes.
    ''' </summary>
    Private Shared Function Saved(ByVal bookmark As Integer, ByVal description As String, ByVal deduction As String, ByVal version As String, ByVal comment As String) As String
        Return "<error><bookmark>" & bookmark & "</bookmark><errorDescription>" & description & "</errorDescription><deduction>" & deduction & "</deduction>" &
               "<foundBy>revsmith</foundBy><committedBy>mtjones</committedBy><comment>" & comment & "</comment><errorCriteriaID>30</errorCriteriaID>" &
               "<severityDescription>Minor</severityDescription><bookmarkRoot>escriptionv10bkmk</bookmarkRoot><utteranceID>0</utteranceID>" &
               "<version>" & version & "</version><originalText>a</originalText><correctedText>b</correctedText></error>"
    End Function

    ''' <summary>
    ''' This is a path in the test folder with no file behind it, so the control starts without a
    ''' saved review.
    ''' </summary>
    Private Shared Function NoFile() As String
        Return Path.Combine(Folder, Guid.NewGuid().ToString("N") & ".xml")
    End Function

    ''' <summary>Shows the control on a host's form and sets it up as the host does (40 lines, user qauser).</summary>
    Private Shared Function Open(ByVal review As v10MTReviewGridCtl, ByVal events As List(Of String), ByVal reviewer As String,
                                 ByVal version As String, ByVal xmlFile As String, ByVal allowScoreRevision As Boolean) As Form
        AddHandler review.CreateBookmark, Sub(name, text, correction) events.Add("create " & name & " " & text & " " & correction)
        AddHandler review.DeleteBookmark, Sub(name) events.Add("delete " & name)
        AddHandler review.RowFocus, Sub(name) events.Add("focus " & name)
        AddHandler review.DocumentIsGraded, Sub(graded) events.Add("graded " & graded)
        AddHandler review.ReviseScore, Sub() events.Add("revise")
        Dim form As Form = Host(review)
        ' The logged-in user given here is the one later used as reviewer for rows added during a
        ' score revision.
        review.Init("qauser")
        review.InitCriteria(Criteria)
        ' The reviewee comes first, then the reviewer, as the Reviewee and Reviewer cells show. 40
        ' is the line count behind every score, and version is stamped on the rows added now.
        review.InitDisplay("mtjones", reviewer, 4, version, xmlFile, 40, allowScoreRevision)
        Application.DoEvents()
        Return form
    End Function

    <Fact>
    Public Sub TheDisplayLaysOutTheColumnsAndScoresAnEmptyGrid()
        Dim review As New v10MTReviewGridCtl(), events As New List(Of String)
        Using boxes As New MessageBoxes(), form As Form = Open(review, events, "revsmith", "2", NoFile(), False)
            Dim columns As DataGridViewColumnCollection = review.MTReviewGrid.Columns
            Assert.Equal({"BookmarkNumber", "MTReviewCodeDescription", "Deduction", "Reviewer", "Reviewee", "Comment", "MTReviewCriteriaID",
                          "SeverityDescription", "BookmarkRoot", "UtteranceId", "UtteranceVersion", "BookmarkNumberText", "originalText", "correctedText"},
                         columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.Name).ToArray())
            Assert.Equal(6, columns.Cast(Of DataGridViewColumn)().Count(Function(c) c.Visible))
            Assert.Equal({"Misspelling", "Wrong dose", "Wrong name"}, CType(columns(1), DataGridViewComboBoxColumn).Items.Cast(Of String)().ToArray())
            Assert.Equal("100%", review.lblAccuracyValue.Text)
            ' An empty grid scores 100% and already reports the document as graded when the
            ' display is set up.
            Assert.Contains("graded True", events)
            Assert.True(review.GridIsEmpty())
            Assert.False(review.GridHasNewItems())
            Assert.Empty(boxes.Captions)
        End Using
    End Sub

    <Fact>
    Public Sub AMissingOrSameReviewerMakesAReadOnlyReview()
        ' An empty reviewer, or one equal to the reviewee, makes the whole review read-only.
        For Each reviewer As String In {"", "mtjones"}
            Dim review As New v10MTReviewGridCtl(), events As New List(Of String), file As String = SavedReview()
            Using boxes As New MessageBoxes(), form As Form = Open(review, events, reviewer, "2", file, False)
                review.LoadGridXML()
                Assert.False(review.MTReviewGrid.AllowUserToAddRows)
                Assert.All(review.MTReviewGrid.Columns.Cast(Of DataGridViewColumn)(), Sub(c) Assert.True(c.ReadOnly))
                ' Here the rows sort as numbers: 1, 2, 10.
                Assert.Equal({"1", "2", "10"}, Column(review.MTReviewGrid, "BookmarkNumber"))
                Dim before As String = IO.File.ReadAllText(file)
                review.SaveGridXML()
                ' Saving a read-only review leaves the file unchanged.
                Assert.Equal(before, IO.File.ReadAllText(file))
                ' A read-only review is not reported as graded.
                Assert.DoesNotContain("graded True", events)
                Assert.Empty(boxes.Captions)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub AnAddedRowCarriesItsCriterionAndRaisesItsBookmark()
        Dim review As New v10MTReviewGridCtl(), events As New List(Of String)
        Using boxes As New MessageBoxes(), form As Form = Open(review, events, "revsmith", "2", NoFile(), False)
            events.Clear()
            ' The arguments are description, original text, corrected text and comment;
            ' CreateBookmark carries the corrected text.
            review.AddGridRowFromComboboxSelection("Wrong dose", "100 mg", "10 mg", "dose")
            ' The graded event comes before the bookmark is created.
            Assert.Equal({"graded True", "create escriptionv10bkmk1 1 - Wrong dose (3) 10 mg"}, events.Where(Function(e) Not e.StartsWith("focus")).ToArray())
            Dim cells As DataGridViewCellCollection = review.MTReviewGrid.Rows(0).Cells
            ' Criterion ID 31 and the severity come from Criteria, version 2 comes from
            ' InitDisplay, and BookmarkNumberText pads the number to seven digits.
            Assert.Equal({"1", "Wrong dose", "3", "revsmith", "mtjones", "dose", "31", "Critical", "escriptionv10bkmk", "0", "2", "0000001", "100 mg", "10 mg"},
                         cells.Cast(Of DataGridViewCell)().Select(Function(c) CStr(c.Value)).ToArray())
            ' A deduction of 3 out of 40 lines gives (40 - 3) * 100 / 40 = 92.5%.
            Assert.Equal(Percent((40 - 3) * 100 / 40), review.lblAccuracyValue.Text)

            review.AddGridRowFromComboboxSelection("Misspelling", "recieve", "receive", "")
            ' 3 + 0.5 = 3.5, so (40 - 3.5) * 100 / 40 = 91.25%.
            Assert.Equal(Percent((40 - 3.5) * 100 / 40), review.lblAccuracyValue.Text)
            review.AddGridRowFromComboboxSelection("Not a criterion", "a", "b", "")
            ' The unknown description added no row, so only bookmarks 1 and 2 exist.
            Assert.Equal({"1", "2"}, Column(review.MTReviewGrid, "BookmarkNumber"))
            Assert.False(review.GridIsEmpty())
            ' Rows added in this session count as new items.
            Assert.True(review.GridHasNewItems())
            Assert.Empty(boxes.Captions)
        End Using
    End Sub

    <Fact>
    Public Sub SavedRowsComeBackInANewControlAsEarlierVersions()
        Dim file As String = NoFile()
        Dim first As New v10MTReviewGridCtl()
        Using boxes As New MessageBoxes(), form As Form = Open(first, New List(Of String), "revsmith", "2", file, False)
            first.AddGridRowFromComboboxSelection("Wrong dose", "100 mg", "10 mg", "dose")
            ' The non-ASCII corrected text must come back unchanged from the file.
            first.AddGridRowFromComboboxSelection("Misspelling", "recieve", "reçu", "")
            first.SaveGridXML()
            Assert.Empty(boxes.Captions)
        End Using
        Dim saved As New Xml.XmlDocument()
        saved.Load(file)
        Assert.Equal(2, saved.SelectNodes("/InfoResponse/error").Count)
        Assert.Equal({"bookmark", "errorDescription", "deduction", "foundBy", "committedBy", "comment", "errorCriteriaID", "severityDescription",
                      "bookmarkRoot", "utteranceID", "version", "originalText", "correctedText"},
                     saved.SelectSingleNode("/InfoResponse/error").ChildNodes.Cast(Of Xml.XmlNode)().Select(Function(n) n.Name).ToArray())

        Dim second As New v10MTReviewGridCtl(), events As New List(Of String)
        ' Version 3 makes both saved rows earlier versions: their descriptions are read-only, they
        ' add nothing to the score, and they are not new items.
        Using boxes As New MessageBoxes(), form As Form = Open(second, events, "revsmith", "3", file, False)
            second.LoadGridXML()
            Assert.Equal({"Wrong dose", "Misspelling"}, Column(second.MTReviewGrid, "MTReviewCodeDescription"))
            Assert.Equal({"recieve", "reçu"}, {Column(second.MTReviewGrid, "originalText")(1), Column(second.MTReviewGrid, "correctedText")(1)})
            Assert.True(second.MTReviewGrid.Rows(1).Cells("MTReviewCodeDescription").ReadOnly)
            Assert.Equal("100%", second.lblAccuracyValue.Text)
            Assert.False(second.GridHasNewItems())
            Assert.Empty(boxes.Captions)
        End Using
    End Sub

    <Fact>
    Public Sub LoadedRowsFollowTheirBookmarkNumbersAndNumberingGoesOn()
        Dim review As New v10MTReviewGridCtl(), events As New List(Of String)
        Using boxes As New MessageBoxes(), form As Form = Open(review, events, "revsmith", "2", SavedReview(), False)
            review.LoadGridXML()
            Assert.Equal({"1", "2", "10"}, Column(review.MTReviewGrid, "BookmarkNumber"))
            ' The comment saved as the word null loads as an empty cell.
            Assert.Equal({"name", "typo", ""}, Column(review.MTReviewGrid, "Comment"))
            ' Only the version 1 row's comment is read-only; rows of the current version 2 stay
            ' editable.
            Assert.Equal({True, False, False}, review.MTReviewGrid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) r.Cells("Comment").ReadOnly).ToArray())
            ' The bookmark names appear in grid order, followed by one empty entry.
            Assert.Equal({"escriptionv10bkmk1", "escriptionv10bkmk2", "escriptionv10bkmk10", ""}, review.BookmarkList)
            ' Only version 2 rows count: 0.5 + 3 = 3.5, and the version 1 row's 1 is left out, so
            ' (40 - 3.5) * 100 / 40 = 91.25%.
            Assert.Equal(Percent((40 - 3.5) * 100 / 40), review.lblAccuracyValue.Text)
            events.Clear()
            review.AddGridRowFromComboboxSelection("Wrong name", "Jon", "John", "")
            ' 11 is one past the highest loaded bookmark, 10.
            Assert.Contains("create escriptionv10bkmk11 11 - Wrong name (1) John", events)
            Assert.Empty(boxes.Captions)
        End Using
    End Sub

    <Fact>
    Public Sub ARevisionAddsRowsAsTheLoggedInUserOnlyWhereAllowed()
        Dim locked As New v10MTReviewGridCtl(), lockedEvents As New List(Of String)
        ' This is a read-only review with score revision not allowed: ReviseGradingScore raises
        ' nothing and correction mode stays off.
        Using boxes As New MessageBoxes(), form As Form = Open(locked, lockedEvents, "", "2", SavedReview(), False)
            locked.LoadGridXML()
            locked.ReviseGradingScore()
            Assert.DoesNotContain("revise", lockedEvents)
            Assert.False(CBool(locked.InRDRCorrectionMode()))
            Assert.Empty(boxes.Captions)
        End Using

        Dim review As New v10MTReviewGridCtl(), events As New List(Of String)
        ' The same review with revision allowed: ReviseScore is raised and correction mode turns
        ' on.
        Using boxes As New MessageBoxes(), form As Form = Open(review, events, "", "2", SavedReview(), True)
            review.LoadGridXML()
            review.ReviseGradingScore()
            Assert.Contains("revise", events)
            Assert.True(CBool(review.InRDRCorrectionMode()))
            ' During revision, each existing row's comment cell is greyed.
            Assert.All(review.MTReviewGrid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow),
                       Sub(r) Assert.Equal(Color.LightGray, r.Cells("Comment").Style.BackColor))
            review.AddGridRowFromComboboxSelection("Misspelling", "x", "y", "typed")
            Dim added As DataGridViewRow = review.MTReviewGrid.Rows(3)
            ' A row added during revision gets bookmark 61, the logged-in user from Init as
            ' reviewer rather than the InitDisplay reviewer, and a fixed comment in place of the
            ' one typed.
            Assert.Equal({"61", "qauser", "Added during RDR score revision."},
                         {CStr(added.Cells("BookmarkNumber").Value), CStr(added.Cells("Reviewer").Value), CStr(added.Cells("Comment").Value)})
            ' Row 2, bookmark 10 of the current version, was editable before the revision; its
            ' comment is now read-only.
            Assert.True(review.MTReviewGrid.Rows(2).Cells("Comment").ReadOnly)
            Assert.Empty(boxes.Captions)
        End Using
    End Sub

    <Fact>
    Public Sub RemovingTheNewEntriesDeletesTheirBookmarksAndGradingCanBeSilenced()
        Dim review As New v10MTReviewGridCtl(), events As New List(Of String)
        Using boxes As New MessageBoxes(), form As Form = Open(review, events, "revsmith", "3", SavedReview(), False)
            review.LoadGridXML()
            review.AddGridRowFromComboboxSelection("Misspelling", "teh", "the", "")
            events.Clear()
            ' Only the row added in this session is removed, along with its bookmark 11; the
            ' loaded rows stay.
            review.RemoveNewMTRCEntriesFromGridAndDoc()
            Assert.Contains("delete escriptionv10bkmk11", events)
            Assert.Equal({"1", "2", "10"}, Column(review.MTReviewGrid, "BookmarkNumber"))

            ' Disable hands back the earlier setting for Enable to restore; between the two calls,
            ' added rows raise no graded event.
            Dim saved As Boolean = review.DisableDocumentIsGradedEvent()
            events.Clear()
            review.AddGridRowFromComboboxSelection("Misspelling", "teh", "the", "")
            Assert.DoesNotContain("graded True", events)
            review.EnableDocumentIsGradedEvent(saved)
            review.AddGridRowFromComboboxSelection("Misspelling", "teh", "the", "")
            Assert.Contains("graded True", events)
            Assert.Empty(boxes.Captions)
        End Using
    End Sub

    <Fact>
    Public Sub TheDeleteKeyRemovesOnlyConfirmedRowsOfTheCurrentVersion()
        Dim review As New v10MTReviewGridCtl(), events As New List(Of String)
        Using boxes As New MessageBoxes(), form As Form = Open(review, events, "revsmith", "2", SavedReview(), False)
            review.LoadGridXML()
            Dim grid As DataGridView = review.MTReviewGrid
            ' A click on the row's comment, then on its header, which selects the whole row.
            Dim clickRow = Sub(index As Integer)
                               ClickCell(grid, "Comment", index)
                               ClickRowHeader(grid, index)
                           End Sub
            events.Clear()
            clickRow(1)
            ' The comment click raised focus for row 1's bookmark, 2, and the header click added
            ' no further event.
            Assert.Equal({"focus escriptionv10bkmk2"}, events)
            clickRow(0)
            PressKey(grid, Keys.Delete)
            ' Row 0 holds bookmark 1 of version 1, an earlier version: Delete shows one box with
            ' this caption, answered OK, and the row stays.
            Assert.Equal({"EditScript MT"}, boxes.Captions)
            Assert.Equal({"1", "2", "10"}, Column(review.MTReviewGrid, "BookmarkNumber"))

            clickRow(1)
            boxes.Answer = DialogResult.No
            ' Row 1 is of the current version: Delete asks first, and answering No keeps the row.
            PressKey(grid, Keys.Delete)
            Assert.Equal(2, boxes.Captions.Count)
            Assert.Equal({"1", "2", "10"}, Column(review.MTReviewGrid, "BookmarkNumber"))
            boxes.Answer = DialogResult.Yes
            ' Answering Yes removes the row and deletes its bookmark.
            PressKey(grid, Keys.Delete)
            Assert.Contains("delete escriptionv10bkmk2", events)
            Assert.Equal({"1", "10"}, Column(review.MTReviewGrid, "BookmarkNumber"))
            ' The version 2 row left holds 3, so (40 - 3) * 100 / 40 = 92.5%; the version 1 row
            ' still does not count.
            Assert.Equal(Percent((40 - 3) * 100 / 40), review.lblAccuracyValue.Text)
        End Using
    End Sub
End Class
