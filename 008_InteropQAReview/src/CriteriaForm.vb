' Shows a combo box of criteria descriptions read from an XML file and reports the user's choice
' to a COM host through events. The host sets the file and its kind with CriteriaFile or
' GradingCriteriaFile before the form first loads. Load then fills the list, either from custom
' rows of a DataSet table or from every errorDescription node, sorts it and hands it to
' SmartCombobox1. In plain mode, closing the combo raises criteriaSelected; in enhanced mode,
' chosen through EnhancedMTReview, the OK button raises criteriaSelectedEnhanced with the text box
' contents. Each path ends in ResetAndHide, so one instance is hidden and reused rather than
' closed.
Option Explicit On

Imports System.Xml
Imports DotNetTraceLibrary.NetLog
Imports System.Windows


Imports Microsoft.InteropFormTools

<InteropFormAttribute()> _
<ComClass(CriteriaForm.ClassId, CriteriaForm.InterfaceId, CriteriaForm.EventsId)> _
<System.Runtime.InteropServices.ProgId("InteropQAReview.CriteriaForm.10")> _
Partial Public Class CriteriaForm

#Region " EVENTS "

    ''' <summary>
    ''' Raised only when enhanced review is off, from the combo's CloseMe, and only when the closing
    ''' text is not empty.
    ''' </summary>
    Public Event criteriaSelected(description As String)
    ''' <summary>
    ''' Raised by btnOk; note the argument order: transcribed receives txtTranscribed.Text and
    ''' correction receives txtDictated.Text.
    ''' </summary>
    Public Event criteriaSelectedEnhanced(description As String, transcribed As String, correction As String, comments As String)

#End Region

#Region " ENUMS "
    ''' <summary>
    ''' UnknownCriteria is the starting value, so if no file type is set before Load, Load logs an
    ''' error and the combo gets an empty list.
    ''' </summary>
    Enum CriteriaType
        UnknownCriteria = -1
        GradingCriteria = 0
        PendingCriteria = 1
    End Enum
#End Region

#Region " CONSTANTS "

    ''' <summary>
    ''' These GUIDs are the COM identity of the class and its interfaces; changing them breaks
    ''' clients registered against the old values.
    ''' </summary>
    Public Const ClassId As String = "AF019356-6528-461F-8713-9C4FA10B6D51"
    Public Const InterfaceId As String = "3D8AE49D-D7B5-483E-9A2C-8992B6963C8B"
    Public Const EventsId As String = "5309515A-045B-47A4-A336-723F3E96D7D0"

    ''' <summary>
    ''' Names expected in the pending criteria XML as DataSet.ReadXml shapes it; only rows whose
    ''' type column equals "custom", ignoring case, are kept.
    ''' </summary>
    Private Const PENDINGCRITERIA_TABLE As String = "pendingCriterionDescription"
    Private Const PENDINGREASONCRITERIA_PENDINGCRITERIAID_COLUMN As String = "pendingCriteriaID"
    Private Const PENDINGREASONCRITERIA_PENDINGREASONDESCRIPTION_COLUMN As String = "description"
    Private Const PENDINGREASONCRITERIA_PENDINGCRITERIATYPE_COLUMN As String = "type"
    Private Const PENDINGREASONCRITERIA_PENDINGCRITERIATYPE_CUSTOM As String = "custom"

#End Region

#Region " MEMBER VARIABLES "

    ''' <summary>
    ''' Filled by Load, sorted, and handed to the combo as its item data.
    ''' </summary>
    Dim m_Descriptionlist As List(Of String) = New List(Of String)
    Dim m_CriteriaType As CriteriaType = CriteriaType.UnknownCriteria
    ''' <summary>
    ''' A relative default, so FileInfo resolves it against the process's current directory.
    ''' </summary>
    Dim m_CriteriaFile As String = "testgradincriteria.xml"
    Dim m_EnhancedMTReview As Boolean
#End Region


