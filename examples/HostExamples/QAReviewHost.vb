Imports InteropQAReview

''' <summary>
''' A host form for the QA review controls: it shows CriteriaForm for CRITERIAFILE and prints what
''' the user picks, and fills the reviewer and transcriptionist lists from LISTSFILE (an
''' InfoResponse of reviewer and transcriptionist elements), printing each change of selection.
''' It runs until its window is closed.
''' </summary>
Module QAReviewHost
    Sub Run(ByVal args() As String)
        Dim hostForm As New Form()
        hostForm.Text = "QA review host"
        hostForm.ClientSize = New Size(900, 500)

        Dim reviewerBox As New SmartCombobox(), transcriptionistBox As New SmartCombobox()
        reviewerBox.SetBounds(10, 10, 400, 24)
        transcriptionistBox.SetBounds(420, 10, 400, 24)
        hostForm.Controls.Add(reviewerBox)
        hostForm.Controls.Add(transcriptionistBox)

        Dim criteria As New CriteriaForm()
        criteria.CriteriaFile(args(0), CriteriaForm.CriteriaType.GradingCriteria)
        AddHandler criteria.criteriaSelected, Sub(text) Console.WriteLine("criteria picked: " & text)
        Dim showCriteria As New Button()
        showCriteria.Text = "Criteria..."
        showCriteria.SetBounds(10, 40, 100, 24)
        AddHandler showCriteria.Click, Sub() criteria.showme()
        hostForm.Controls.Add(showCriteria)

        AddHandler hostForm.Shown, Sub()
                                       Dim lists As String = IO.File.ReadAllText(args(1))
                                       Dim reviewers As New RDRReviewerList()
                                       reviewers.Init(lists, reviewerBox)
                                       AddHandler reviewers.SelectionChange, Sub() Console.WriteLine("reviewer: " & reviewers.SelectedLogin)
                                       Dim transcriptionists As New RDRTranscriptionistList()
                                       transcriptionists.Init(lists, transcriptionistBox, If(args.Length > 2, args(2), ""))
                                       AddHandler transcriptionists.SelectionChange, Sub() Console.WriteLine("transcriptionist: " & transcriptionists.SelectedLogin)
                                       criteria.showme()
                                   End Sub
        Application.Run(hostForm)
    End Sub
End Module
