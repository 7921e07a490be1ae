Imports InteropQAReview

''' <summary>
''' A host form with the MT review grid: it sets the grid up for CRITERIAFILE (Row elements) and
''' REVIEWFILE (reviewer revsmith of mtjones, utterance version 1, 40 lines, score revision
''' allowed, user qauser), loads the review file if there is one, adds a row for the criterion
''' CODE with the original and corrected texts and a comment, saves the file, and prints each
''' event and the accuracy the grid shows. It runs until its window is closed.
''' </summary>
Module MTReviewHost
    Sub Run(ByVal args() As String)
        Dim hostForm As New Form()
        hostForm.Text = "MT review host"
        hostForm.ClientSize = New Size(1600, 300)
        Dim review As New v10MTReviewGridCtl()
        review.Dock = DockStyle.Fill
        hostForm.Controls.Add(review)
        AddHandler review.CreateBookmark, Sub(name, text, correction) Console.WriteLine("create bookmark " & name & ": " & text & " -> " & correction)
        AddHandler review.UpdateBookmark, Sub(name, text) Console.WriteLine("update bookmark " & name & ": " & text)
        AddHandler review.DeleteBookmark, Sub(name) Console.WriteLine("delete bookmark " & name)
        AddHandler review.RowFocus, Sub(name) Console.WriteLine("row focus " & name)
        AddHandler review.DocumentIsGraded, Sub(graded) Console.WriteLine("graded: " & graded)
        AddHandler review.ReviseScore, Sub() Console.WriteLine("revise score")

        AddHandler hostForm.Shown, Sub()
                                       review.Init("qauser")
                                       review.InitCriteria(args(0))
                                       review.InitDisplay("mtjones", "revsmith", 4, "1", args(1), 40, True)
                                       review.LoadGridXML()
                                       review.AddGridRowFromComboboxSelection(args(2), args(3), args(4), If(args.Length > 5, args(5), ""))
                                       review.SaveGridXML()
                                       Console.WriteLine("accuracy: " & review.Controls.Find("lblAccuracyValue", True)(0).Text)
                                   End Sub
        Application.Run(hostForm)
    End Sub
End Module