#Region " PUBLIC METHODS/PROPERTIES "

    Public Function hWnd() As Object
        Try
            ' Reading Handle creates the window handle if it does not exist yet; the value is
            ' narrowed to Int32 for the COM caller, and any failure returns 0.
            hWnd = Me.Handle.ToInt32()
        Catch ex As Exception
            GlobalErrorsLog("InteropQAReview.CriteriaForm.hWnd", ex, ERROR_SEVERITY_TYPE.HIGH, False)
            Return 0
        End Try
    End Function

    Public Sub setcombofocus()
        Try

            SmartCombobox1.setfocus()
        Catch ex As Exception
            GlobalErrorsLog("InteropQAReview.CriteriaForm.setcombofocus", ex, ERROR_SEVERITY_TYPE.HIGH, False)
        End Try
    End Sub

    Public Sub setDictatedtxtfocus()
        Try
            txtDictated.Focus()
        Catch ex As Exception
            GlobalErrorsLog("InteropQAReview.CriteriaForm.setDictatedtxtfocus", ex, ERROR_SEVERITY_TYPE.HIGH, False)
        End Try
    End Sub

    ''' <summary>
    ''' Pixel height boxed as Object for the COM host; returns 0 after a logged failure.
    ''' </summary>
    Public Function myheight() As Object
        Try
            myheight = Me.Height()
        Catch ex As Exception
            GlobalErrorsLog("InteropQAReview.CriteriaForm.myheight", ex, ERROR_SEVERITY_TYPE.HIGH, False)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Pixel width boxed as Object for the COM host; returns 0 after a logged failure.
    ''' </summary>
    Public Function mywidth() As Object
        Try
            mywidth = Me.Width()
        Catch ex As Exception
            GlobalErrorsLog("InteropQAReview.CriteriaForm.mywidth", ex, ERROR_SEVERITY_TYPE.HIGH, False)
            Return 0
        End Try
    End Function

''' <summary>
''' In plain mode, leaving the combo dismisses the form; in enhanced mode the user must be able to
''' move to the text boxes, so the form stays open.
''' </summary>
Private Sub SmartCombobox1_BoxLostFocus() Handles SmartCombobox1.BoxLostFocus

    Try
        ' do not handle this event when enhanced review is activated.
        If (Not EnhancedMTReview) Then
            ResetAndHide()
        End If

    Catch ex As Exception
        GlobalErrorsLog("InteropQAReview.CriteriaForm.SmartCombobox1_BoxLostFocus", ex, ERROR_SEVERITY_TYPE.HIGH, False)
    End Try

End Sub

#End Region

