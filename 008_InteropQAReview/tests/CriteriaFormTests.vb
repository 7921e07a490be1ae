''' <summary>
''' Each test builds a CriteriaForm through NewCriteriaForm, which loads a criteria XML file before
''' the form is first shown, then drives it through showme, Pick and the form's buttons. A plain
''' form reports a combo pick at once through criteriaSelected and hides itself. With
''' EnhancedMTReview set, a pick only arms the form: OK raises criteriaSelectedEnhanced with the
''' description, both texts and the comments, and Cancel reports nothing. Either way the inputs are
''' cleared on closing, so the same form can be shown again.
''' </summary>
Public Class CriteriaFormTests

    ''' <summary>
    ''' The rows sit in file order Wrong, Added, Missing, with one inside a group element; the test
    ''' at 22 expects all three in alphabetical order, so a nested row is still listed.
    ''' </summary>
    Private Shared ReadOnly Grading As String = NewFile(
        "<InfoResponse><Row><errorDescription>Wrong word</errorDescription></Row>" &
        "<Row><errorDescription>Added word</errorDescription></Row>" &
        "<group><Row><errorDescription>Missing dictation</errorDescription></Row></group></InfoResponse>")

    Private Shared Function NewCriteriaForm(ByVal file As String, ByVal type As CriteriaForm.CriteriaType) As CriteriaForm
        Dim form As New CriteriaForm()
        form.CriteriaFile(file, type)
        Return form
    End Function

    <Fact>
    Public Sub APickFromTheGradingCriteriaIsReportedAndHidesTheForm()
        Using form As CriteriaForm = NewCriteriaForm(Grading, CriteriaForm.CriteriaType.GradingCriteria)
            Dim picked As New List(Of String)
            AddHandler form.criteriaSelected, Sub(text) picked.Add(text)
            form.DeleteControlsForNonEnhancedMTReview()
            form.showme()
            Assert.Equal({"Added word", "Missing dictation", "Wrong word"}, Items(form.SmartCombobox1))
            Pick(form.SmartCombobox1, "Wrong word")
            Assert.Equal({"Wrong word"}, picked)
            Assert.False(form.Visible)
            ' A pick clears the combo's text, so the next showme starts with no selection.
            Assert.Equal("", form.SmartCombobox1.ComboSelectionText)

            form.showme()
            ' IndexOf gives -1 for an empty text, so the list closes with nothing chosen: there is
            ' no second report, and the form is still expected to be hidden.
            Pick(form.SmartCombobox1, "")
            Assert.Equal({"Wrong word"}, picked)
            Assert.False(form.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub OnlyCustomPendingCriteriaAreListed()
        ' The types are custom, standard and CUSTOM; the expected list keeps items 1 and 3, so the
        ' type test ignores case and drops the standard entry.
        Dim pending As String = NewFile(
            "<InfoResponse><pendingCriterionDescription><pendingCriteriaID>1</pendingCriteriaID><description>Call the clinic</description><type>custom</type></pendingCriterionDescription>" &
            "<pendingCriterionDescription><pendingCriteriaID>2</pendingCriteriaID><description>Audio gap</description><type>standard</type></pendingCriterionDescription>" &
            "<pendingCriterionDescription><pendingCriteriaID>3</pendingCriteriaID><description>Ask the author</description><type>CUSTOM</type></pendingCriterionDescription></InfoResponse>")
        Using form As CriteriaForm = NewCriteriaForm(pending, CriteriaForm.CriteriaType.PendingCriteria)
            form.showme()
            Assert.Equal({"Ask the author", "Call the clinic"}, Items(form.SmartCombobox1))
        End Using
    End Sub

    <Fact>
    Public Sub TheEnhancedFormReportsThePickWithTheTextsOnOk()
        Using form As CriteriaForm = NewCriteriaForm(Grading, CriteriaForm.CriteriaType.GradingCriteria)
            Dim reported As New List(Of String)
            AddHandler form.criteriaSelected, Sub(text) reported.Add("plain " & text)
            AddHandler form.criteriaSelectedEnhanced, Sub(d, t, c, comments) reported.Add(String.Join("|", d, t, c, comments))
            form.EnhancedMTReview = True
            form.showme("the patient was")
            Assert.Equal("the patient was", form.txtTranscribed.Text)
            Assert.Equal("the patient was", form.txtDictated.Text)
            Pick(form.SmartCombobox1, "Added word")
            ' In enhanced mode a pick neither reports nor hides the form; OK is what commits it.
            Assert.True(form.Visible)
            form.txtDictated.Text = "the patient is"
            form.txtComments.Text = "tense"
            form.btnOk.PerformClick()
            ' There is no plain entry, so the enhanced form raises only criteriaSelectedEnhanced.
            Assert.Equal({"Added word|the patient was|the patient is|tense"}, reported)
            Assert.False(form.Visible)
            Assert.Equal("", form.txtDictated.Text)

            form.showme("again")
            Pick(form.SmartCombobox1, "Wrong word")
            form.btnCancel.PerformClick()
            Assert.Single(reported)
            Assert.False(form.Visible)
            Assert.Equal("", form.txtTranscribed.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ThePlainFormKeepsOnlyTheCombo()
        Using form As CriteriaForm = NewCriteriaForm(Grading, CriteriaForm.CriteriaType.GradingCriteria)
            form.DeleteControlsForNonEnhancedMTReview()
            Assert.Equal({"SmartCombobox1"}, form.Controls.Cast(Of Control).Select(Function(c) c.Name).ToArray())
        End Using
    End Sub
End Class
