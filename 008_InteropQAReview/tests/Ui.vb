Imports System.IO
Imports System.Reflection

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

    ''' <summary>A score as the grids show it.</summary>
    Public Function Percent(ByVal value As Double) As String
        Return CStr(value) & "%"
    End Function

    Private ReadOnly ControlWndProc As MethodInfo = GetType(Control).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic)

    ''' <summary>
    ''' A key pressed on the control as Windows' message loop hands it on: PreProcessControlMessage
    ''' (ProcessCmdKey up the parents, ProcessDialogKey), then the control's own WndProc unless that
    ''' took it. Mono's queue does not pre-process posted keys, so the test delivers them itself.
    ''' </summary>
    Public Sub PressKey(ByVal target As Control, ByVal key As Keys)
        For Each msg As Integer In {&H100, &H101}
            If target.IsDisposed Then Exit For ' an editor that the key closed gets no key up
            Dim m As Message = Message.Create(target.Handle, msg, New IntPtr(key), IntPtr.Zero)
            If target.PreProcessControlMessage(m) <> PreProcessControlState.MessageProcessed Then
                ControlWndProc.Invoke(target, New Object() {m})
            End If
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>A left click at a point of the control (button down, then up).</summary>
    Public Sub ClickAt(ByVal target As Control, ByVal point As Point)
        For Each msg As Integer In {&H201, &H202}
            Dim m As Message = Message.Create(target.Handle, msg, New IntPtr(If(msg = &H201, 1, 0)), New IntPtr(point.Y << 16 Or point.X))
            ControlWndProc.Invoke(target, New Object() {m})
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>The values of one column in a grid's rows, the new-row placeholder left out.</summary>
    Public Function Column(ByVal grid As DataGridView, ByVal name As String) As String()
        Return grid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(name).Value)).ToArray()
    End Function

    ''' <summary>A click in the middle of a grid's cell.</summary>
    Public Sub ClickCell(ByVal grid As DataGridView, ByVal column As String, ByVal row As Integer)
        Dim bounds As Rectangle = grid.GetCellDisplayRectangle(grid.Columns(column).Index, row, False)
        ClickAt(grid, New Point(bounds.Left + 5, bounds.Top + bounds.Height \ 2))
    End Sub

    ''' <summary>A click on a grid row's header, which selects the whole row.</summary>
    Public Sub ClickRowHeader(ByVal grid As DataGridView, ByVal row As Integer)
        Dim bounds As Rectangle = grid.GetRowDisplayRectangle(row, False)
        ClickAt(grid, New Point(bounds.Left + 5, bounds.Top + bounds.Height \ 2))
    End Sub
End Module

''' <summary>
''' While it lives, answers each message box that opens as a user does, with the button named
''' as Answer (or the only one), and keeps the boxes' captions.
''' </summary>
Friend Class MessageBoxes
    Implements IDisposable

    Public Answer As DialogResult = DialogResult.OK
    Public ReadOnly Captions As New List(Of String)
    Private ReadOnly m_Timer As New Timer()

    Public Sub New()
        m_Timer.Interval = 100
        AddHandler m_Timer.Tick, AddressOf AnswerOpenBoxes
        m_Timer.Start()
    End Sub

    Private Sub AnswerOpenBoxes(ByVal sender As Object, ByVal e As EventArgs)
        For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().FullName.Contains("MessageBox")).ToArray()
            Captions.Add(box.Text)
            Dim buttons() As Button = box.Controls.OfType(Of Button)().ToArray()
            Dim pick As Button = If(buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = Answer.ToString()), buttons.First())
            pick.PerformClick()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Timer.Dispose()
    End Sub
End Class
