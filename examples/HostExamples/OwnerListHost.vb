Imports InteropUserControlLibrary1

''' <summary>
''' Loads a pended dictation owners file and binds a ComboBox to it as a host's list control is
''' bound, then prints each item's text and value.
''' </summary>
Module OwnerListHost
    Sub Run(ByVal args() As String)
        Dim provider As New PendedDictationOwnerListProvider()
        provider.LoadData(args(0))
        Using form As New Form(), combo As New ComboBox()
            form.Controls.Add(combo)
            form.Show()
            combo.DisplayMember = provider.GetDisplayMember()
            combo.ValueMember = provider.GetValueMember()
            combo.DataSource = provider.GetTableSource()
            For i As Integer = 0 To combo.Items.Count - 1
                combo.SelectedIndex = i
                Console.WriteLine(combo.Text & " = " & CStr(combo.SelectedValue))
            Next
        End Using
    End Sub
End Module
