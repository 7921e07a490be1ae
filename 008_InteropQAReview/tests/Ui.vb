Imports System.IO

''' <summary>
''' What the control tests share: NetLog writes to a temporary folder, files are made there, and a
''' user's pick in a SmartCombobox is played as the user makes it (open the list, choose, close).
''' </summary>
Friend Module Ui
    Public ReadOnly Folder As String = Setup()

    Private Function Setup() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "qareview-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        DotNetTraceLibrary.NetLog.Init(dir, "tests")
        Return dir
    End Function

    Public Function NewFile(ByVal content As String) As String
        Dim file As String = Path.Combine(Folder, Guid.NewGuid().ToString("N") & ".xml")
        IO.File.WriteAllText(file, content)
        Return file
    End Function

    Public Function ErrorLog() As String
        Dim file As String = Path.Combine(Folder, "Errors", "testsError.log")
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file), "")
    End Function

    Public Sub Pick(ByVal box As SmartCombobox, ByVal text As String)
        box.ComboBox1.DroppedDown = True
        Application.DoEvents()
        box.ComboBox1.SelectedIndex = box.ComboBox1.Items.IndexOf(text)
        box.ComboBox1.DroppedDown = False
        Application.DoEvents()
    End Sub

    Public Function Items(ByVal box As SmartCombobox) As String()
        Return box.ComboBox1.Items.Cast(Of Object).Select(Function(item) box.ComboBox1.GetItemText(item)).ToArray()
    End Function

    ''' <summary>A shown form holding the control, as a host's form holds it.</summary>
    Public Function Host(ByVal control As Control) As Form
        Dim form As New Form()
        form.ClientSize = New Size(900, 400)
        control.Dock = DockStyle.Fill
        form.Controls.Add(control)
        form.Show()
        Application.DoEvents()
        Return form
    End Function
End Module