#Region "Grading Criteria Add to List"
    ''' <summary>
    ''' Runs once the form first loads, so the file and type must already be set. If the file does
    ''' not exist, nothing is read and the combo is left without data. Example: a pending file with
    ''' rows typed "Custom" and "standard" yields a one-item list.
    ''' </summary>
    Private Sub CriteriaForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Dim xdoc As New System.Xml.XmlDocument()
            ' The xDoc gets populated with the xml from the grading criteria file.

            Dim workingFile As New IO.FileInfo(m_CriteriaFile)
            If workingFile.Exists Then
                If m_CriteriaType = CriteriaType.PendingCriteria Then
                    ' Criteria is pending:
                    Dim pendingCriteriaData As New DataSet()
                    pendingCriteriaData.ReadXml(m_CriteriaFile)
                    ' Tables(name) returns Nothing when the table is absent, so a file without
                    ' that element falls through to the logged message.
                    If pendingCriteriaData.Tables.Count > 0 AndAlso pendingCriteriaData.Tables(PENDINGCRITERIA_TABLE) IsNot Nothing Then
                        For Each row As DataRow In pendingCriteriaData.Tables(PENDINGCRITERIA_TABLE).Rows
                            If String.Compare(row.Item(PENDINGREASONCRITERIA_PENDINGCRITERIATYPE_COLUMN).ToString(), PENDINGREASONCRITERIA_PENDINGCRITERIATYPE_CUSTOM, True) = 0 Then
                                Me.m_Descriptionlist.Add(row.Item(PENDINGREASONCRITERIA_PENDINGREASONDESCRIPTION_COLUMN).ToString())
                            End If
                        Next
                    Else
                        ' Alert we have no pending criteria:
                        GlobalErrorsLog("InteropQAReview.CriteriaForm.CriteriaForm_Load", "The Pending Criteria file was empty or was not formatted as expected.  This can happen if your institution has not defined and/or enabled any custom pending criteria.", ERROR_SEVERITY_TYPE.HIGH, True)
                    End If
                ElseIf m_CriteriaType = CriteriaType.GradingCriteria Then
                    ' ... otherwise default to grading criteria:
                    xdoc.Load(m_CriteriaFile)
                    ' now read the xml and add it to the list.
                    Dim xdocnodelist As XmlNodeList = xdoc.SelectNodes("//errorDescription")
                    ' The XPath "//" matches errorDescription at any depth, and InnerText joins
                    ' the text of any child nodes.
                    For i As Integer = 0 To xdocnodelist.Count - 1
                        m_Descriptionlist.Add(xdocnodelist(i).InnerText)
                    Next
                Else
                    ' If for whatever reason we are loading with no set CriteriaType
                    ' (programmer's code failed to call CrietaForm.CriteriaType & CriteriaFile properties?)
                    ' Alert programmers that something went wrong:
                    GlobalErrorsLog("InteropQAReview.CriteriaForm.CriteriaForm_Load", "An unexpected criteria type was encountered.", ERROR_SEVERITY_TYPE.HIGH, True)
                End If

                ' some final steps for both possibilities:
                ' sort the list.
                m_Descriptionlist.Sort()

                ' set the width of the drop down so that it accomodates the very long description strings.
                SmartCombobox1.FitComboBox()

                ' Prevent problems with small screen resolutions by setting the max drop down items.
                SmartCombobox1.MaxDropDownItems(5)

                ' Set the data for the combobox.
                SmartCombobox1.setcombodata(m_Descriptionlist)
            End If
            ' Set whether or not the file existed, so the combo always knows it is hosted in this
            ' form.
            SmartCombobox1.InCriteriaForm = True
        Catch ex As Exception
            GlobalErrorsLog("InteropQAReview.CriteriaForm.CriteriaForm_Load", ex, ERROR_SEVERITY_TYPE.HIGH, True)
        End Try
    End Sub

#End Region

''' <summary>
''' A close with empty text only hides the form; no event is raised.
''' </summary>
Private Sub SmartCombobox1_Closeme(comboTxt As String) Handles SmartCombobox1.CloseMe
    Try
        ' do not handle this event when enhanced review is activated.
        If (Not EnhancedMTReview) Then
            If comboTxt <> "" Then
                RaiseEvent criteriaSelected(comboTxt)
            End If

            ResetAndHide()
        End If
    Catch ex As Exception
        GlobalErrorsLog("InteropQAReview.CriteriaForm.SmartCombobox1_Closeme", ex, ERROR_SEVERITY_TYPE.HIGH, True)
    End Try
End Sub

''' <summary>
''' Clears the text and selection so the next showme starts blank; the text boxes are cleared only
''' in enhanced mode, because in plain mode they may already have been removed from the form.
''' </summary>
Private Sub ResetAndHide()
    Try
        Me.SmartCombobox1.ComboBox1.ResetText()
        Me.SmartCombobox1.ComboBox1.SelectedIndex = -1
        ' This resets the combo box to show all items rather than the previously selected item which is in the description above following closure of the combo box.
        Me.SmartCombobox1.ComboBox1.AutoCompleteSource = AutoCompleteSource.None
        Me.SmartCombobox1.ComboBox1.AutoCompleteSource = AutoCompleteSource.ListItems
        If EnhancedMTReview Then
            Me.txtTranscribed.Text = ""
            Me.txtDictated.Text = ""
            Me.txtComments.Text = ""
        End If

        ' Hide rather than Close keeps the instance and its loaded list for the next showme.
        Me.Hide()
    Catch ex As Exception
        GlobalErrorsLog("InteropQAReview.CriteriaForm.ResetAndHide", ex, ERROR_SEVERITY_TYPE.HIGH, False)
    End Try
End Sub

