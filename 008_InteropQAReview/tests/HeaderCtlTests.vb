Imports System.IO

''' <summary>
''' Tests show a HeaderCtl on a host form and check grid rows, bookmark events and the accuracy
''' label; the LineCount of 200 set in Open makes every score (200 - sum of deductions) * 100 / 200.
''' </summary>
Public Class HeaderCtlTests

    ''' <summary>
    ''' Deductions 3, 0.5 and 1 are the numbers the score checks below add up; IDs 11 to 13 come
    ''' back into a row when its description is chosen.
    ''' </summary>
    Private Shared ReadOnly Criteria As String = NewFile(
        "<InfoResponse>" &
        "<criteria><errorDescription>Wrong dose</errorDescription><severityDescription>Critical</severityDescription><deduction>3</deduction><errorCriteriaID>11</errorCriteriaID></criteria>" &
        "<criteria><errorDescription>Misspelling</errorDescription><severityDescription>Minor</severityDescription><deduction>0.5</deduction><errorCriteriaID>12</errorCriteriaID></criteria>" &
        "<criteria><errorDescription>Patient's name wrong</errorDescription><severityDescription>Major</severityDescription><deduction>1</deduction><errorCriteriaID>13</errorCriteriaID></criteria>" &
        "</InfoResponse>")

    ''' <summary>Saved grades, bookmarks 2, 10 and 1, with a legacy review score and a null comment.</summary>
    Private Shared Function SavedGrades() As String
        Return NewFile("<?xml version=""1.0"" standalone=""yes""?><InfoResponse><reviewScore>95</reviewScore>" &
                       Saved(2, "Misspelling", "Minor", "0.5", "typo") & Saved(10, "Wrong dose", "Critical", "3", "null") &
                       Saved(1, "Patient's name wrong", "Major", "1", "name") & "</InfoResponse>")
    End Function

    ''' <summary>
    ''' The bookmark is a String so that a test can pass an empty one. Every row gets criterion ID 1
    ''' and root escriptionbkmk whatever its description, and the root plus the number make the
    ''' bookmark names seen in events.
    ''' </summary>
    Private Shared Function Saved(ByVal bookmark As String, ByVal description As String, ByVal severity As String, ByVal deduction As String, ByVal comment As String) As String
        Return "<error><errorDescription>" & description & "</errorDescription><severityDescription>" & severity & "</severityDescription>" &
               "<deduction>" & deduction & "</deduction><comment>" & comment & "</comment><bookmark>" & bookmark & "</bookmark>" &
               "<errorCriteriaID>1</errorCriteriaID><bookmarkRoot>escriptionbkmk</bookmarkRoot></error>"
    End Function

    ''' <summary>Shows the control on a host's form and sets it up as the host does (mode, criteria, 200 lines).</summary>
    Private Shared Function Open(ByVal grading As HeaderCtl, ByVal events As List(Of String), ByVal mode As Integer) As Form
        ' Each handler turns an event into a line of text, so a test can compare the events' order
        ' and arguments in one assertion.
        AddHandler grading.CreateBookmark, Sub(name, text) events.Add("create " & name & " " & text)
        AddHandler grading.UpdateBookmark, Sub(name, text) events.Add("update " & name & " " & text)
        AddHandler grading.DeleteBookmark, Sub(name) events.Add("delete " & name)
        AddHandler grading.RowFocus, Sub(name) events.Add("focus " & name)
        Dim form As Form = Host(grading)
        ' LineCount is the denominator of every score checked below.
        grading.Mode = mode
        grading.Init(Criteria)
        grading.LineCount = 200
        ' Lets pending window messages run, so the grid is laid out before a test clicks cells by
        ' their display rectangles.
        Application.DoEvents()
        Return form
    End Function

    <Fact>
    Public Sub AddedRowsShowTheirCriterionAndTheScore()
        Dim grading As New HeaderCtl(), events As New List(Of String)
        Using boxes As New MessageBoxes(), form As Form = Open(grading, events, 0)
            Assert.Equal({"#", "Description", "Severity", "Deduction", "Comments"},
                         grading.GradingGrid.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).Select(Function(c) c.HeaderText).ToArray())
            grading.AddGridRowFromComboboxSelection("Wrong dose")
            ' A description missing from Criteria adds no row, raises no event and opens no
            ' message box, and numbering goes on from 1 to 2 with no gap.
            grading.AddGridRowFromComboboxSelection("Not a criterion")
            grading.AddGridRowFromComboboxSelection("Patient's name wrong")
            Assert.Equal({"create escriptionbkmk1 [1 - Wrong dose (3)]", "create escriptionbkmk2 [2 - Patient's name wrong (1)]"}, events)
            Assert.Equal({"Wrong dose", "Patient's name wrong"}, Column(grading.GradingGrid, "description"))
            Assert.Equal({"Wrong dose", "Patient's name wrong"}, grading.GradingGrid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells("description").FormattedValue)).ToArray())
            Assert.Equal({"Critical", "Major"}, Column(grading.GradingGrid, "severityDescription"))
            ' The deductions are 3 + 1 = 4, so (200 - 4) * 100 / 200 = 98, shown as 98%.
            Assert.Equal(Percent((200 - 4) * 100 / 200), grading.lblAccuracyValue.Text)
            Assert.False(grading.GridIsEmpty())
            Assert.Empty(boxes.Captions)
        End Using
    End Sub

    <Fact>
    Public Sub ChoosingAnotherDescriptionUpdatesTheBookmarkAndTheRow()
        Dim grading As New HeaderCtl(), events As New List(Of String)
        Using boxes As New MessageBoxes(), form As Form = Open(grading, events, 0)
            grading.AddGridRowFromComboboxSelection("Wrong dose")
            grading.AddGridRowFromComboboxSelection("Misspelling")
            Dim grid As DataGridView = grading.GradingGrid
            ' This snapshot of the error log is compared at the end to show that the edits logged
            ' nothing new.
            Dim errors As String = ErrorLog()
            ClickCell(grid, "description", 0)
            ' F2 opens the description cell's combo editor, as a user starts an edit; Enter then
            ' commits it.
            PressKey(grid, Keys.F2)
            Dim combo As ComboBox = CType(grid.EditingControl, ComboBox)
            combo.SelectedIndex = combo.Items.IndexOf("Patient's name wrong")
            PressKey(combo, Keys.Enter)
            Assert.Contains("update escriptionbkmk1 [1 - Patient's name wrong (1)]", events)
            ' Choosing a description also refills severity, deduction and criterion ID from
            ' Criteria, here Major, 1 and 13.
            Assert.Equal({"Patient's name wrong", "Major", "1", "13"},
                         {"description", "severityDescription", "deduction", "errorCriteriaID"}.Select(Function(c) CStr(grid.Rows(0).Cells(c).Value)).ToArray())
            ' The rows now hold 1 and 0.5, so (200 - 1.5) * 100 / 200 = 99.25%.
            Assert.Equal(Percent((200 - 1.5) * 100 / 200), grading.lblAccuracyValue.Text)

            ' A description cleared and then chosen again gives the row a new bookmark number.
            For Each description As String In {"", "Wrong dose"}
                ClickCell(grid, "description", 1)
                PressKey(grid, Keys.F2)
                combo = CType(grid.EditingControl, ComboBox)
                combo.SelectedIndex = combo.Items.IndexOf(description)
                ' Text is set as well, so the empty choice takes effect whether or not the list
                ' holds an empty item.
                combo.Text = description
                PressKey(combo, Keys.Enter)
            Next
            ' Row 1 had bookmark 2; chosen again after being cleared, it gets 3, one past the
            ' highest number used, not its old number.
            Assert.Equal({"1", "3"}, Column(grid, "bookmark"))
            ' Two spaces would mean an update for an empty bookmark name; clearing a row must not
            ' raise one.
            Assert.DoesNotContain(events, Function(e) e.StartsWith("update  "))
            Assert.Equal(errors, ErrorLog())
            Assert.Empty(boxes.Captions)
        End Using
    End Sub

    <Fact>
    Public Sub SavedGradesLoadIntoANewControlAndNumberingGoesOn()
        Dim file As String = SavedGrades()
        Dim grading As New HeaderCtl(), events As New List(Of String)
        Using boxes As New MessageBoxes(), form As Form = Open(grading, events, 0)
            grading.GradesXMLFile = file
            grading.LoadGridXML()
            ' The rows were saved in order 2, 10, 1 and show as 1, 10, 2, which is sorted as text,
            ' not as numbers.
            Assert.Equal({"1", "10", "2"}, Column(grading.GradingGrid, "bookmark"))
            ' The comment saved as the word null shows as an empty cell.
            Assert.Equal({"name", "", "typo"}, Column(grading.GradingGrid, "comment"))
            ' 1 + 3 + 0.5 = 4.5, so (200 - 4.5) * 100 / 200 = 97.75%.
            Assert.Equal(Percent((200 - 4.5) * 100 / 200), grading.lblAccuracyValue.Text)
            grading.AddGridRowFromComboboxSelection("Misspelling")
            ' The next number is 11, one past the highest loaded bookmark (10), not one past the
            ' row count.
            Assert.Contains("create escriptionbkmk11 [11 - Misspelling (0.5)]", events)
            grading.SaveGridXML()
            Assert.Empty(boxes.Captions)
        End Using
        Dim saved As New Xml.XmlDocument()
        saved.Load(file)
        ' The file keeps its own order, 2, 10, 1, with the new row appended; this differs from the
        ' grid's text order.
        Assert.Equal({"2", "10", "1", "11"}, saved.SelectNodes("/InfoResponse/error/bookmark").Cast(Of Xml.XmlNode)().Select(Function(n) n.InnerText).ToArray())
        Assert.Null(saved.SelectSingleNode("//reviewScore"))

        Dim reloaded As New HeaderCtl()
        Using boxes As New MessageBoxes(), form As Form = Open(reloaded, New List(Of String), 0)
            Assert.True(reloaded.GridIsEmpty())
            reloaded.GradesXMLFile = file
            reloaded.LoadGridXML()
            Assert.Equal(4, Column(reloaded.GradingGrid, "bookmark").Length)
            Assert.False(reloaded.GridIsEmpty())
            ' Clearing empties the grid and resets the score to 100% without a reload.
            reloaded.ClearGriddata()
            Assert.True(reloaded.GridIsEmpty())
            Assert.Equal("100%", reloaded.lblAccuracyValue.Text)
            Assert.Empty(boxes.Captions)
        End Using
    End Sub

    <Fact>
    Public Sub NumberingGoesOnPastAClearedRow()
        Dim grading As New HeaderCtl(), events As New List(Of String)
        Using boxes As New MessageBoxes(), form As Form = Open(grading, events, 0)
            ' The middle row has every field empty, including its bookmark, like a row whose
            ' description was cleared.
            grading.GradesXMLFile = NewFile("<?xml version=""1.0""?><InfoResponse>" & Saved(1, "Misspelling", "Minor", "0.5", "") & Saved("", "", "", "", "") &
                                            Saved(5, "Wrong dose", "Critical", "3", "") & "</InfoResponse>")
            grading.LoadGridXML()
            grading.AddGridRowFromComboboxSelection("Misspelling")
            ' 6 is one past the highest bookmark, 5; the empty bookmark is skipped without an
            ' error box.
            Assert.Contains("create escriptionbkmk6 [6 - Misspelling (0.5)]", events)
            Assert.Empty(boxes.Captions)
        End Using
    End Sub

    <Fact>
    Public Sub TheDeleteKeyRemovesTheBookmarkOfTheSelectedRowAndAClickFocusesARow()
        Dim grading As New HeaderCtl(), events As New List(Of String)
        Using boxes As New MessageBoxes(), form As Form = Open(grading, events, 0)
            For Each description As String In {"Wrong dose", "Misspelling", "Patient's name wrong"}
                grading.AddGridRowFromComboboxSelection(description)
            Next
            Dim grid As DataGridView = grading.GradingGrid
            events.Clear()
            ClickRowHeader(grid, 1)
            PressKey(grid, Keys.Delete)
            Assert.Contains("delete escriptionbkmk2", events)
            Assert.True(grading.lblNotification.Visible)
            Assert.Equal({"1", "3"}, Column(grading.GradingGrid, "bookmark"))
            ' The rows left hold 3 and 1, so the score is back to (200 - 4) * 100 / 200 = 98%.
            Assert.Equal(Percent((200 - 4) * 100 / 200), grading.lblAccuracyValue.Text)

            events.Clear()
            ClickCell(grid, "comment", 0)
            ' A click on a cell raises RowFocus once, with that row's bookmark name.
            Assert.Equal({"focus escriptionbkmk1"}, events)
            Assert.Empty(boxes.Captions)
        End Using
    End Sub

    <Fact>
    Public Sub TheReviewerModeOnlyShowsTheGrades()
        Dim file As String = SavedGrades()
        Dim grading As New HeaderCtl(), events As New List(Of String)
        Using boxes As New MessageBoxes(), form As Form = Open(grading, events, 1)
            grading.GradesXMLFile = file
            grading.LoadGridXML()
            Dim grid As DataGridView = grading.GradingGrid
            Assert.False(grid.AllowUserToAddRows)
            Assert.All(grid.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible), Sub(c) Assert.True(c.ReadOnly))
            events.Clear()
            ClickCell(grid, "comment", 2)
            ' Distinct is used because a click may raise focus more than once here. Row 2 holds
            ' bookmark 2 because the rows show as 1, 10, 2.
            Assert.Equal({"focus escriptionbkmk2"}, events.Distinct())
            Dim before As String = IO.File.ReadAllText(file)
            grading.SaveGridXML()
            ' In reviewer mode, saving leaves the file exactly as it was.
            Assert.Equal(before, IO.File.ReadAllText(file))
            Assert.Empty(boxes.Captions)
        End Using
    End Sub
End Class
