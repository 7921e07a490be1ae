Imports InteropQAReview

''' <summary>
''' A host form with the QA grading grid: it sets the grid up for CRITERIAFILE (elements with
''' errorDescription, severityDescription, deduction and errorCriteriaID) and 200 lines, loads
''' GRADESFILE if there is one, adds a row for each DESCRIPTION, saves the grades to GRADESFILE,
''' and prints each event and the score the grid shows. It runs until its window is closed.
''' </summary>
Module QAGridHost
    Sub Run(ByVal args() As String)
        Dim hostForm As New Form()
        hostForm.Text = "QA grading host"
        hostForm.ClientSize = New Size(1200, 300)
        Dim grading As New HeaderCtl()
        grading.Dock = DockStyle.Fill
        hostForm.Controls.Add(grading)
        AddHandler grading.CreateBookmark, Sub(name, text) Console.WriteLine("create bookmark " & name & ": " & text)
        AddHandler grading.UpdateBookmark, Sub(name, text) Console.WriteLine("update bookmark " & name & ": " & text)
        AddHandler grading.DeleteBookmark, Sub(name) Console.WriteLine("delete bookmark " & name)
        AddHandler grading.RowFocus, Sub(name) Console.WriteLine("row focus " & name)

        AddHandler hostForm.Shown, Sub()
                                       grading.Init(args(0))
                                       grading.LineCount = 200
                                       grading.GradesXMLFile = args(1)
                                       grading.LoadGridXML()
                                       For Each description As String In args.Skip(2)
                                           grading.AddGridRowFromComboboxSelection(description)
                                       Next
                                       grading.SaveGridXML()
                                       Console.WriteLine("score: " & grading.Controls.Find("lblAccuracyValue", True)(0).Text)
                                   End Sub
        Application.Run(hostForm)
    End Sub
End Module