#Region "showme Method - Unhide Criteria Form"
    ''' <summary>
    ''' In enhanced mode both text boxes start with the same selected text, which the user can then
    ''' edit into dictated and transcribed versions.
    ''' </summary>
    Public Sub showme(Optional sSelectedText As String = "")
        Try
            Me.Show()
            If EnhancedMTReview Then
                txtDictated.Text = sSelectedText
                txtTranscribed.Text = sSelectedText
            End If
        Catch ex As Exception
            GlobalErrorsLog("InteropQAReview.CriteriaForm.showme", ex, ERROR_SEVERITY_TYPE.HIGH, True)
        End Try
    End Sub
#End Region

#Region "Load - Grading/Pending criteria"
    ''' <summary>
    ''' Sets the type and path that Load reads; calling it after the first load has no effect on the
    ''' list already built.
    ''' </summary>
    Public Sub CriteriaFile(criteriaFile As String, criteriaType As CriteriaType)
        Try
            m_CriteriaType = criteriaType
            m_CriteriaFile = criteriaFile
        Catch ex As Exception
            GlobalErrorsLog("InteropQAReview.CriteriaForm.CriteriaFile", ex, ERROR_SEVERITY_TYPE.HIGH, False)
        End Try
    End Sub
    ''' <summary>
    ''' Shorthand for CriteriaFile with the type fixed to GradingCriteria.
    ''' </summary>
    Public WriteOnly Property GradingCriteriaFile As String
        Set(value As String)
            Try
                m_CriteriaType = CriteriaType.GradingCriteria
                m_CriteriaFile = value
            Catch ex As Exception
                GlobalErrorsLog("InteropQAReview.CriteriaForm.GradingCriteriaFile", ex, ERROR_SEVERITY_TYPE.HIGH, False)
            End Try
        End Set
    End Property

#End Region

#Region "btnOk, btnCancel Actions"
    ''' <summary>
    ''' The enhanced event is raised only when the combo has a selection; the form is reset and
    ''' hidden either way.
    ''' </summary>
    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Try
            If SmartCombobox1.ComboSelectionText <> "" Then
                RaiseEvent criteriaSelectedEnhanced(SmartCombobox1.ComboSelectionText, txtTranscribed.Text, txtDictated.Text, txtComments.Text)
            End If
            ResetAndHide()
        Catch ex As Exception
            GlobalErrorsLog("InteropQAReview.CriteriaForm.btnOk_Click", ex, ERROR_SEVERITY_TYPE.HIGH, True)
        End Try
    End Sub
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Try
            ResetAndHide()
        Catch ex As Exception
            GlobalErrorsLog("InteropQAReview.CriteriaForm.btnCancel_Click", ex, ERROR_SEVERITY_TYPE.HIGH, False)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Strips the enhanced-review controls and shrinks the form to a 243 by 18 strip that holds
    ''' only the combo at the origin, then refits the combo's drop-down width.
    ''' </summary>
    Public Sub DeleteControlsForNonEnhancedMTReview()
        Try
            Me.Controls.Remove(lblComments)
            Me.Controls.Remove(lblDictated)
            Me.Controls.Remove(lblTranscribed)
            Me.Controls.Remove(lblErrorCriteria)
            Me.Controls.Remove(txtComments)
            Me.Controls.Remove(txtDictated)
            Me.Controls.Remove(txtTranscribed)
            Me.Controls.Remove(btnCancel)
            Me.Controls.Remove(btnOk)
            Me.SmartCombobox1.Location = New Drawing.Point(0, 0)
            Me.Size = New Drawing.Size(243, 18)
            Me.SmartCombobox1.FitComboBox()
        Catch ex As Exception
            GlobalErrorsLog("InteropQAReview.CriteriaForm.DeleteControlsForNonEnhancedMTReview", ex, ERROR_SEVERITY_TYPE.HIGH, False)
        End Try
    End Sub

    ''' <summary>
    ''' Read by the lost-focus, close, reset and showme paths to choose between plain and enhanced
    ''' behaviour; setting it does not add or remove controls.
    ''' </summary>
    Public Property EnhancedMTReview As Boolean
        Get
            Return m_EnhancedMTReview
        End Get
        Set(value As Boolean)
            m_EnhancedMTReview = value
        End Set
    End Property

End Class
