''' <summary>
''' A drop-down list of texts for the criteria form and the RDR login lists. It raises CloseMe with
''' the chosen text ("" for none) when its drop-down closes, and BoxLostFocus when the focus leaves
''' it.
''' </summary>
Public Class SmartCombobox
    Inherits UserControl

    Friend WithEvents ComboBox1 As ComboBox
    Private m_InCriteriaForm As Boolean

    Public Event CloseMe(ByVal comboTxt As String)
    Public Event BoxLostFocus()

    Public Sub New()
        ComboBox1 = New ComboBox()
        ComboBox1.Dock = DockStyle.Fill
        ComboBox1.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        ComboBox1.AutoCompleteSource = AutoCompleteSource.ListItems
        Controls.Add(ComboBox1)
    End Sub

    Public Sub setcombodata(ByVal items As List(Of String))
        ComboBox1.Items.Clear()
        ComboBox1.Items.AddRange(items.ToArray())
        FitComboBox()
    End Sub

    ''' <summary>The text of the chosen entry, or "" while none is chosen.</summary>
    Public ReadOnly Property ComboSelectionText() As String
        Get
            If ComboBox1.SelectedIndex < 0 Then Return ""
            Return ComboBox1.GetItemText(ComboBox1.SelectedItem)
        End Get
    End Property

    ''' <summary>Widens the drop-down to the longest entry (never narrower than the box).</summary>
    Public Sub FitComboBox()
        Dim width As Integer = ComboBox1.Width
        For Each item As Object In ComboBox1.Items
            width = Math.Max(width, TextRenderer.MeasureText(ComboBox1.GetItemText(item), ComboBox1.Font).Width + SystemInformation.VerticalScrollBarWidth)
        Next
        ComboBox1.DropDownWidth = width
    End Sub

    Public Sub MaxDropDownItems(ByVal count As Integer)
        ComboBox1.MaxDropDownItems = count
    End Sub

    Public Sub setfocus()
        ComboBox1.Focus()
    End Sub

    ''' <summary>Set by the criteria form that holds the box.</summary>
    Public Property InCriteriaForm() As Boolean
        Get
            Return m_InCriteriaForm
        End Get
        Set(ByVal value As Boolean)
            m_InCriteriaForm = value
        End Set
    End Property

    Public Property ForegroundColor() As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.ForeColor)
        End Get
        Set(ByVal value As Integer)
            MyBase.ForeColor = ActiveXControlHelpers.GetColorFromOleColor(value)
        End Set
    End Property

    Public Property BackgroundColor() As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.BackColor)
        End Get
        Set(ByVal value As Integer)
            MyBase.BackColor = ActiveXControlHelpers.GetColorFromOleColor(value)
        End Set
    End Property

    Private Sub ComboBox1_DropDownClosed(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBox1.DropDownClosed
        RaiseEvent CloseMe(ComboSelectionText)
    End Sub

    Private Sub SmartCombobox_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Leave
        RaiseEvent BoxLostFocus()
    End Sub
End Class
