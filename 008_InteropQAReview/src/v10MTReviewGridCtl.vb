#Region "Imports"
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Data
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Security.Permissions
Imports System.Runtime.InteropServices
Imports DotNetTraceLibrary

#End Region

<Microsoft.VisualBasic.ComClass(v10MTReviewGridCtl.ClassId, v10MTReviewGridCtl.InterfaceId, v10MTReviewGridCtl.EventsId), _
ProgId("InteropQAReview.v10MTReviewGridCtl.10")> _
Partial Public Class v10MTReviewGridCtl

    Inherits UserControl

#Region "Com Registration Handlers - WinForms UserControls should not be Com Visible"

    ''' <summary>
    ''' The ComClass attribute above takes its GUIDs from here. Registered COM clients bind to them,
    ''' so changing them breaks existing registrations.
    ''' </summary>
    Public Const ClassId As String = "807A5EDF-6A9F-4FAA-9AF8-8F37095B24DD"
    Public Const InterfaceId As String = "D098925C-6EB2-4EF7-9691-9102DC53B558"
    Public Const EventsId As String = "46CA550A-F3D2-4425-A93D-2257B580E9E0"

    <ComRegisterFunction(), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Shared Sub Register(ByVal t As Type)
        ComRegistration.RegisterControl(t)
    End Sub

    <ComUnregisterFunction(), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Shared Sub Unregister(ByVal t As Type)
        ComRegistration.UnregisterControl(t)
    End Sub
#End Region

#Region "   TranscriptionGridCtl COM/WinForms constructor.  Hides all the common WinForms events from COM clients - only exposes our events."
    'This section handles all the redirection to make the underlying control app both a WinForm and a VBControl.
    'Only WinForm relevant methods can be implemented here as VB6 UserControls do not expose these methods.
    'If these methods are implemented they must be exposed to COM (filtering ComVisible methods doesn't work in VB6 or VBA clients).
    Public Overloads Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property
    Public Overloads Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property
    ''' <summary>
    ''' COM clients exchange colors as OLE color integers, so these properties convert them to and
    ''' from System.Drawing.Color.
    ''' </summary>
    Public Overloads Property ForegroundColor() As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(Me.ForeColor)
        End Get
        Set(ByVal value As Integer)
            Me.ForeColor = ActiveXControlHelpers.GetColorFromOleColor(value)
        End Set
    End Property
    Public Overloads Property BackgroundColor() As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(Me.BackColor)
        End Get
        Set(ByVal value As Integer)
            Me.BackColor = ActiveXControlHelpers.GetColorFromOleColor(value)
        End Set
    End Property
    ''' <summary>
    ''' Always reads as Nothing. Setting a non-null image shows a message, and the image is
    ''' discarded.
    ''' </summary>
    Public Overloads Overrides Property BackgroundImage() As Drawing.Image
        Get
            Return Nothing
        End Get
        Set(ByVal value As Drawing.Image)
            If (Not value Is Nothing) Then
                MsgBox("Setting the background image of an Interop UserControl is not supported, please use a PictureBox instead.", MsgBoxStyle.Information)
            End If
            MyBase.BackgroundImage = Nothing
        End Set
    End Property
    Public Shadows Event Click()
    Private Sub InteropUserControl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        RaiseEvent Click()
    End Sub
    Public Shadows Event DblClick()
    Private Sub InteropUserControl_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DoubleClick
        RaiseEvent DblClick()
    End Sub
    Public Overloads Overrides Sub Refresh()
        MyBase.Refresh()
    End Sub

    Private Sub UserControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        ActiveXControlHelpers.HandleFocus(Me)
    End Sub
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'make sure that the Resize() AUC event gets fired 
        'when our underlying control first gets a width and height 
        OnCreateControl()
    End Sub
    <SecurityPermission(SecurityAction.LinkDemand, Flags:=SecurityPermissionFlag.UnmanagedCode)> _
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Const WM_SETFOCUS As Integer = 7
        Const WM_PARENTNOTIFY As Integer = 528
        Const WM_LBUTTONDOWN As Integer = 513
        Const WM_RBUTTONDOWN As Integer = 516
        Const WM_DESTROY As Integer = 2

        If m.Msg = WM_SETFOCUS Then
            'Raise the Enter event when the control receives the focus from a host that doesn't support OLE Extended Controls.
            Me.OnEnter(New EventArgs)
        ElseIf m.Msg = WM_PARENTNOTIFY AndAlso _
            (m.WParam.ToInt32() = WM_LBUTTONDOWN OrElse m.WParam.ToInt32() = WM_RBUTTONDOWN) Then
            'A child was clicked before the focus message arrived (e.g. in windowless containers).
            'Because we support Enter being called more than once 
            'this won't break with other containers that give the focus/Enter before the mouse down event.
            If Me.ContainsFocus = False Then
                Me.OnEnter(New EventArgs)
            End If
        ElseIf m.Msg = WM_DESTROY AndAlso Not Me.IsDisposed AndAlso Not Me.Disposing Then
            'This is needed to cleanup the control inside a VB6 container
            Me.Dispose()
        End If

        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Wires the validation handler to every child control that is added, so that Leave, Validating and Validated
    ''' are raised for this control when it is hosted in ActiveX containers.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub InteropUserControl_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
        ActiveXControlHelpers.WireUpHandlers(e.Control, AddressOf ValidationHandler)
    End Sub

    ''' <summary>
    ''' Raises Leave, Validating and Validated on this control when focus leaves its children inside
    ''' an ActiveX host. It returns early while focus is still inside the control. A cancelled
    ''' validation refocuses the active child and skips Validated.
    ''' </summary>
    Friend Sub ValidationHandler(ByVal sender As Object, ByVal e As EventArgs)
        If Me.ContainsFocus = True Then Exit Sub 'ignore the last control if it still internally has focus

        Me.OnLeave(e)
        If Me.CausesValidation Then
            Dim cancelArgs As New CancelEventArgs
            Me.OnValidating(cancelArgs)
            If cancelArgs.Cancel AndAlso Me.ActiveControl IsNot Nothing Then
                'Validation was cancelled, so put the focus back on the active child control.
                Me.ActiveControl.Focus()
            Else
                Me.OnValidated(e)
            End If
        End If
    End Sub
#End Region

#Region "v10oTranscriptionGridCtl Events"

    ''' <summary>
    ''' Bookmark names passed to the host are the row's bookmark root followed by its bookmark
    ''' number. For rows without a bookmark, RowFocus passes the literal text Nothing, not a null.
    ''' </summary>
    Public Event RowFocus(ByVal bookmarkName As String)
    Public Event DeleteBookmark(ByVal bookmarkName As String)
    Public Event UpdateBookmark(ByVal bookmarkName As String, ByVal bookmarkText As String)
    Public Event CreateBookmark(ByVal bookmarkName As String, ByVal bookmarkText As String, ByVal correction As String)
    Public Event DocumentIsGraded(ByVal isGraded As Boolean)
    Public Event ReviseScore()
    Public Event ReceivedFocus()

#End Region

#Region "v10oTranscriptionGridCtl Declarations and Properties"

    ''' <summary>
    ''' Bookmark root stored in newly added rows; each bookmark name is this text followed by the
    ''' row number. Loaded rows keep the root saved in the file, so changing this affects only new
    ''' rows.
    ''' </summary>
    Private Const BKMKPREFIX As String = "escriptionv10bkmk"
    Private Const ADDED_DURING_RDR_CORRECTION As String = "Added during RDR score revision."

    'MT Review Grid Column Names
    Private Const MTREVIEWGRID_BOOKMARKNUMBER_COLUMN = "BookmarkNumber"
    Private Const MTREVIEWGRID_BOOKMARKNUMBERTEXT_COLUMN = "BookmarkNumberText"
    Private Const MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN = "MTReviewCodeDescription"
    Private Const MTREVIEWGRID_DEDUCTION_COLUMN = "Deduction"
    Private Const MTREVIEWGRID_REVIEWER_COLUMN = "Reviewer"
    Private Const MTREVIEWGRID_REVIEWEE_COLUMN = "Reviewee"
    Private Const MTREVIEWGRID_COMMENT_COLUMN = "Comment"
    Private Const MTREVIEWGRID_ORIGINALTEXT_COLUMN = "originalText"
    Private Const MTREVIEWGRID_CORRECTEDTEXT_COLUMN = "correctedText"
    Private Const MTREVIEWGRID_MTREVIEWCRITERIAID_COLUMN = "MTReviewCriteriaID"
    Private Const MTREVIEWGRID_SEVERITYDESCRIPTION_COLUMN = "SeverityDescription"
    Private Const MTREVIEWGRID_BOOKMARKROOT_COLUMN = "BookmarkRoot"
    Private Const MTREVIEWGRID_UTTERANCEID_COLUMN = "UtteranceId"
    Private Const MTREVIEWGRID_UTTERANCEVERSION_COLUMN = "UtteranceVersion"
    Private Const MTREVIEWGRID_UTTERANCEID_COLUMN_DEFAULT As String = "0"

    ''' <summary>
    ''' Width of the zero-padded sort key, e.g. 42 becomes 0000042. LoadGridXML pads loaded rows to
    ''' the same width, so loaded and newly added rows sort alike.
    ''' </summary>
    Private Const MTREVIEWGRID_BOOKMARKNUMBERTEXT_LENGTH As Integer = 7

    'GridData Dataset Column Names
    Private Const GRIDDATA_DATASET As String = "InfoResponse"

    ''' <summary>
    ''' These are the element names of the saved review file and must match files already on disk.
    ''' The grid columns use the separate names above, and SaveGridXML and LoadGridXML map one set
    ''' to the other.
    ''' </summary>
    Private Const GRIDDATA_TABLE As String = "error"
    Private Const GRIDDATA_BOOKMARKNUMBER_COLUMN = "bookmark"
    Private Const GRIDDATA_BOOKMARKNUMBERTEXT_COLUMN = "bookmarkText"
    Private Const GRIDDATA_MTREVIEWCODEDESCRIPTION_COLUMN = "errorDescription"
    Private Const GRIDDATA_DEDUCTION_COLUMN = "deduction"
    Private Const GRIDDATA_REVIEWER_COLUMN = "foundBy"
    Private Const GRIDDATA_REVIEWEE_COLUMN = "committedBy"
    Private Const GRIDDATA_COMMENT_COLUMN = "comment"
    Private Const GRIDDATA_ORIGINALTEXT_COLUMN = "originalText"
    Private Const GRIDDATA_CORRECTEDTEXT_COLUMN = "correctedText"
    Private Const GRIDDATA_MTREVIEWCRITERIAID_COLUMN = "errorCriteriaID"
    Private Const GRIDDATA_SEVERITYDESCRIPTION_COLUMN = "severityDescription"
    Private Const GRIDDATA_BOOKMARKROOT_COLUMN = "bookmarkRoot"
    Private Const GRIDDATA_UTTERANCEID_COLUMN = "utteranceID"
    Private Const GRIDDATA_UTTERANCEVERSION_COLUMN = "version"

    'Grading Criteria Dataset Column Names
    Private Const MTREVIEWCRITERIA_TABLE As String = "Row"
    ''' <summary>
    ''' Column names read from the criteria file. errorDescription is also written literally into
    ''' the Select filters in AddGridRowFromComboboxSelection and UpdateAutoCompleteComboBoxRow, so
    ''' renaming this constant alone does not change those filters.
    ''' </summary>
    Private Const MTREVIEWCRITERIA_MTREVIEWCODECRITERIAID_COLUMN = "errorCriteriaID"
    Private Const MTREVIEWCRITERIA_MTREVIEWCODEDESCRIPTION_COLUMN = "errorDescription"
    Private Const MTREVIEWCRITERIA_SEVERITYDESCRIPTION_COLUMN = "severityDescription"
    Private Const MTREVIEWCRITERIA_DEDUCTION_COLUMN = "deduction"

    'RDR correction mode:  Offset LastRowID variable by 50 to avoid conflicts
    Private Const RDRCORRECTIONMODE_LASTROWIDOFFSET = 50

    'Dataset/Dataview Autocomplete subcontrol.
    Private WithEvents m_AutoCompleteCombo As ComboBox

    'Routine properties
    Private m_Mode As MTMode = MTMode.Unknown
    ''' <summary>
    ''' m_LastUsedRowID is the highest bookmark number handed out, and each added row takes the next
    ''' one. m_FirstNewRowID marks where rows of this session start; it is used only to lock loaded
    ''' rows in RDR correction mode.
    ''' </summary>
    Private m_LastUsedRowID As Integer = 0
    Private m_FirstNewRowID As Integer = 1
    Private m_IgnoreRowFocus As Boolean = False
    Private m_IgnoreSelectionChanged As Boolean = False
    Private m_suppressDocumentIsGradedEvent As Boolean = False
    Private m_EditingDescriptionControlValue As String

    Private m_Reviewer As String = "Unknown" 'This is set from the InitDisplay() procedure
    Private m_LoggedInUser As String = "Unknown"
    Private Const REVIEWEE_DEFAULT As String = "Unknown" 'This is set from the InitDisplay() procedure
    Private Const REVIEWER_DEFAULT As String = "Unknown"
    Private m_Reviewee As String = REVIEWEE_DEFAULT
    Private Const UTTERANCEVERSION_DEFAULT As String = "0" 'This is set from InitDisplay() procedure
    ''' <summary>
    ''' Rows carrying this utterance version belong to the current session. They are scored,
    ''' editable and deletable, and RemoveNewMTRCEntriesFromGridAndDoc removes them. InitDisplay
    ''' never leaves this empty.
    ''' </summary>
    Private m_UtteranceVersion As String = UTTERANCEVERSION_DEFAULT
    Private Const MTREVIEWXMLFILE_DEFAULT As String = "[No MT Review XML file was set.]" 'This is set from InitDisplay() procedure
    Private m_MTReviewXMLFile As String = MTREVIEWXMLFILE_DEFAULT
    Private Const LINECOUNT_DEFAULT As Double = 100 'This is an arbitrary Double that can be divided to get a percentage from deductions - using 100 makes the percentage equal the deductions
    Private m_LineCount As Double = LINECOUNT_DEFAULT
    Private m_AllowScoreRevision As Boolean = False
    Private m_MTReviewCriteria As DataSet
    Private m_MTReviewCriteriaList As New List(Of String)


    ''' <summary>
    ''' These values are compared with DataGridViewCell.ColumnIndex, which is the position in the
    ''' Columns collection, not the DisplayIndex. They hold only while SetupMTReviewGrid adds the
    ''' columns in exactly this order, 0 through 13. Inserting or reordering a column there shifts
    ''' every Select Case in the navigation and edit handlers.
    ''' </summary>
    Private Enum MTReviewDisplayColumnIndexes As Integer
        BookmarkNumber = 0
        MTReviewCodeDescription = 1
        Deduction = 2
        Reviewer = 3
        Reviewee = 4
        Comment = 5
        MTReviewCriteriaID = 6
        SeverityDescription = 7
        BookmarkRoot = 8
        UtteranceID = 9
        UtteranceVersion = 10
        BookmarkNumberText = 11
        originalText = 12
        correctedText = 13
    End Enum
    ''' <summary>
    ''' InitDisplay casts the host's integer to this enum, so the numeric values are part of the COM
    ''' contract and must not be renumbered.
    ''' </summary>
    Private Enum MTMode As Integer
        Unknown = 0
        Transcription = 1
        PLM = 2
        MTReviewOriginal = 3
        MTReviewCurrent = 4
        RDR = 5
        RDRCorrection = 6
    End Enum

#End Region

#Region " v10oTranscriptionGridCtl Methods"

    ''' <summary>
    ''' Must run before ReviseGradingScore, which makes the user given here the reviewer of rows
    ''' added during a revision.
    ''' </summary>
    Public Sub Init(ByVal loggedInUser As String)
        'Initializes opening of control with the current user name.  Any widgets besides the underlying grid should be initialized here.
        Try
            m_LoggedInUser = loggedInUser
            btnReviseScore.Visible = False
            lblNotificationValue.Visible = False

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.Init", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, True)
        End Try
    End Sub


    Public Sub InitCriteria(ByVal MTReviewCriteriaFile As String)
        'Initializes the code dropdown list from the grading criteria XML file passed in by the utility.
        'The list for the drop downs is set up here so that it is done only once.
        Try
            Dim criteriaRow As DataRow

            'Create the structure for and Load the Grid Grading Criteria into the app.
            m_MTReviewCriteria = New DataSet

            If Not String.IsNullOrEmpty(MTReviewCriteriaFile) Then
                ' An empty file name leaves the criteria DataSet with no tables. Later lookups on
                ' its Row table then throw and are logged by their own handlers.
                ReadXmlWithoutDtd(m_MTReviewCriteria, MTReviewCriteriaFile)

                If m_MTReviewCriteria.Tables.Count > 0 AndAlso Not m_MTReviewCriteria.Tables(MTREVIEWCRITERIA_TABLE) Is Nothing Then

                    For Each criteriaRow In m_MTReviewCriteria.Tables(MTREVIEWCRITERIA_TABLE).Rows
                        ' Descriptions are appended, and the list is not cleared here, so each
                        ' call adds another copy of every entry. A DBNull description fails CStr,
                        ' and the catch below then leaves the list partly filled.
                        m_MTReviewCriteriaList.Add(CStr(criteriaRow(MTREVIEWCRITERIA_MTREVIEWCODEDESCRIPTION_COLUMN)))
                    Next
                    ' Sorted so the combo lists codes alphabetically.
                    ' UpdateAutoCompleteComboBoxCell falls back to index 0, which is the
                    ' alphabetically first code.
                    m_MTReviewCriteriaList.Sort()
                Else
                    NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.InitCriteria", "The Grading Criteria file was empty or was not formatted as expected.", NetLog.ERROR_SEVERITY_TYPE.CRITICAL, True)
                End If
            End If
        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.InitCriteria", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, True)
        End Try

    End Sub

    Public Sub InitDisplay(ByVal reviewee As String, _
                           ByVal reviewer As String, _
                           ByVal mode As Integer, _
                           ByVal utteranceVersion As String, _
                           ByVal xmlFile As String, _
                           ByVal lineCount As Double, _
                           ByVal allowScoreRevision As Boolean)
        'Initializes the MT Review grid for a particular task or mode.
        'All calls are on a per file and editing attempt for that file basis
        Try
            'An empty reviewer or reviewee, or the same reviewee and reviewer, means RDR mode
            If String.IsNullOrEmpty(reviewer) Or String.IsNullOrEmpty(reviewee) Or reviewer = reviewee Then
                ' RDR mode is forced whenever the reviewer or reviewee is missing, or both are the
                ' same, whatever mode the host passed.
                m_Mode = MTMode.RDR
            Else
                m_Mode = CType(mode, MTMode)
            End If

            If String.IsNullOrEmpty(reviewer) Then
                m_Reviewer = REVIEWER_DEFAULT
            Else
                m_Reviewer = reviewer
            End If

            If String.IsNullOrEmpty(reviewee) Then
                m_Reviewee = REVIEWEE_DEFAULT
            Else
                m_Reviewee = reviewee
            End If
            lblRevieweeValue.Text = m_Reviewee

            If String.IsNullOrEmpty(utteranceVersion) Then
                m_UtteranceVersion = UTTERANCEVERSION_DEFAULT
            Else
                m_UtteranceVersion = utteranceVersion
            End If

            If String.IsNullOrEmpty(xmlFile) Then
                m_MTReviewXMLFile = MTREVIEWXMLFILE_DEFAULT
            Else
                m_MTReviewXMLFile = xmlFile
            End If

            ' Line counts below 1, including 0 and negatives, fall back to 100. This keeps the
            ' divisor in AccuracyPercentage at least 1 and makes the score 100 minus the
            ' deductions.
            If lineCount < 1 Then
                m_LineCount = LINECOUNT_DEFAULT
            Else
                m_LineCount = lineCount
            End If

            'Reset the grid for this dictation.
            Dim eventStatus As Boolean = DisableDocumentIsGradedEvent()
            ' The grid is cleared and its columns rebuilt with DocumentIsGraded suppressed, so the
            ' reset itself does not signal the host. SetupMTReviewGrid reads m_Mode, so the mode
            ' must be set before this call.
            InternalClearDataGrid()
            SetupMTReviewGrid()
            lblNotificationValue.Visible = False
            EnableDocumentIsGradedEvent(eventStatus)

            ' The grid is empty at this point, so review modes show 100% and raise
            ' DocumentIsGraded(True). RDR mode blanks the score silently. Every other mode,
            ' including PLM and Transcription, blanks it and raises DocumentIsGraded(False),
            ' unless suppression is already on.
            If (m_Mode = MTMode.MTReviewOriginal) Or (m_Mode = MTMode.MTReviewCurrent) Then
                UpdateAccuracyPerLine()
            Else
                If m_Mode = MTMode.RDR Then
                    eventStatus = DisableDocumentIsGradedEvent()
                    AccuracyPerLine = -1
                    EnableDocumentIsGradedEvent(eventStatus)
                Else
                    AccuracyPerLine = -1
                End If
            End If
            'This flag indicates whether the score may be revised.
            m_AllowScoreRevision = allowScoreRevision
            ' ReviseGradingScore checks this button's visibility, so hiding it here blocks a
            ' revision started from the host as well as from a click.
            If m_AllowScoreRevision Then
                btnReviseScore.Visible = True
            Else
                btnReviseScore.Visible = False
            End If

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.InitDisplay", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
        End Try

    End Sub

    Private Sub SetupMTReviewGrid()
        Dim columnColor As System.Drawing.Color
        Dim maxWrapMode As Boolean

        'Re-initializes the columns of the MT Review grid for the current mode.
        Try

            With MTReviewGrid
                ' Clearing the columns of an unbound grid also removes all its rows, so every
                ' caller reloads or re-adds data afterwards.
                .Columns.Clear()

                .AllowUserToResizeColumns = True
                .AllowUserToResizeRows = True
                .AutoGenerateColumns = False

                .ColumnHeadersDefaultCellStyle.Font = New Font("Microsoft Sans Serif", 8, FontStyle.Bold)
                .EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
                ' The parent is MTReviewPanel. The grid is sized to it before the comment column
                ' width is derived from .Width below.
                .Width = MTReviewGrid.Parent.Width - 3

                If m_Mode = MTMode.RDR Then
                    .AllowUserToAddRows = False
                    .AllowUserToDeleteRows = False
                Else
                    ' Allowing adds creates the placeholder new row at the bottom. Loops over Rows
                    ' also visit it, and NewRowIndex points to it.
                    .AllowUserToAddRows = True
                    .AllowUserToDeleteRows = True
                End If
            End With

            'Add a new text column for the BookmarkNumber field of MT Review Grid.
            If m_Mode = MTMode.RDR Then
                columnColor = MTReviewGrid.DefaultCellStyle.BackColor
            Else
                columnColor = Color.LightGray                          'Read only cells should be gray to provide a visual cue
            End If

            AddTextBoxColumn(MTReviewGrid, MTREVIEWGRID_BOOKMARKNUMBER_COLUMN, True, "#", 34, MTReviewDisplayColumnIndexes.BookmarkNumber, True, columnColor, MTReviewGrid.DefaultCellStyle.WrapMode, 32, MTReviewGrid.DefaultCellStyle.Alignment)
            'Add a new column for the MTReviewCodeDescription field of MT Review Grid.
            'It is a read only text column in RDR mode and a combobox column otherwise.
            If m_Mode = MTMode.RDR Then
                AddTextBoxColumn(MTReviewGrid, MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN, True, "MT Review Code", 300, MTReviewDisplayColumnIndexes.MTReviewCodeDescription, True, MTReviewGrid.DefaultCellStyle.BackColor, DataGridViewTriState.True, 256, MTReviewGrid.DefaultCellStyle.Alignment)
            Else
                ' The combo items are copied from the criteria list when the column is built, so
                ' InitCriteria must run before InitDisplay or the list is empty.
                AddComboBoxColumn(MTReviewGrid, MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN, True, "MT Review Code", 300, MTReviewDisplayColumnIndexes.MTReviewCodeDescription, False, MTReviewGrid.DefaultCellStyle.BackColor, DataGridViewTriState.True, m_MTReviewCriteriaList)
            End If
            'Add a new text column for the Deduction field of MT Review Grid.
            If m_Mode = MTMode.RDR Then
                columnColor = MTReviewGrid.DefaultCellStyle.BackColor
            Else
                columnColor = Color.LightGray                          'Read only cells should be gray to provide a visual cue
            End If
            AddTextBoxColumn(MTReviewGrid, MTREVIEWGRID_DEDUCTION_COLUMN, True, MTREVIEWGRID_DEDUCTION_COLUMN, 100, MTReviewDisplayColumnIndexes.Deduction, True, columnColor, MTReviewGrid.DefaultCellStyle.WrapMode, 32, DataGridViewContentAlignment.MiddleCenter)
            'Add a new text column for the Reviewer field of MT Review Grid.
            If m_Mode = MTMode.RDR Then
                columnColor = MTReviewGrid.DefaultCellStyle.BackColor
            Else
                columnColor = Color.LightGray                          'Read only cells should be gray to provide a visual cue
            End If
            AddTextBoxColumn(MTReviewGrid, MTREVIEWGRID_REVIEWER_COLUMN, True, MTREVIEWGRID_REVIEWER_COLUMN, 190, MTReviewDisplayColumnIndexes.Reviewer, True, columnColor, DataGridViewTriState.True, 256, MTReviewGrid.DefaultCellStyle.Alignment)
            'Add a new text column for the Reviewee field of MT Review Grid.
            If m_Mode = MTMode.RDR Then
                columnColor = MTReviewGrid.DefaultCellStyle.BackColor
            Else
                columnColor = Color.LightGray                          'Read only cells should be gray to provide a visual cue
            End If
            AddTextBoxColumn(MTReviewGrid, MTREVIEWGRID_REVIEWEE_COLUMN, True, MTREVIEWGRID_REVIEWEE_COLUMN, 190, MTReviewDisplayColumnIndexes.Reviewee, True, columnColor, DataGridViewTriState.True, 256, MTReviewGrid.DefaultCellStyle.Alignment)
            'Add a new Text column for the Comment field of MT Review Grid.
            If m_Mode = MTMode.RDR Then
                maxWrapMode = True  'Comments are read only in RDR mode
            Else
                maxWrapMode = False 'Comments can be edited in the other modes
            End If

            'Changing the Comment column width to accomodate both the Reviewer and Reviewee columns moving to the left.
            Dim width As Integer = MTReviewGrid.Width - 34 - 300 - 100 - 190 - 190 - MTReviewGrid.RowHeadersWidth - 25
            ' The comment column takes what remains after three deductions: the fixed widths of
            ' the five visible columns before it (34 + 300 + 100 + 190 + 190 = 814), the row
            ' headers, and 25 more pixels. Example: a 1556-pixel grid with 41-pixel row headers
            ' gives 1556 - 814 - 41 - 25 = 676. The fixed widths in this sum must match those
            ' passed to the columns above.
            AddTextBoxColumn(MTReviewGrid, MTREVIEWGRID_COMMENT_COLUMN, True, MTREVIEWGRID_COMMENT_COLUMN, width, MTReviewDisplayColumnIndexes.Comment, maxWrapMode, MTReviewGrid.DefaultCellStyle.BackColor, DataGridViewTriState.True, 256, MTReviewGrid.DefaultCellStyle.Alignment)
            'Add a new text column for the MTReviewCriteriaID field of MT Review Grid.
            AddTextBoxColumn(MTReviewGrid, MTREVIEWGRID_MTREVIEWCRITERIAID_COLUMN, False, "Criteria ID", 0, MTReviewDisplayColumnIndexes.MTReviewCriteriaID, True, MTReviewGrid.DefaultCellStyle.BackColor, MTReviewGrid.DefaultCellStyle.WrapMode, 32, MTReviewGrid.DefaultCellStyle.Alignment)
            'Add a new text column for the SeverityDescription field of MT Review Grid.
            AddTextBoxColumn(MTReviewGrid, MTREVIEWGRID_SEVERITYDESCRIPTION_COLUMN, False, "Error Severity", 0, MTReviewDisplayColumnIndexes.SeverityDescription, True, MTReviewGrid.DefaultCellStyle.BackColor, MTReviewGrid.DefaultCellStyle.WrapMode, 256, MTReviewGrid.DefaultCellStyle.Alignment)
            'Add a new text column for the Bookmark Root field of MT Grading Grid.
            AddTextBoxColumn(MTReviewGrid, MTREVIEWGRID_BOOKMARKROOT_COLUMN, False, "Bookmark Root", 0, MTReviewDisplayColumnIndexes.BookmarkRoot, True, MTReviewGrid.DefaultCellStyle.BackColor, MTReviewGrid.DefaultCellStyle.WrapMode, 256, MTReviewGrid.DefaultCellStyle.Alignment)
            'Add a new text column for the UtteranceId field of MT Review Grid.
            AddTextBoxColumn(MTReviewGrid, MTREVIEWGRID_UTTERANCEID_COLUMN, False, "Utterance ID", 0, MTReviewDisplayColumnIndexes.UtteranceID, True, MTReviewGrid.DefaultCellStyle.BackColor, MTReviewGrid.DefaultCellStyle.WrapMode, 32, MTReviewGrid.DefaultCellStyle.Alignment)
            'Add a new text column for the UtteranceVersion field of MT Review Grid.
            AddTextBoxColumn(MTReviewGrid, MTREVIEWGRID_UTTERANCEVERSION_COLUMN, False, "Utterance Version", 0, MTReviewDisplayColumnIndexes.UtteranceVersion, True, MTReviewGrid.DefaultCellStyle.BackColor, MTReviewGrid.DefaultCellStyle.WrapMode, 32, MTReviewGrid.DefaultCellStyle.Alignment)
            'Add a new text column for the BookmarkNumberText field of MT Review Grid - used for sorting.
            AddTextBoxColumn(MTReviewGrid, MTREVIEWGRID_BOOKMARKNUMBERTEXT_COLUMN, False, "Bookmark Number Text", 0, MTReviewDisplayColumnIndexes.BookmarkNumberText, True, MTReviewGrid.DefaultCellStyle.BackColor, MTReviewGrid.DefaultCellStyle.WrapMode, 32, MTReviewGrid.DefaultCellStyle.Alignment)
            'Add new text columns for the originalText and correctedText fields of MT Review Grid.  These hold the text used for bookmarking.
            AddTextBoxColumn(MTReviewGrid, MTREVIEWGRID_ORIGINALTEXT_COLUMN, False, "Orginal Text", 190, MTReviewDisplayColumnIndexes.originalText, True, MTReviewGrid.DefaultCellStyle.BackColor, DataGridViewTriState.True, 256, MTReviewGrid.DefaultCellStyle.Alignment)
            AddTextBoxColumn(MTReviewGrid, MTREVIEWGRID_CORRECTEDTEXT_COLUMN, False, "Corrected Text", 190, MTReviewDisplayColumnIndexes.correctedText, True, MTReviewGrid.DefaultCellStyle.BackColor, DataGridViewTriState.True, 256, MTReviewGrid.DefaultCellStyle.Alignment)

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.SetupMTReviewGrid", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, True)
        End Try

    End Sub

    Private Sub AddTextBoxColumn(ByRef dataGrid As DataGridView, _
                                ByVal name As String, _
                                ByVal visible As Boolean, _
                                ByVal headerText As String, _
                                ByVal width As Integer, _
                                ByVal displayIndex As Integer, _
                                ByVal isReadOnly As Boolean, _
                                ByVal backColor As Color, _
                                ByVal wrapMode As DataGridViewTriState, _
                                ByVal maxInputLength As Integer, _
                                ByVal alignment As DataGridViewContentAlignment)
        'Generic column adding routine that provides consistent behavior for column adds.
        Try
            Dim newColumn As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn

            With newColumn
                'Set the column header name.
                .Name = name

                'Set the column header style.
                .Visible = visible
                .HeaderText = headerText
                .Width = Math.Max(width, .MinimumWidth) ' as .NET does; Mono throws below MinimumWidth
                .DisplayIndex = displayIndex
                .ReadOnly = isReadOnly
                .DefaultCellStyle.BackColor = backColor
                .DefaultCellStyle.WrapMode = wrapMode
                .MaxInputLength = maxInputLength
                .DefaultCellStyle.Alignment = alignment
                ' Every column holds String values; deductions and bookmark numbers are converted
                ' only where they are summed or compared.
                .ValueType = GetType(System.String)
                ' Rows are sorted only in code, on the hidden sort key, and never by header
                ' clicks.
                .SortMode = DataGridViewColumnSortMode.NotSortable

            End With

            dataGrid.Columns.Add(newColumn)

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.AddTextBoxColumn", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
        End Try

    End Sub

    Private Sub AddComboBoxColumn(ByRef dataGrid As DataGridView, _
                                  ByVal name As String, _
                                  ByVal visible As Boolean, _
                                  ByVal headerText As String, _
                                  ByVal width As Integer, _
                                  ByVal displayIndex As Integer, _
                                  ByVal isReadOnly As Boolean, _
                                  ByVal backColor As Color, _
                                  ByVal wrapMode As DataGridViewTriState, _
                                  ByRef mtreviewCriteriaList As List(Of String))
        'Generic column adding routine that provides consistent behavior for column adds.
        Try
            Dim newColumn As DataGridViewComboBoxColumn = New DataGridViewComboBoxColumn
            Dim newComboItem As String

            With newColumn
                'Set the column header name.
                .Name = name
                'Set the column header style for the MTReviewCodeDescription column.
                .Visible = visible
                .HeaderText = headerText
                .Width = width
                .DisplayIndex = displayIndex
                .ReadOnly = isReadOnly
                .DefaultCellStyle.BackColor = backColor
                .DefaultCellStyle.WrapMode = wrapMode
                .ValueType = GetType(System.String)
                .SortMode = DataGridViewColumnSortMode.NotSortable
                ' Items are copied one by one, so later changes to the list do not reach a column
                ' that already exists.
                .Items.Clear()
                For Each newComboItem In mtreviewCriteriaList
                    .Items.Add(newComboItem)
                Next
            End With

            dataGrid.Columns.Add(newColumn)

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.AddComboBoxColumn", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
        End Try

    End Sub

    Private Function CreateMTReviewDataTable(ByVal forLoad As Boolean) As DataSet
        'Create the GridData dataset with its basic Row layout and descriptions.  Used for creates and loads.
        Try
            Dim newDataSet As DataSet = New DataSet
            Dim newDataTable As DataTable

            'Specify the GridData dataset name.
            newDataSet.DataSetName = GRIDDATA_DATASET
            'Add and specify the MT Review Grid Data table.
            newDataTable = newDataSet.Tables.Add(GRIDDATA_TABLE)

            'Set the table columns and types.
            newDataTable.Columns.Add(GRIDDATA_BOOKMARKNUMBER_COLUMN, GetType(System.String))
            newDataTable.Columns.Add(GRIDDATA_MTREVIEWCODEDESCRIPTION_COLUMN, GetType(System.String))
            newDataTable.Columns.Add(GRIDDATA_DEDUCTION_COLUMN, GetType(System.String))
            newDataTable.Columns.Add(GRIDDATA_REVIEWER_COLUMN, GetType(System.String))
            newDataTable.Columns.Add(GRIDDATA_REVIEWEE_COLUMN, GetType(System.String))
            newDataTable.Columns.Add(GRIDDATA_COMMENT_COLUMN, GetType(System.String))
            newDataTable.Columns.Add(GRIDDATA_MTREVIEWCRITERIAID_COLUMN, GetType(System.String))
            newDataTable.Columns.Add(GRIDDATA_SEVERITYDESCRIPTION_COLUMN, GetType(System.String))
            newDataTable.Columns.Add(GRIDDATA_BOOKMARKROOT_COLUMN, GetType(System.String))
            newDataTable.Columns.Add(GRIDDATA_UTTERANCEID_COLUMN, GetType(System.String))
            newDataTable.Columns.Add(GRIDDATA_UTTERANCEVERSION_COLUMN, GetType(System.String))
            newDataTable.Columns.Add(GRIDDATA_ORIGINALTEXT_COLUMN, GetType(System.String))
            newDataTable.Columns.Add(GRIDDATA_CORRECTEDTEXT_COLUMN, GetType(System.String))
            If forLoad Then
                'Add extra columns used for sorting but not wanted in the Grid.
                newDataTable.Columns.Add(GRIDDATA_BOOKMARKNUMBERTEXT_COLUMN, GetType(System.String))
            End If

            Return newDataSet

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.CreateMTReviewDataTable", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)

            Return New DataSet

        End Try

    End Function

    Private Shared Sub ReadXmlWithoutDtd(ByVal target As DataSet, ByVal fileName As String)
        'Reads an XML file into the dataset without processing DTDs or resolving external entities.
        Dim readerSettings As New System.Xml.XmlReaderSettings()
        ' A file containing a DOCTYPE makes XmlReader throw instead of being read; both callers
        ' catch and log this.
        readerSettings.DtdProcessing = System.Xml.DtdProcessing.Prohibit
        ' With no resolver, external entities and schemas referenced by the file are not fetched.
        readerSettings.XmlResolver = Nothing
        Using fileReader As System.Xml.XmlReader = System.Xml.XmlReader.Create(fileName, readerSettings)
            target.ReadXml(fileReader)
        End Using
    End Sub

    Private Sub InternalClearDataGrid()
        'Internal clear routine that is performed when doing a reload or a reset of the MTReview Grid.
        Try
            'Clear the MT Review Grid of all previous rows and set the grid to only contain columns.
            Dim eventStatus As Boolean = DisableDocumentIsGradedEvent()

            MTReviewGrid.Rows.Clear()
            EnableDocumentIsGradedEvent(eventStatus)

            'Reset the bookmark row number after clearing the grid.
            m_LastUsedRowID = 0
            ' Both counters restart, so the next added row gets bookmark 1 unless LoadGridXML
            ' raises the counter from the loaded rows.
            m_FirstNewRowID = m_LastUsedRowID + 1
            'Update the control because we have made a big change to it
            MTReviewGrid.Update()
        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.InternalClearDataGrid", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, True)
        End Try

    End Sub

    Public Sub ClearDataGrid()
        'Clears the MT Review Grid of all current rows.  Doesn't reset the column settings
        Try
            InternalClearDataGrid()

            ' Unlike InitDisplay, RDR correction mode is also scored here, so clearing during a
            ' revision shows 100% rather than a blank.
            If (m_Mode = MTMode.MTReviewOriginal) Or (m_Mode = MTMode.MTReviewCurrent) Or (m_Mode = MTMode.RDRCorrection) Then
                UpdateAccuracyPerLine()
            Else
                If m_Mode = MTMode.RDR Then
                    Dim eventStatus As Boolean = DisableDocumentIsGradedEvent()
                    AccuracyPerLine = -1
                    EnableDocumentIsGradedEvent(eventStatus)
                Else
                    AccuracyPerLine = -1
                End If
            End If

            lblNotificationValue.Visible = False

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.ClearDataGrid", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, True)
        End Try

    End Sub

    ''' <summary>
    ''' Scores the grid as it stands and always sets a value. A current version with no rows
    ''' therefore shows 100% and raises DocumentIsGraded(True) unless suppressed.
    ''' </summary>
    Private Sub UpdateAccuracyPerLine()
        'Adding a MT Review Code changes the AccuracyPerLine value for the specific dictation.
        Try
            Dim updatedAccuracyPerLine As Double

            'Get the total Deduction of the dictation using its UtteranceVersion.
            updatedAccuracyPerLine = SumDeductions()
            'Calculate the new AccuracyPerLine value for the specific utterance version of the dictation.
            AccuracyPerLine = AccuracyPercentage(updatedAccuracyPerLine)
        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.UpdateAccuracyPerLine", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
        End Try

    End Sub

    ''' <summary>
    ''' Counts any row of the current utterance version, with or without a code; GridHasNewItems
    ''' also requires a code.
    ''' </summary>
    Private Function NewGradesAdded() As Boolean
        'Returns True if new scores were added in this session
        Try
            For Each dataGridRow As DataGridViewRow In MTReviewGrid.Rows
                If dataGridRow.Cells(MTREVIEWGRID_UTTERANCEVERSION_COLUMN).Value = m_UtteranceVersion Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.NewGradesAdded", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
            Return False
        End Try
    End Function

    Private Function SumDeductions() As Double
        'Compute the total deduction for the current dictation.
        Dim errTotal As Double
        Dim dataRow As DataGridViewRow
        Try
            'Sum the deductions of the current dictation using the UtteranceVersion.
            errTotal = 0

            ' Only rows whose utterance version equals m_UtteranceVersion are summed, so rows from
            ' earlier versions never lower the current score. The placeholder new row has a
            ' Nothing deduction. VB's late-bound comparison treats Nothing as equal to
            ' String.Empty, so the second test skips it. Deduction cells hold text copied from the
            ' criteria file, and += converts that text to Double at run time. Text that is not
            ' numeric throws, and the catch returns 0, which then shows as full accuracy.
            For Each dataRow In MTReviewGrid.Rows

                If TypeOf (dataRow.Cells(MTREVIEWGRID_DEDUCTION_COLUMN).Value) Is DBNull Then
                    'Skip rows without a deduction.
                ElseIf dataRow.Cells(MTREVIEWGRID_DEDUCTION_COLUMN).Value = String.Empty Then
                    'Skip rows with an empty deduction.
                ElseIf dataRow.Cells(MTREVIEWGRID_UTTERANCEVERSION_COLUMN).Value <> m_UtteranceVersion Then
                    'Do nothing because we only care about the current score 
                Else
                    'typical case
                    errTotal += dataRow.Cells(MTREVIEWGRID_DEDUCTION_COLUMN).Value
                End If

            Next

            Return errTotal
        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.SumDeductions", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
            Return 0
        End Try

    End Function

    Private Function AccuracyPercentage(ByVal errTotal As Double) As Double
        'Compute the Accuracy Percentage of the Utterance Version.
        Try
            ' The score is the share of lines left after deductions, scaled to 100. Example: 40
            ' lines with deductions summing to 3 give (40 - 3) * 100 / 40 = 92.5. With the default
            ' line count of 100 the score is simply 100 minus the deductions, so 3 gives 97.
            ' Deductions above the line count, such as 45 on 40 lines, would give -12.5 and are
            ' clamped to 0 below. A clamped 0 still shows as 0% and counts as graded, unlike -1.
            ' InitDisplay replaces line counts below 1, so the divisor is at least 1.
            Dim retVal As Double = LINECOUNT_DEFAULT

            'Get the Accuracy Percentage for the specific UtteranceVersion.
            retVal = (m_LineCount - errTotal) * LINECOUNT_DEFAULT / m_LineCount
            'Don't let it drop below zero.
            If retVal < 0 Then retVal = 0

            Return retVal

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.AccuracyPercentage", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, True)
            Return LINECOUNT_DEFAULT
        End Try

    End Function

    ''' <summary>
    ''' An empty code cell is left out of edit mode. With no current cell the property access
    ''' throws, and the error is only logged.
    ''' </summary>
    Public Sub BeginEdit()
        'UI handler for cell editing methods
        Try
            'Begin the edit on the current cell unless it is an empty review code cell.
            If Not (MTReviewGrid.CurrentCell.ColumnIndex = MTReviewDisplayColumnIndexes.MTReviewCodeDescription _
                    And (TypeOf MTReviewGrid.CurrentCell.Value Is DBNull OrElse MTReviewGrid.CurrentCell.Value = String.Empty)) Then
                MTReviewGrid.BeginEdit(False)
            End If
        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.BeginEdit", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
        End Try

    End Sub

    Public Sub EndEdit()
        'UI handler for cell editing methods
        Try
            'End the edit on the current cell in the MT Review Grid.
            'CommitEdit (not end edit) is what forces the cell values into the grid.
            MTReviewGrid.CommitEdit(DataGridViewDataErrorContexts.Commit)
        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.EndEdit", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
        End Try

    End Sub

    Public Function GridIsEmpty() As Boolean
        'Returns true if there are no descriptions or blank descriptions entered in grid
        'Loops through the rows of the control
        Try
            For index As Integer = 0 To MTReviewGrid.Rows.Count - 1
                With MTReviewGrid.Rows(index)
                    'Return False when the first not empty description has been encountered
                    If Not TypeOf (.Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN).Value) Is DBNull _
                             AndAlso .Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN).Value <> String.Empty Then
                        Return False
                    End If
                End With
            Next

            'If we made it through the loop then there were no not empty descriptions
            Return True

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.GridIsEmpty", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
            'If there was an error then the safer default is "not empty" rather than risking lost data
            Return False
        End Try
    End Function

    Public Function GridHasNewItems() As Boolean
        'Returns true if a description was entered for the current utterance version
        'Loops through the rows of the control
        Try
            For index As Integer = 0 To MTReviewGrid.Rows.Count - 1
                With MTReviewGrid.Rows(index)
                    'Return True when the first new description has been encountered
                    If Not TypeOf (.Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN).Value) Is DBNull _
                             AndAlso .Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN).Value <> String.Empty _
                             AndAlso .Cells(MTREVIEWGRID_UTTERANCEVERSION_COLUMN).Value = m_UtteranceVersion Then
                        Return True
                    End If
                End With
            Next

            'If we made it through the loop then there were no new items 
            Return False

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.GridHasNewItems", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
            'If there was an error then the safer default is "has new items" rather than risking lost data
            Return True
        End Try
    End Function

    Public Sub SaveGridXML()
        'Saves the MT Review GridTable data into the designated MtReview XMLfile.
        Dim tempDataTable As DataTable
        Dim dataSet As DataSet
        Dim dataGridRow As DataGridViewRow
        Dim newRow As DataRow

        Try
            ' RDR mode is read only, so a save request is traced and ignored, and the file on disk
            ' stays as it was loaded.
            If m_Mode = MTMode.RDR Then
                NetLog.GlobalTrace("InteropQAReview.v10MTReviewGridCtl.SaveGridXML", "Ignoring attempt to save MT Review XML while in RDR mode", NetLog.TRACE_LEVEL.TRACE_L2, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)
                Exit Sub
            End If
            NetLog.GlobalTrace("InteropQAReview.v10MTReviewGridCtl.SaveGridXML", "Begin Saving qag file: " + m_MTReviewXMLFile, NetLog.TRACE_LEVEL.TRACE_L2, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)

            'Get a dataset for the MTGrading Grid data to save into the QAGradingFile.xml file.
            dataSet = CreateMTReviewDataTable(forLoad:=False)
            'Set the table variable to the table used in the script QAGradingFile.xml.
            tempDataTable = dataSet.Tables.Item(GRIDDATA_TABLE)

            'Loop through all the rows of the MT Grading grid adding them to the table to be 
            'saved to the QAGradingFile.xml script file.
            For Each dataGridRow In MTReviewGrid.Rows()

                ' Only rows with a bookmark number are written. The placeholder new row and any
                ' row whose code was never chosen have none, so they are left out of the file. The
                ' bookmarkText sort key is not saved; LoadGridXML rebuilds it from the bookmark
                ' number.
                If Not dataGridRow.Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN) Is Nothing AndAlso Not String.IsNullOrEmpty(CStr(dataGridRow.Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value)) Then
                    'Create the new row.
                    newRow = tempDataTable.NewRow

                    'Add the data to the new row matching the table columns in the QAGradingFile.xml script.
                    newRow.Item(GRIDDATA_BOOKMARKNUMBER_COLUMN) = dataGridRow.Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value
                    newRow.Item(GRIDDATA_MTREVIEWCODEDESCRIPTION_COLUMN) = dataGridRow.Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN).Value
                    newRow.Item(GRIDDATA_DEDUCTION_COLUMN) = dataGridRow.Cells(MTREVIEWGRID_DEDUCTION_COLUMN).Value
                    newRow.Item(GRIDDATA_REVIEWER_COLUMN) = dataGridRow.Cells(MTREVIEWGRID_REVIEWER_COLUMN).Value
                    newRow.Item(GRIDDATA_REVIEWEE_COLUMN) = dataGridRow.Cells(MTREVIEWGRID_REVIEWEE_COLUMN).Value
                    newRow.Item(GRIDDATA_COMMENT_COLUMN) = dataGridRow.Cells(MTREVIEWGRID_COMMENT_COLUMN).Value
                    newRow.Item(GRIDDATA_ORIGINALTEXT_COLUMN) = dataGridRow.Cells(MTREVIEWGRID_ORIGINALTEXT_COLUMN).Value
                    newRow.Item(GRIDDATA_CORRECTEDTEXT_COLUMN) = dataGridRow.Cells(MTREVIEWGRID_CORRECTEDTEXT_COLUMN).Value
                    newRow.Item(GRIDDATA_MTREVIEWCRITERIAID_COLUMN) = dataGridRow.Cells(MTREVIEWGRID_MTREVIEWCRITERIAID_COLUMN).Value
                    newRow.Item(GRIDDATA_SEVERITYDESCRIPTION_COLUMN) = dataGridRow.Cells(MTREVIEWGRID_SEVERITYDESCRIPTION_COLUMN).Value
                    newRow.Item(GRIDDATA_BOOKMARKROOT_COLUMN) = dataGridRow.Cells(MTREVIEWGRID_BOOKMARKROOT_COLUMN).Value
                    newRow.Item(GRIDDATA_UTTERANCEID_COLUMN) = dataGridRow.Cells(MTREVIEWGRID_UTTERANCEID_COLUMN).Value
                    newRow.Item(GRIDDATA_UTTERANCEVERSION_COLUMN) = dataGridRow.Cells(MTREVIEWGRID_UTTERANCEVERSION_COLUMN).Value

                    'Add the new row to the table.
                    tempDataTable.Rows.Add(newRow)
                End If
            Next

            'Create the MT Review data file and save it as XML.
            Using outputStreamWriter As StreamWriter = New StreamWriter(m_MTReviewXMLFile, False, New System.Text.UTF8Encoding(False))
                ' The existing file is replaced, not appended to, because of the False argument.
                ' The declaration is written by hand ahead of the dataset content, and the text is
                ' UTF-8, XML's default; ReplaceXMLNullValues rewrites the file with the same encoding.
                outputStreamWriter.WriteLine("<?xml version=""1.0"" standalone=""yes""?>")

                dataSet.WriteXml(outputStreamWriter)
                outputStreamWriter.Close()
            End Using

            NetLog.GlobalTrace("InteropQAReview.v10MTReviewGridCtl.SaveGridXML", "Finished Saving qag file: " + m_MTReviewXMLFile, NetLog.TRACE_LEVEL.TRACE_L2, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)
        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.SaveGridXML", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, True)
        End Try

    End Sub

    Public Sub LoadGridXML()
        'Loads the MT Review Grid data from the Designated MT Review XML file.

        Dim rowCollection As DataRowCollection
        Dim dataRow As DataRow
        Dim dataGridRow As DataGridViewRow
        ' Suppression starts before the Try so that every exit path, including the early return
        ' and the catch, can restore the caller's saved state from eventStatus.
        Dim eventStatus As Boolean = DisableDocumentIsGradedEvent()

        Try
            'Verify that the XML file exists before loading it.
            If File.Exists(m_MTReviewXMLFile) = False Then
                ' A missing file is not an error. The grid keeps its current rows and score, and
                ' only a trace entry is written.
                EnableDocumentIsGradedEvent(eventStatus)
                NetLog.GlobalTrace("InteropQAReview.v10MTReviewGridCtl.LoadGridXML", "The qag file: " + m_MTReviewXMLFile + " was not found for this dictation.", NetLog.TRACE_LEVEL.TRACE_L2, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)
                Exit Sub
            End If

            NetLog.GlobalTrace("InteropQAReview.v10MTReviewGridCtl.LoadGridXML", "Begin Loading qag file: " + m_MTReviewXMLFile, NetLog.TRACE_LEVEL.TRACE_L2, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)

            'Replace any <something>null</something> with <something></something>
            ReplaceXMLNullValues(m_MTReviewXMLFile)

            ' The schema is created first so every column exists and is typed as String before
            ' ReadXml fills it. This includes the bookmarkText sort key, which SaveGridXML does
            ' not write. By this point ReplaceXMLNullValues has already rewritten the file on
            ' disk.
            Dim dataSet As DataSet = CreateMTReviewDataTable(forLoad:=True)
            ReadXmlWithoutDtd(dataSet, m_MTReviewXMLFile)

            rowCollection = dataSet.Tables(GRIDDATA_TABLE).Rows

            'Pad bookmark number with zeros to format it for sorting.
            For Each dataRow In rowCollection
                ' Bookmark numbers are strings, so they are padded to a fixed width before
                ' sorting. For example, 9 becomes 0000009 and sorts before 0000010, where plain
                ' text would put 10 before 9. Numbers longer than seven digits are left as they
                ' are and no longer sort by value. Rows added later are padded to the same width,
                ' so loaded and new rows order the same way.
                dataRow.Item(GRIDDATA_BOOKMARKNUMBERTEXT_COLUMN) = dataRow.Item(GRIDDATA_BOOKMARKNUMBER_COLUMN).ToString.PadLeft(MTREVIEWGRID_BOOKMARKNUMBERTEXT_LENGTH, "0"c)
            Next

            'Clear the MT Review Grid before adding the data to it.
            m_IgnoreRowFocus = True

            ClearDataGrid()

            ' Loop through the QAGradingFile.xml file table and load it into the MT Grading grid.
            For Each dataRow In rowCollection
                ' m_IgnoreRowFocus, set above, keeps Rows.Add and the later current-cell changes
                ' from raising RowFocus for every loaded row. It is cleared at the end of this
                ' method, and in the catch when the load fails.
                Dim rowIndex As Integer = MTReviewGrid.Rows.Add()
                dataGridRow = MTReviewGrid.Rows.Item(rowIndex)

                dataGridRow.Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value = dataRow.Item(GRIDDATA_BOOKMARKNUMBER_COLUMN)
                dataGridRow.Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN).Value = dataRow.Item(GRIDDATA_MTREVIEWCODEDESCRIPTION_COLUMN)
                dataGridRow.Cells(MTREVIEWGRID_DEDUCTION_COLUMN).Value = dataRow.Item(GRIDDATA_DEDUCTION_COLUMN)
                dataGridRow.Cells(MTREVIEWGRID_REVIEWER_COLUMN).Value = dataRow.Item(GRIDDATA_REVIEWER_COLUMN)
                dataGridRow.Cells(MTREVIEWGRID_REVIEWEE_COLUMN).Value = dataRow.Item(GRIDDATA_REVIEWEE_COLUMN)
                dataGridRow.Cells(MTREVIEWGRID_COMMENT_COLUMN).Value = dataRow.Item(GRIDDATA_COMMENT_COLUMN)
                dataGridRow.Cells(MTREVIEWGRID_ORIGINALTEXT_COLUMN).Value = dataRow.Item(GRIDDATA_ORIGINALTEXT_COLUMN)
                dataGridRow.Cells(MTREVIEWGRID_CORRECTEDTEXT_COLUMN).Value = dataRow.Item(GRIDDATA_CORRECTEDTEXT_COLUMN)
                dataGridRow.Cells(MTREVIEWGRID_MTREVIEWCRITERIAID_COLUMN).Value = dataRow.Item(GRIDDATA_MTREVIEWCRITERIAID_COLUMN)
                dataGridRow.Cells(MTREVIEWGRID_SEVERITYDESCRIPTION_COLUMN).Value = dataRow.Item(GRIDDATA_SEVERITYDESCRIPTION_COLUMN)
                dataGridRow.Cells(MTREVIEWGRID_BOOKMARKROOT_COLUMN).Value = dataRow.Item(GRIDDATA_BOOKMARKROOT_COLUMN)
                dataGridRow.Cells(MTREVIEWGRID_UTTERANCEID_COLUMN).Value = dataRow.Item(GRIDDATA_UTTERANCEID_COLUMN)
                dataGridRow.Cells(MTREVIEWGRID_UTTERANCEVERSION_COLUMN).Value = dataRow.Item(GRIDDATA_UTTERANCEVERSION_COLUMN)
                dataGridRow.Cells(MTREVIEWGRID_BOOKMARKNUMBERTEXT_COLUMN).Value = dataRow.Item(GRIDDATA_BOOKMARKNUMBERTEXT_COLUMN)
            Next

            'Sort the MT Review grid ascending by the Bookmark Number column.
            MTReviewGrid.Sort(MTReviewGrid.Columns(MTREVIEWGRID_BOOKMARKNUMBERTEXT_COLUMN), System.ComponentModel.ListSortDirection.Ascending)
            If (MTReviewGrid.Rows.Count > 0) And Not ((MTReviewGrid.CurrentCell IsNot Nothing) AndAlso (MTReviewGrid.CurrentCell.RowIndex = 0)) Then
                MTReviewGrid.CurrentCell = MTReviewGrid.Rows(0).Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN)
            End If
            'Update the control because we have made a big change to it
            MTReviewGrid.Update()
            If (MTReviewGrid.Rows.Count > 0) Then
                MTReviewGrid.Rows(0).Cells(MTReviewDisplayColumnIndexes.MTReviewCodeDescription).Selected = True
            End If

            'Set the bookmark Id to last BookmarkNumber in the MTReview grid.
            If MTReviewGrid.NewRowIndex < 1 Then
                m_LastUsedRowID = 0
            Else
                ' After the ascending sort, the row just above the placeholder new row holds the
                ' highest bookmark number, so new rows continue from it. NewRowIndex is -1 when
                ' adding rows is off (RDR mode) and 0 when only the placeholder exists; both leave
                ' the counter at 0. CType converts the cell text, so a non-numeric bookmark throws
                ' and the load ends in the catch below.
                m_LastUsedRowID = CType(MTReviewGrid.Rows.Item(MTReviewGrid.NewRowIndex() - 1).Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value, Integer)
            End If

            'Bump the bookmark number in RDR correction mode so new bookmark numbers don't collide with the loaded ones.
            If m_Mode = MTMode.RDRCorrection Then
                ' Example: loaded bookmarks end at 12, so the counter becomes 62 and the first row
                ' added during the revision gets 63. m_FirstNewRowID is then set one past the
                ' counter, 63 here. WriteProtectOldRows uses it as the boundary between loaded
                ' rows and rows added during the revision.
                m_LastUsedRowID = m_LastUsedRowID + RDRCORRECTIONMODE_LASTROWIDOFFSET
            End If

            'Set the top of the loaded rows to avoid writeprotection collisions in RDR Correction Mode.
            m_FirstNewRowID = m_LastUsedRowID + 1
            ' Runs once the boundary is set, which RDR correction mode locks rows by.
            WriteProtectOldRows()

            'Update the accuracy display depending on the mode.
            If Not IsNothing(m_MTReviewCriteria) Then
                ' When the score is shown depends on the mode. In RDR and PLM modes a score
                ' appears only if rows of the current utterance version exist; otherwise -1 blanks
                ' it. In both modes events are restored only after the score is set, so the load
                ' itself raises no DocumentIsGraded.
                If m_Mode = MTMode.RDR Then
                    Dim unprocessedRDRScores As Boolean = False
                    For Each dataGridRow In MTReviewGrid.Rows
                        ' The placeholder row is excluded here. NewGradesAdded in the PLM branch
                        ' does not exclude it, but its empty version cell never matches, because
                        ' InitDisplay never leaves m_UtteranceVersion empty.
                        If Not dataGridRow.IsNewRow AndAlso dataGridRow.Cells(MTREVIEWGRID_UTTERANCEVERSION_COLUMN).Value = m_UtteranceVersion Then
                            unprocessedRDRScores = True
                            Exit For
                        End If
                    Next
                    If unprocessedRDRScores Then
                        UpdateAccuracyPerLine()
                    Else
                        AccuracyPerLine = -1
                    End If
                    EnableDocumentIsGradedEvent(eventStatus)
                ElseIf m_Mode = MTMode.PLM Then
                    If Not NewGradesAdded() Then
                        AccuracyPerLine = -1
                    Else
                        UpdateAccuracyPerLine()
                    End If
                    EnableDocumentIsGradedEvent(eventStatus)
                Else
                    ' In the remaining modes events are restored first, so this score update
                    ' raises DocumentIsGraded to the host. The exception is when a caller such as
                    ' ReviseGradingScore still holds its own suppression.
                    EnableDocumentIsGradedEvent(eventStatus)
                    UpdateAccuracyPerLine()
                End If
            Else
                ' Without loaded criteria no score is computed, and the label keeps whatever
                ' ClearDataGrid left.
                EnableDocumentIsGradedEvent(eventStatus)
            End If

            'Allow Rowfocus
            m_IgnoreRowFocus = False
            NetLog.GlobalTrace("InteropQAReview.v10MTReviewGridCtl.LoadGridXML", "Finished Loading qag file: " + m_MTReviewXMLFile, NetLog.TRACE_LEVEL.TRACE_L2, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)
        Catch ex As Exception
            EnableDocumentIsGradedEvent(eventStatus)
            m_IgnoreRowFocus = False
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.LoadGridXML", NetLog.ErrorMessage(ex), NetLog.ERROR_SEVERITY_TYPE.CRITICAL, True)
        End Try

    End Sub

    Public Sub WriteProtectOldRows()
        'Disables old codes so that only current rows can be modified.
        Dim dataRow As DataGridViewRow

        Try
            'Loops through the grid to find existing rows and tag them ReadOnly.
            For Each dataRow In MTReviewGrid.Rows
                ' In RDR correction mode rows are split by bookmark number, not by utterance
                ' version. A row is locked when it has a bookmark below m_FirstNewRowID. The
                ' placeholder row and rows whose bookmark is DBNull or Nothing stay editable. The
                ' >= compares the cell text with an Integer through late binding, so the test is
                ' numeric, not textual. Cells are only ever made read only here, never cleared, so
                ' a locked row stays locked until the rows are cleared and reloaded.
                If m_Mode = MTMode.RDRCorrection Then
                    'New rows and rows added in this session stay editable.
                    If Not ((TypeOf dataRow.Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value Is DBNull OrElse dataRow.Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value Is Nothing) _
                            OrElse dataRow.Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value >= m_FirstNewRowID) Then
                        dataRow.Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN).Style.BackColor = Color.LightGray
                        dataRow.Cells(MTREVIEWGRID_COMMENT_COLUMN).Style.BackColor = Color.LightGray
                        'NOTE:  If problems arise in the system using the readonly property they are easily resolved by using custom event handlers that 
                        'catch beginedit() messages instead.
                        dataRow.Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN).ReadOnly = True
                        dataRow.Cells(MTREVIEWGRID_COMMENT_COLUMN).ReadOnly = True
                    End If
                Else
                    If Not dataRow.IsNewRow AndAlso dataRow.Cells(MTREVIEWGRID_UTTERANCEVERSION_COLUMN).Value <> m_UtteranceVersion Then
                        If m_Mode = MTMode.RDR Then
                            dataRow.Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN).Style.BackColor = MTReviewGrid.DefaultCellStyle.BackColor
                            dataRow.Cells(MTREVIEWGRID_COMMENT_COLUMN).Style.BackColor = MTReviewGrid.DefaultCellStyle.BackColor
                        Else
                            dataRow.Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN).Style.BackColor = Color.LightGray
                            dataRow.Cells(MTREVIEWGRID_COMMENT_COLUMN).Style.BackColor = Color.LightGray
                        End If
                        dataRow.Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN).ReadOnly = True
                        dataRow.Cells(MTREVIEWGRID_COMMENT_COLUMN).ReadOnly = True
                    End If
                End If
            Next
        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.WriteProtectOldRows", NetLog.ErrorMessage(ex), NetLog.ERROR_SEVERITY_TYPE.CRITICAL, True)
        End Try

    End Sub

    Private Sub ReplaceXMLNullValues(ByVal filename As String)
        'XML by default does not preserve 'null'/Nothing values.  This converts ">null<" back to the
        '<something></something> representation used in the XML file for empty strings.
        Dim fileContents As String
        Try
            fileContents = My.Computer.FileSystem.ReadAllText(filename)
            ' The replacement is textual. Any element whose entire content is the word null
            ' becomes empty, including a comment that was typed as null. Elements written in the
            ' self-closing form are untouched.
            fileContents = Replace(fileContents, ">null<", "><")
            ' The file is overwritten in place before it is read, in UTF-8 like SaveGridXML. If
            ' reading or writing fails, the error is logged and LoadGridXML reads the file as it
            ' was.
            My.Computer.FileSystem.WriteAllText(filename, fileContents, False, New System.Text.UTF8Encoding(False))

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.ReplaceXMLNullValues", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
        End Try

    End Sub

    ''' <summary>
    ''' Precondition: InitCriteria has loaded a Row table; otherwise the Select below throws and
    ''' only a log entry results. The description must match exactly one criteria row.
    ''' </summary>
    Public Sub AddGridRowFromComboboxSelection(ByVal mtReviewCodeDescription As String, ByVal originalText As String, ByVal correctedText As String, ByVal comments As String)
        'Adds a grid row for a review code selected by the user, and asks the host to create its bookmark.
        Dim ignoreRowFocusStatus As Boolean
        Dim dataRows() As DataRow
        Dim bookmarkName As String
        Dim bookmarkText As String

        Try
            NetLog.GlobalTrace("InteropQAReview.v10MTReviewGridCtl.AddGridRowFromComboboxSelection", "Entering Sub", NetLog.TRACE_LEVEL.TRACE_L2, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)

            'Save the current status of ignoreRowFocus and end the edit on the current cell in the MT Review Grid.
            ignoreRowFocusStatus = m_IgnoreRowFocus
            ' RowFocus is held off during EndEdit, which commits the current cell, and the
            ' previous state is put back right after.
            m_IgnoreRowFocus = True

            EndEdit()

            m_IgnoreRowFocus = ignoreRowFocusStatus

            'Select the grading criteria row matching the selected description.
            dataRows = m_MTReviewCriteria.Tables.Item(MTREVIEWCRITERIA_TABLE).Select("errorDescription = '" & Replace(mtReviewCodeDescription, "'", "''") & "'")

            'Verify that exactly one row was found.  If not, the criteria data was damaged.
            If dataRows.Length <> 1 Then
                ' Both no match and duplicate descriptions in the criteria file end here. With
                ' duplicates, that code can never be added.
                NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.AddGridRowFromComboboxSelection", "Mismatch between grading criteria and dataset.", NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
                Exit Sub
            End If

            Dim dataRow As DataRow = dataRows(0)

            ' RowFocus stays off through the row add, the CreateBookmark request and the move to
            ' the new row. At the end it is cleared, not restored to the saved value.
            m_IgnoreRowFocus = True
            ' Incremented before the row is added. This number becomes the new row's bookmark
            ' number, sort key and bookmark name suffix.
            m_LastUsedRowID = m_LastUsedRowID + 1 'When adding a new row increment the BookmarkNumber ID.
            Dim rowIndex As Integer = MTReviewGrid.Rows.Add()
            Dim dataGridRow As DataGridViewRow
            dataGridRow = MTReviewGrid.Rows.Item(rowIndex)

            'Fill the new Grid Row.
            dataGridRow.Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value = m_LastUsedRowID.ToString
            dataGridRow.Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN).Value = dataRow.Item(MTREVIEWCRITERIA_MTREVIEWCODEDESCRIPTION_COLUMN)
            dataGridRow.Cells(MTREVIEWGRID_DEDUCTION_COLUMN).Value = dataRow.Item(MTREVIEWCRITERIA_DEDUCTION_COLUMN)
            dataGridRow.Cells(MTREVIEWGRID_REVIEWER_COLUMN).Value = m_Reviewer
            dataGridRow.Cells(MTREVIEWGRID_REVIEWEE_COLUMN).Value = m_Reviewee
            dataGridRow.Cells(MTREVIEWGRID_COMMENT_COLUMN).Value = comments
            dataGridRow.Cells(MTREVIEWGRID_ORIGINALTEXT_COLUMN).Value = originalText
            dataGridRow.Cells(MTREVIEWGRID_CORRECTEDTEXT_COLUMN).Value = correctedText
            dataGridRow.Cells(MTREVIEWGRID_MTREVIEWCRITERIAID_COLUMN).Value = dataRow.Item(MTREVIEWCRITERIA_MTREVIEWCODECRITERIAID_COLUMN)
            dataGridRow.Cells(MTREVIEWGRID_SEVERITYDESCRIPTION_COLUMN).Value = dataRow.Item(MTREVIEWCRITERIA_SEVERITYDESCRIPTION_COLUMN)
            dataGridRow.Cells(MTREVIEWGRID_BOOKMARKROOT_COLUMN).Value = BKMKPREFIX
            dataGridRow.Cells(MTREVIEWGRID_UTTERANCEID_COLUMN).Value = MTREVIEWGRID_UTTERANCEID_COLUMN_DEFAULT
            dataGridRow.Cells(MTREVIEWGRID_UTTERANCEVERSION_COLUMN).Value = m_UtteranceVersion
            ' Example: bookmark 7 gets the sort key 0000007.
            dataGridRow.Cells(MTREVIEWGRID_BOOKMARKNUMBERTEXT_COLUMN).Value = m_LastUsedRowID.ToString().PadLeft(MTREVIEWGRID_BOOKMARKNUMBERTEXT_LENGTH, "0"c)
            ' During a score revision the caller's comments are replaced with the fixed revision
            ' note.
            If m_Mode = MTMode.RDRCorrection Then
                dataGridRow.Cells(MTREVIEWGRID_COMMENT_COLUMN).Value = ADDED_DURING_RDR_CORRECTION
            End If

            ' Re-applied after each add; in RDR correction mode this call locks the loaded rows
            ' below m_FirstNewRowID.
            WriteProtectOldRows()
            'Update the control because We have made a substantial change to the data
            MTReviewGrid.Update()

            ' Recomputing the score raises DocumentIsGraded before CreateBookmark is raised below.
            UpdateAccuracyPerLine()

            ' Example: bookmark 7 with a deduction of 2 gives "7 - <description> (2)";
            ' UpdateBookmark uses the same format.
            bookmarkText = m_LastUsedRowID.ToString & " - " & mtReviewCodeDescription & " (" & dataRow.Item(MTREVIEWCRITERIA_DEDUCTION_COLUMN) & ")"

            bookmarkName = BKMKPREFIX & m_LastUsedRowID.ToString

            'Ask the host to create the bookmark for the MT Review Code selection.
            RaiseEvent CreateBookmark(bookmarkName, bookmarkText, correctedText)

            'Move to the review code cell of the new row.
            MTReviewGrid.CurrentCell = MTReviewGrid.Rows(rowIndex).Cells(MTReviewDisplayColumnIndexes.MTReviewCodeDescription)

            m_IgnoreRowFocus = False
            dataRow = Nothing
        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.AddGridRowFromComboboxSelection", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, True)
        End Try

    End Sub

    Public Sub SelectEmptyRow()
        'Selects the new row, it is the last one in the grid
        Try
            If MTReviewGrid.NewRowIndex <> -1 Then
                MTReviewGrid.CurrentCell = MTReviewGrid.Rows(MTReviewGrid.NewRowIndex).Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN)
            End If

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.SelectEmptyRow", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
        End Try

    End Sub

    Public Sub SelectLatestComment()
        'Selects the latest comment of the current utterance
        Try
            If MTReviewGrid.NewRowIndex <> -1 Then
                ' When the placeholder is row 0 there are no coded rows, so its own comment cell
                ' is chosen. CellBeginEdit refuses to edit it until a code is selected.
                If MTReviewGrid.NewRowIndex = 0 Then
                    MTReviewGrid.CurrentCell = MTReviewGrid.Rows(0).Cells(MTREVIEWGRID_COMMENT_COLUMN)
                Else
                    MTReviewGrid.CurrentCell = MTReviewGrid.Rows(MTReviewGrid.NewRowIndex - 1).Cells(MTREVIEWGRID_COMMENT_COLUMN)
                End If
            End If

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.SelectLatestComment", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
        End Try

    End Sub

    Public Sub MoveFromBookMarkCell()
        'Moves the current cell off the bookmark number column
        Try
            If m_Mode <> MTMode.RDR Then 'In RDR mode the user may scroll freely over the grid
                'Make sure the current cell is never the bookmark number
                If MTReviewGrid.CurrentCell IsNot Nothing Then
                    If MTReviewGrid.CurrentCell.ColumnIndex = MTReviewDisplayColumnIndexes.BookmarkNumber Then
                        MTReviewGrid.CurrentCell = MTReviewGrid.CurrentRow.Cells(MTReviewDisplayColumnIndexes.MTReviewCodeDescription)
                        MTReviewGrid.CurrentCell.Selected = True
                    End If
                End If
            End If

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.MoveFromBookMarkCell", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
        End Try

    End Sub

    Public Function AllowRDRCorrection() As Boolean
        'Returns true if the score may be revised.
        If m_AllowScoreRevision Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Suppression nests. Each caller keeps the returned previous state and passes it back to
    ''' EnableDocumentIsGradedEvent. Passing a literal False instead would end an outer caller's
    ''' suppression early. For example, ReviseGradingScore holds suppression across LoadGridXML,
    ''' which disables and restores in turn.
    ''' </summary>
    Public Function DisableDocumentIsGradedEvent() As Boolean
        'Disable the DocumentIsGraded() Event Firing.
        Try
            'Save the current state of the DocumentIsGradedEvent, disable the event, return saved  DocumentIsGradedEvent state
            Dim returnValue As Boolean = m_suppressDocumentIsGradedEvent
            m_suppressDocumentIsGradedEvent = True
            Return returnValue

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.DisableDocumentIsGradedEvent", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, True)
        End Try

    End Function

    ''' <summary>
    ''' Restores the flag rather than clearing it. Pass the value returned by the matching
    ''' DisableDocumentIsGradedEvent call.
    ''' </summary>
    Public Sub EnableDocumentIsGradedEvent(ByVal savedValue As Boolean)
        'Enable the DocumentIsGraded() Event Firing.
        Try
            'Set the state of the DocumentIsGradedEvent to the passed in  DocumentIsGradedEvent state
            m_suppressDocumentIsGradedEvent = savedValue

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.EnableDocumentIsGradedEvent", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, True)
        End Try

    End Sub

    ''' <summary>
    ''' Declared without a return type, so it returns Object, and COM clients receive a Variant
    ''' holding a Boolean.
    ''' </summary>
    Public Function InRDRCorrectionMode()
        'Allows the control container to query the status
        If m_Mode = MTMode.RDRCorrection Then
            Return True
        End If

        Return False

    End Function

    Public Sub ReviseGradingScore()
        'Switches the control to RDR correction mode, reloads the grades and notifies the container.
        Try
            ' Control.Visible reports False while any parent is hidden, so this proceeds only
            ' while the control is displayed and the button is shown. Hiding the button first
            ' makes a second call do nothing.
            If btnReviseScore.Visible Then
                btnReviseScore.Visible = False
                ' The mode and reviewer are set before the reload for three reasons.
                ' SetupMTReviewGrid builds editable columns, LoadGridXML applies the bookmark
                ' offset, and rows added during the revision are attributed to the user passed to
                ' Init.
                m_Mode = MTMode.RDRCorrection
                m_Reviewer = m_LoggedInUser  'The logged in user is the one revising the score
                ' DocumentIsGraded stays suppressed through the clear, the reload and the
                ' recompute. The host is then told of the revision through ReviseScore.
                Dim eventStatus As Boolean = DisableDocumentIsGradedEvent()
                ClearDataGrid()
                SetupMTReviewGrid()
                'Refresh underlying xml gradings.
                LoadGridXML()
                UpdateAccuracyPerLine()
                EnableDocumentIsGradedEvent(eventStatus)
                RaiseEvent ReviseScore()
            End If

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.ReviseGradingScore", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, True)
        End Try
    End Sub

    Public Sub RemoveNewMTRCEntriesFromGridAndDoc()
        'This is called before saving a file or by the PLM to remove unsaved changes to the QA file
        'CONSTRAINT:  m_UtteranceVersion must be set properly for the current user and utterance - The codes that share this utteranceVersion are removed
        Dim deletedRows As Collection
        Dim dataRow As DataGridViewRow
        Dim bookmarkNumber As String
        Dim bookmarkRoot As String

        Try
            ' Rows are collected first and removed afterwards, because removing rows while
            ' enumerating Rows would invalidate the enumeration. DeleteBookmark is raised for
            ' every matching row before any row is removed.
            deletedRows = New Collection

            'Loop through the rows and collect all the rows that belong to this new UtteranceVersion
            For Each dataRow In MTReviewGrid.Rows()
                ' The placeholder row has no bookmark and is skipped.
                If Not dataRow.Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN) Is Nothing _
                     AndAlso Not String.IsNullOrEmpty(CStr(dataRow.Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value)) _
                     AndAlso dataRow.Cells(MTREVIEWGRID_UTTERANCEVERSION_COLUMN).Value = m_UtteranceVersion Then
                    'Collect MT review rows to delete.                    
                    bookmarkNumber = CStr(dataRow.Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value)
                    bookmarkRoot = CStr(dataRow.Cells(MTREVIEWGRID_BOOKMARKROOT_COLUMN).Value)
                    If bookmarkNumber.Length > 0 Then
                        RaiseEvent DeleteBookmark(bookmarkRoot + bookmarkNumber)
                    End If

                    deletedRows.Add(dataRow)
                End If
            Next
            'Remove all the reviewer rows for a new uttrance version.
            'This loop has to occur outside the For loop so that it doesn't "break" the loop it was called from.
            For Each dataRow In deletedRows
                MTReviewGrid.Rows.Remove(dataRow)
            Next

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.RemoveNewMTRCEntriesFromGridAndDoc", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, True)
        End Try

    End Sub

    Public Sub DisableNewModificationsToMTRCGrid()
        'Called by the PLM to disable adding and deleting rows in the grid.

        Try
            ' Turning off adding removes the placeholder row, so NewRowIndex becomes -1 and
            ' SelectEmptyRow and SelectLatestComment do nothing. Cells that are already editable
            ' stay editable.
            MTReviewGrid.AllowUserToAddRows = False
            MTReviewGrid.AllowUserToDeleteRows = False
            MTReviewGrid.Refresh()
        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.DisableNewModificationsToMTRCGrid", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, True)
        End Try

    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        'Handles Tab and Arrow Key navigation between the grid cells, the autocomplete combobox keys and row deletion.
        Const DELETE_ERROR_MSG As String = "You can only delete one row at a time."
        Const DELETE_ERROR_MODES_MSG As String = "You cannot delete previously assigned grades."
        Const DELETE_CONFIRM_MSG As String = "The selected grade will be deleted.  Do you wish to continue?"

        Dim bookmarkNumber As String        'Store bookmark number of the code deleted from the Grid.
        Dim bookmarkRoot As String          'Store bookmark root of the code deleted from the Grid.
        Dim keyMessage As Keys


        Try
            ' Every branch below reads CurrentCell, so one is forced first. With no rows at all,
            ' indexing row 0 throws, and the catch returns the default False so the key goes on
            ' unhandled.
            If MTReviewGrid.CurrentCell Is Nothing Then
                MTReviewGrid.CurrentCell = MTReviewGrid.Rows(0).Cells(MTReviewDisplayColumnIndexes.BookmarkNumber)
            End If
            If m_Mode = MTMode.RDR Then
                ' WParam carries the virtual key code without modifier bits, so Shift is read
                ' separately from Control.ModifierKeys. Only Shift alone reverses Tab; Shift
                ' together with Ctrl or Alt moves forward.
                keyMessage = CType(msg.WParam.ToInt32(), Keys)
                If keyMessage = Keys.Tab Or keyMessage = Keys.Left Or keyMessage = Keys.Right Then
                    'Do the shift left or shift tab operation
                    If (Control.ModifierKeys = Keys.Shift And keyMessage = Keys.Tab) Or keyMessage = Keys.Left Then
                        ' In RDR mode movement walks every visible column in turn, wrapping from
                        ' row to row.
                        MTReviewGrid.CurrentCell = MTReviewGrid_GetCellLeft(False)
                    Else
                        MTReviewGrid.CurrentCell = MTReviewGrid_GetCellRight(False)
                    End If
                    'Consume message.
                    Return True
                End If
            Else
                'For typical cases there are complex keyboard maneuvering handlers
                keyMessage = CType(msg.WParam.ToInt32(), Keys)
                If keyMessage = Keys.Tab Or keyMessage = Keys.Left Or keyMessage = Keys.Right Then
                    ' While a cell is being edited, Tab and the arrows first commit the typed
                    ' code. In a comment cell they are returned unprocessed so the comment editor
                    ' receives them.
                    If MTReviewGrid.IsCurrentCellInEditMode Then
                        'The user initiated action takes precidence in this case
                        If MTReviewGrid.CurrentCell.ColumnIndex = MTReviewDisplayColumnIndexes.MTReviewCodeDescription Then
                            UpdateAutoCompleteComboBoxCell(RevertBack:=False)
                        ElseIf MTReviewGrid.CurrentCell.ColumnIndex = MTReviewDisplayColumnIndexes.Comment Then
                            'Let the comment cell handle the key itself.
                            Return False
                        End If
                    End If
                    'Don't react to selection changes while moving to the new cell
                    m_IgnoreSelectionChanged = True
                    'Do the shift left or shift tab operation
                    If (Control.ModifierKeys = Keys.Shift And keyMessage = Keys.Tab) Or keyMessage = Keys.Left Then
                        ' Outside RDR mode only the code and comment cells are visited.
                        ' SelectionChanged is ignored during the assignment so
                        ' MoveFromBookMarkCell does not redirect the cell mid-move.
                        MTReviewGrid.CurrentCell = MTReviewGrid_GetCellLeft(True)
                    Else
                        MTReviewGrid.CurrentCell = MTReviewGrid_GetCellRight(True)
                    End If
                    m_IgnoreSelectionChanged = False
                    'Consume message.
                    Return True
                End If
                ' Escape and Enter in the code combo are handled here but not consumed. The method
                ' still returns False at the end, so the grid processes them too.
                If MTReviewGrid.IsCurrentCellInEditMode And MTReviewGrid.CurrentCell.ColumnIndex = MTReviewDisplayColumnIndexes.MTReviewCodeDescription Then
                    'Special Keyboard Handlers  
                    If keyMessage = Keys.Escape Then
                        'trigger the last selected index to override the current value.
                        UpdateAutoCompleteComboBoxCell(RevertBack:=True)
                    ElseIf keyMessage = Keys.Enter Then
                        'set the new value as soon as enter is hit
                        UpdateAutoCompleteComboBoxCell(RevertBack:=False)
                    End If
                    'if backspace and content is empty or 1 character long or all text is just selected text
                    Dim codeCombo As ComboBox
                    codeCombo = m_AutoCompleteCombo
                    ' When Backspace or Delete is about to empty the combo text (one character
                    ' left, or all text selected), the list is dropped open so every code is
                    ' offered again.
                    If ((Me.ActiveControl.ToString = codeCombo.ToString) And _
                        (keyMessage = Keys.Back) And _
                        ((codeCombo.Text.Length <= 1) Or _
                        (codeCombo.Text.Length = codeCombo.SelectedText.Length))) _
                        Or ((codeCombo.Text.Length = codeCombo.SelectedText.Length) _
                        And (keyMessage = Keys.Delete)) Then
                        codeCombo.DroppedDown = True
                    End If
                    codeCombo = Nothing
                ElseIf keyMessage = Keys.Delete Then
                    ' Only one row may be deleted at a time, so the host receives exactly one
                    ' DeleteBookmark.
                    If MTReviewGrid.SelectedRows.Count > 1 Then
                        MsgBox(DELETE_ERROR_MSG, MsgBoxStyle.OkOnly, "EditScript MT")
                        'Consume message.
                        Return True
                    End If
                    ' Rows whose bookmark cell is DBNull skip these checks, and the key goes on to
                    ' the grid without confirmation. Rows of earlier utterance versions cannot be
                    ' deleted.
                    If Not TypeOf (MTReviewGrid.SelectedRows.Item(0).Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value) Is DBNull Then
                        'Only delete the grades of the current utterance version
                        If MTReviewGrid.SelectedRows.Item(0).Cells(MTREVIEWGRID_UTTERANCEVERSION_COLUMN).Value = m_UtteranceVersion Then
                            If MsgBox(DELETE_CONFIRM_MSG, MsgBoxStyle.YesNo, "EditScript MT") = MsgBoxResult.Yes Then
                                bookmarkNumber = CStr(MTReviewGrid.SelectedRows.Item(0).Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value)
                                'Only delete the bookmark object for a deleted MT Review code.
                                bookmarkRoot = CStr(MTReviewGrid.SelectedRows.Item(0).Cells(MTREVIEWGRID_BOOKMARKROOT_COLUMN).Value)
                                If bookmarkNumber.Length > 0 Then
                                    ' The bookmark is removed from the document before the grid
                                    ' deletes the row. The grid's deletion then raises
                                    ' RowsRemoved, which re-locks rows and recomputes the score.
                                    RaiseEvent DeleteBookmark(bookmarkRoot + bookmarkNumber)
                                End If

                                'Let the grid delete the row.
                                Return False
                            Else
                                'Consume message so the grid doesn't delete the row.
                                Return True
                            End If
                        Else
                            MsgBox(DELETE_ERROR_MODES_MSG, MsgBoxStyle.OkOnly, "EditScript MT")
                            'Consume message.
                            Return True
                        End If
                    End If
                End If
            End If
            'Message was not consumed return and let ProcessKeyMsg handle the message normally.
            Return False

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.ProcessCmdKey", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
        End Try
    End Function

#End Region

#Region "MTReview Grid Events Handlers and Support Routines"

    Private Sub MTReviewGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles MTReviewGrid.CellBeginEdit

        'Prevents editing a comment before a review code has been selected.

        Try

            If m_Mode = MTMode.RDR Then
                'The RDR columns are read only, so there is nothing to check.
            Else 'all other modes
                Select Case e.ColumnIndex
                    Case MTReviewDisplayColumnIndexes.Comment
                        ' Cells.Item(1) is the code column by position. The message appears on
                        ' every attempt, including on the placeholder row.
                        If (TypeOf (MTReviewGrid.CurrentRow.Cells.Item(1).Value) Is DBNull) OrElse (MTReviewGrid.CurrentRow.Cells.Item(1).Value = String.Empty) Then
                            'Cancel the edit of a comment without a selected review code.
                            e.Cancel = True
                            MsgBox("You must select a grading criterion before you can enter a comment.", MsgBoxStyle.OkOnly, "EditScript MT")
                        End If
                End Select

            End If

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_CellBeginEdit", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
        End Try

    End Sub

    Private Sub MTReviewGrid_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles MTReviewGrid.EditingControlShowing

        'Adds Autocomplete functionality to the GridComboBox.  When a user types a letter the drop down list previews the first item 
        'that starts with that letter.  When a user types a second letter it previews the first item that starts with both letters.
        Try
            'The Combobox cell must be in edit mode to set the EditingControlShowing to the autocomplete combobox.
            If TypeOf e.Control Is ComboBox Then
                ' The grid reuses its editing control across cells, so the WithEvents field is
                ' reassigned each time and the KeyDown handler follows it. Empty cells get a
                ' cleared combo so text from a previous cell is not offered.
                m_AutoCompleteCombo = CType(e.Control, ComboBox)

                m_AutoCompleteCombo.DropDownStyle = ComboBoxStyle.DropDown
                m_AutoCompleteCombo.AutoCompleteMode = AutoCompleteMode.SuggestAppend
                m_AutoCompleteCombo.AutoCompleteSource = AutoCompleteSource.ListItems

                If (TypeOf MTReviewGrid.CurrentCell.Value Is DBNull) OrElse (MTReviewGrid.CurrentCell.Value = String.Empty) Then
                    m_AutoCompleteCombo.Text = String.Empty
                    m_AutoCompleteCombo.SelectedIndex = -1
                End If
            End If

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_EditingControlShowing", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, True)
        End Try

    End Sub

    Private Sub MTReviewGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles MTReviewGrid.CellEndEdit

        'Handles the CellEndEdit Event on the MTReviewGrid Control.  Triggers an update of the Combobox selection if applicable.
        Try

            If e.ColumnIndex = MTReviewDisplayColumnIndexes.MTReviewCodeDescription Then
                'Update the datagridview combobox cell with the new value.
                UpdateAutoCompleteComboBoxCell(RevertBack:=False)
            End If

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_CellEndEdit", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
        End Try

    End Sub

    Private Function MTReviewGrid_GetCellLeft(ByVal isEditable As Boolean) As DataGridViewCell
        'Processes a Shift Tab or Left Arrow keypress
        Try
            If isEditable Then
                ' Editable navigation cycles between the code and comment cells only. From the
                ' code cell of the top row it wraps to the comment cell of the last row, which is
                ' the placeholder new row when adding is allowed.
                Select Case MTReviewGrid.CurrentCell.ColumnIndex
                    Case MTReviewDisplayColumnIndexes.BookmarkNumber, MTReviewDisplayColumnIndexes.MTReviewCodeDescription
                        'Try the comment cell one row up
                        If MTReviewGrid.CurrentCell.RowIndex - 1 >= 0 Then
                            Return MTReviewGrid.Rows(MTReviewGrid.CurrentCell.RowIndex - 1).Cells(MTREVIEWGRID_COMMENT_COLUMN)
                        Else
                            'If already on the top row then go to the comment cell of the last row
                            Return MTReviewGrid.Rows(MTReviewGrid.Rows.Count - 1).Cells(MTREVIEWGRID_COMMENT_COLUMN)
                        End If
                    Case MTReviewDisplayColumnIndexes.Deduction, MTReviewDisplayColumnIndexes.Reviewer, MTReviewDisplayColumnIndexes.Reviewee, MTReviewDisplayColumnIndexes.Comment
                        Return MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN)
                    ' Any other column is hidden. The message is shown and the current cell is
                    ' returned, so focus does not move.
                    Case Else
                        MsgBox("MT Review Grid Selection error, an invisible cell was selected!", MsgBoxStyle.OkOnly, "EditScript MT")
                End Select
            Else
                Select Case MTReviewGrid.CurrentCell.ColumnIndex
                    Case MTReviewDisplayColumnIndexes.BookmarkNumber
                        'Try the comment cell one row up
                        If MTReviewGrid.CurrentCell.RowIndex - 1 >= 0 Then
                            Return MTReviewGrid.Rows(MTReviewGrid.CurrentCell.RowIndex - 1).Cells(MTREVIEWGRID_COMMENT_COLUMN)
                        Else
                            'If already on the top row then go to the comment cell of the last row
                            Return MTReviewGrid.Rows(MTReviewGrid.Rows.Count - 1).Cells(MTREVIEWGRID_COMMENT_COLUMN)
                        End If
                    Case MTReviewDisplayColumnIndexes.MTReviewCodeDescription
                        Return MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN)
                    Case MTReviewDisplayColumnIndexes.Deduction
                        Return MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN)
                    Case MTReviewDisplayColumnIndexes.Reviewer
                        Return MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_DEDUCTION_COLUMN)
                    Case MTReviewDisplayColumnIndexes.Reviewee
                        Return MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_REVIEWER_COLUMN)
                    Case MTReviewDisplayColumnIndexes.Comment
                        Return MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_REVIEWEE_COLUMN)
                    ' originalText and correctedText are hidden and map to themselves, so
                    ' navigation from them stays put.
                    Case MTReviewDisplayColumnIndexes.originalText
                        Return MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_ORIGINALTEXT_COLUMN)
                    Case MTReviewDisplayColumnIndexes.correctedText
                        Return MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_CORRECTEDTEXT_COLUMN)
                    Case Else
                        MsgBox("MT Review Grid Selection error, an invisible cell was selected!", MsgBoxStyle.OkOnly, "EditScript MT")
                End Select
            End If

            Return MTReviewGrid.CurrentCell

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_GetCellLeft", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
            Return MTReviewGrid.CurrentCell
        End Try

    End Function

    Private Function MTReviewGrid_GetCellRight(ByVal isEditable As Boolean) As DataGridViewCell
        'Processes a Tab or Right Arrow keypress
        Try
            If isEditable Then
                Select Case MTReviewGrid.CurrentCell.ColumnIndex
                    Case MTReviewDisplayColumnIndexes.BookmarkNumber
                        Return MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN)
                    ' Deduction, Reviewer and Reviewee are read only outside RDR mode, so Tab from
                    ' them goes straight to the comment.
                    Case MTReviewDisplayColumnIndexes.MTReviewCodeDescription, MTReviewDisplayColumnIndexes.Deduction, MTReviewDisplayColumnIndexes.Reviewer, MTReviewDisplayColumnIndexes.Reviewee
                        Return MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_COMMENT_COLUMN)
                    Case MTReviewDisplayColumnIndexes.Comment
                        'Try the review code cell one row down
                        If MTReviewGrid.CurrentCell.RowIndex + 1 < MTReviewGrid.Rows.Count Then
                            Return MTReviewGrid.Rows(MTReviewGrid.CurrentCell.RowIndex + 1).Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN)
                        Else
                            'If already on the last row then go to the review code cell of the top row
                            Return MTReviewGrid.Rows(0).Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN)
                        End If
                    Case Else
                        MsgBox("MT Review Grid Selection error, an invisible cell was selected!", MsgBoxStyle.OkOnly, "EditScript MT")
                End Select
            Else
                Select Case MTReviewGrid.CurrentCell.ColumnIndex
                    Case MTReviewDisplayColumnIndexes.BookmarkNumber
                        Return MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN)
                    Case MTReviewDisplayColumnIndexes.MTReviewCodeDescription
                        Return MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_DEDUCTION_COLUMN)
                    Case MTReviewDisplayColumnIndexes.Deduction
                        Return MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_REVIEWER_COLUMN)
                    Case MTReviewDisplayColumnIndexes.Reviewer
                        Return MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_REVIEWEE_COLUMN)
                    Case MTReviewDisplayColumnIndexes.Reviewee
                        Return MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_COMMENT_COLUMN)
                    Case MTReviewDisplayColumnIndexes.originalText
                        Return MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_ORIGINALTEXT_COLUMN)
                    Case MTReviewDisplayColumnIndexes.correctedText
                        Return MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_CORRECTEDTEXT_COLUMN)
                    Case MTReviewDisplayColumnIndexes.Comment
                        'Try the bookmark cell one row down
                        If MTReviewGrid.CurrentCell.RowIndex + 1 < MTReviewGrid.Rows.Count Then
                            Return MTReviewGrid.Rows(MTReviewGrid.CurrentCell.RowIndex + 1).Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN)
                        Else
                            'If already on the last row then go to the bookmark cell of the top row
                            Return MTReviewGrid.Rows(0).Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN)
                        End If
                    Case Else
                        MsgBox("MT Review Grid Selection error, an invisible cell was selected!", MsgBoxStyle.OkOnly, "EditScript MT")
                End Select
            End If

            Return MTReviewGrid.CurrentCell

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_GetCellRight", NetLog.ErrorMessage(ex), NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
            Return MTReviewGrid.CurrentCell
        End Try

    End Function

    Private Sub MTReviewGrid_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles MTReviewGrid.RowEnter
        'Raises the RowFocus event whenever the user moves to a new row
        Dim bookmarkName As String

        Try
            NetLog.GlobalTrace("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_RowEnter", "Entering sub.", NetLog.TRACE_LEVEL.TRACE_L2, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)
            ' RowEnter fires only when a different row becomes current. m_IgnoreRowFocus holds it
            ' off during loads and programmatic adds.
            If Not m_IgnoreRowFocus Then
                If Not TypeOf (MTReviewGrid.Rows.Item(e.RowIndex).Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value) Is DBNull AndAlso Not MTReviewGrid.Rows.Item(e.RowIndex).Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value Is Nothing Then
                    ' Root followed by number, matching the names given to the host in
                    ' CreateBookmark.
                    bookmarkName = CStr(MTReviewGrid.Rows.Item(e.RowIndex).Cells(MTREVIEWGRID_BOOKMARKROOT_COLUMN).Value & MTReviewGrid.Rows.Item(e.RowIndex).Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value)

                    'Raise the RowFocus event with the bookmarkName associated with the current row.
                    NetLog.GlobalTrace("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_RowEnter", "RaiseEvent RowFocus.  bookmarkName = " & bookmarkName, NetLog.TRACE_LEVEL.TRACE_L2, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)
                    RaiseEvent RowFocus(bookmarkName)
                Else
                    'A row without a bookmark raises RowFocus with "Nothing".
                    NetLog.GlobalTrace("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_RowEnter", "RaiseEvent RowFocus.  bookmarkName = Nothing", NetLog.TRACE_LEVEL.TRACE_L2, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)
                    RaiseEvent RowFocus("Nothing")
                End If
            End If

            NetLog.GlobalTrace("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_RowEnter", "Exiting sub.", NetLog.TRACE_LEVEL.TRACE_L2, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)
        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_RowEnter", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
        End Try

    End Sub

    Private Sub MTReviewGrid_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MTReviewGrid.GotFocus
        Try
            NetLog.GlobalTrace("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_GotFocus", "Entering sub.", NetLog.TRACE_LEVEL.TRACE_L2, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)

            If MTReviewGrid.SelectedRows.Count = 0 Then
                'Move the current cell off the bookmark number column.
                MoveFromBookMarkCell()
            End If
            NetLog.GlobalTrace("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_GotFocus", "RaiseEvent ReceivedFocus.", NetLog.TRACE_LEVEL.TRACE_L2, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)
            RaiseEvent ReceivedFocus()

            NetLog.GlobalTrace("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_GotFocus", "Exiting sub.", NetLog.TRACE_LEVEL.TRACE_L2, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)
        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_GotFocus", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
        End Try

    End Sub

    Private Sub MTReviewGrid_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MTReviewGrid.LostFocus
        Try
            NetLog.GlobalTrace("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_LostFocus", "Calling sub.", NetLog.TRACE_LEVEL.TRACE_L2, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_LostFocus", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
        End Try

    End Sub

    Private Sub MTReviewGrid_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles MTReviewGrid.CellClick
        'Handled only in RDR mode:
        'Raises the RowFocus event so the container application jumps to the bookmark of the clicked row.
        Dim bookmarkName As String

        Try
            'Raise the RowFocus event only for the RDR mode.
            If m_Mode = MTMode.RDR Then
                If Not m_IgnoreRowFocus Then
                    If Not TypeOf (MTReviewGrid.Rows.Item(e.RowIndex).Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value) Is DBNull AndAlso Not MTReviewGrid.Rows.Item(e.RowIndex).Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value Is Nothing Then
                        bookmarkName = CStr(MTReviewGrid.Rows.Item(e.RowIndex).Cells(MTREVIEWGRID_BOOKMARKROOT_COLUMN).Value & MTReviewGrid.Rows.Item(e.RowIndex).Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value)

                        'Raise the RowFocus event with the bookmarkName associated with the current row.
                        NetLog.GlobalTrace("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_CellClick", "RaiseEvent RowFocus.  bookmarkName = " & bookmarkName, NetLog.TRACE_LEVEL.TRACE_L2, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)
                        RaiseEvent RowFocus(bookmarkName)
                    Else
                        'A row without a bookmark raises RowFocus with "Nothing".
                        NetLog.GlobalTrace("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_CellClick", "RaiseEvent RowFocus.  bookmarkName = Nothing", NetLog.TRACE_LEVEL.TRACE_L2, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)
                        RaiseEvent RowFocus("Nothing")
                    End If
                End If
            End If
        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_CellClick", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
        End Try

    End Sub

    Private Sub MTReviewGrid_RowsRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles MTReviewGrid.RowsRemoved
        'Reset the readonly properties and accuracy score of dictation.
        Try
            ' Runs for each removed row, including each Remove in
            ' RemoveNewMTRCEntriesFromGridAndDoc, so the score is recomputed per row.
            WriteProtectOldRows()
            UpdateAccuracyPerLine()

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_RowsRemoved", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, True)
        End Try

    End Sub

    Private Sub btnReviseScore_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReviseScore.Click
        'Start the score revision
        Try
            ReviseGradingScore()

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.btnReviseScore_Click", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, True)
        End Try

    End Sub

    Private Sub MTReviewGrid_DataError(ByVal sender As Object, ByVal err As DataGridViewDataErrorEventArgs) Handles MTReviewGrid.DataError
        'Most common is an error thrown in a combobox cell.
        'Also see http://support.microsoft.com/kb/811557/en-us
        'The error is logged and not rethrown.
        Try
            If err Is Nothing Then
                NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_DataError", "The specified DataGridViewDataErrorEventArgs parameter was null.", NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
            Else
                NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_DataError", err.Context.ToString, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
                ' Setting ThrowException to False stops the grid from raising the error further;
                ' the context is only logged.
                err.ThrowException = False
            End If
        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.MTReviewGrid_DataError", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
        End Try

    End Sub

    Private Sub MTReviewGrid_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MTReviewGrid.SelectionChanged
        'Important for supporting navigation on comment fields which RowFocus does not pick up
        If m_IgnoreSelectionChanged Then Exit Sub
        If MTReviewGrid.CurrentCell IsNot Nothing Then
            MoveFromBookMarkCell() 'move the current cell off the bookmark number column
        End If

    End Sub

    Private Sub MTReviewGrid_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles MTReviewGrid.CellEnter
        'Store the editing drop down value to force the actual value to be displayed on escape.
        If e.ColumnIndex = MTReviewDisplayColumnIndexes.MTReviewCodeDescription Then
            ' Saved before any edit begins. Escape in UpdateAutoCompleteComboBoxCell restores it,
            ' and a later commit compares against it to tell whether the code actually changed.
            m_EditingDescriptionControlValue = CStr(MTReviewGrid.Rows(e.RowIndex).Cells(MTReviewDisplayColumnIndexes.MTReviewCodeDescription).Value)
        End If
    End Sub

    Private Sub m_AutoCompleteCombo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles m_AutoCompleteCombo.KeyDown
        'Handles hitting a key on the combobox to change the selected item.
        Try
            'Hide the drop down if the key pressed is not a navigation key.
            If IsNotNavigationKey(e) Then
                m_AutoCompleteCombo.DroppedDown = False
            End If
        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.m_AutoCompleteCombo_KeyDown", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
        End Try

    End Sub

    Private Sub v10MTReviewGridCtl_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        'When the control gets the focus move it inside to the grid
        MTReviewGrid.Focus()

    End Sub

    Private Sub UpdateAutoCompleteComboBoxCell(ByVal RevertBack As Boolean)
        'When finishing editing a combo box cell, either revert to the last value or apply the typed value.

        Try
            'When editing the MT Review autocomplete combobox, set the new value if available. 
            If Not IsNothing(m_AutoCompleteCombo) Then
                If RevertBack Then
                    'Reset the combobox to the value the cell had when it was entered.
                    m_AutoCompleteCombo.Text = m_EditingDescriptionControlValue
                Else
                    'If the user deletes a code from an existing row, select the first code.
                    If String.IsNullOrEmpty(m_AutoCompleteCombo.Text) Then
                        ' Clearing the code on a coded row does not leave it blank; the first code
                        ' in the sorted list is chosen instead. On the placeholder row nothing is
                        ' set.
                        If Not MTReviewGrid.CurrentRow.IsNewRow Then
                            m_AutoCompleteCombo.SelectedIndex = 0
                            UpdateAutoCompleteComboBoxRow()
                        End If
                    ElseIf m_EditingDescriptionControlValue <> m_AutoCompleteCombo.Text Then
                        ' Reached only when the text differs from the value saved on CellEnter.
                        ' FindStringExact ignores case.
                        Dim tempIndex As Integer = m_AutoCompleteCombo.FindStringExact(m_AutoCompleteCombo.Text)
                        ' Typed text that matches no code exactly also falls back to the first
                        ' code in the list.
                        If tempIndex < 0 Then
                            tempIndex = 0
                        End If
                        m_AutoCompleteCombo.SelectedIndex = tempIndex
                        UpdateAutoCompleteComboBoxRow()
                    End If
                End If

                'End any edit on the MTReviewGrid.
                MTReviewGrid.EndEdit()
            Else
                NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.UpdateAutoCompleteComboBoxCell", "m_AutoCompleteCombobox was reset, the cell could not be properly updated.", NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
            End If
        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.UpdateAutoCompleteComboBoxCell", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, True)
        End Try

    End Sub

    Private Sub UpdateAutoCompleteComboBoxRow()
        Dim dataRows() As DataRow

        Try
            ' Single quotes are doubled for the DataTable.Select filter, so Doctor's becomes
            ' 'Doctor''s'.
            dataRows = m_MTReviewCriteria.Tables.Item(MTREVIEWCRITERIA_TABLE).Select("errorDescription = '" & Replace(m_AutoCompleteCombo.SelectedItem.ToString, "'", "''") & "'")

            'Verify that exactly one row was found.  If not, the criteria data file was damaged.
            If dataRows.Length <> 1 Then
                NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.UpdateAutoCompleteComboBoxRow", "Mismatch between drop down criteria and grading criteria.", NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
                Exit Sub
            End If

            ' An empty bookmark number, including Nothing, means the row was never coded. It
            ' receives the next bookmark number and its fixed values here, but no CreateBookmark
            ' is raised on this path, unlike AddGridRowFromComboboxSelection. A coded row keeps
            ' its number, and the host is told its bookmark text changed.
            If TypeOf (MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value) Is DBNull OrElse MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value = String.Empty Then
                'Set the new row bookmark ID and the row's fixed values.
                m_LastUsedRowID = m_LastUsedRowID + 1
                'Add the Bookmark ID.
                MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value = m_LastUsedRowID.ToString
                MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_REVIEWER_COLUMN).Value = m_Reviewer
                MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_REVIEWEE_COLUMN).Value = m_Reviewee
                MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_BOOKMARKROOT_COLUMN).Value = BKMKPREFIX
                MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_UTTERANCEID_COLUMN).Value = MTREVIEWGRID_UTTERANCEID_COLUMN_DEFAULT
                MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_UTTERANCEVERSION_COLUMN).Value = m_UtteranceVersion
                MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_BOOKMARKNUMBERTEXT_COLUMN).Value = m_LastUsedRowID.ToString().PadLeft(MTREVIEWGRID_BOOKMARKNUMBERTEXT_LENGTH, "0"c)
                If m_Mode = MTMode.RDRCorrection Then
                    MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_COMMENT_COLUMN).Value = ADDED_DURING_RDR_CORRECTION
                End If
            Else
                'Notify that the code of a bookmarked row changed.
                RaiseEvent UpdateBookmark(CStr(MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_BOOKMARKROOT_COLUMN).Value & MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value), CStr(MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value & " - " & dataRows(0).Item(MTREVIEWCRITERIA_MTREVIEWCODEDESCRIPTION_COLUMN) & " (" & dataRows(0).Item(MTREVIEWCRITERIA_DEDUCTION_COLUMN) & ")"))
            End If

            'Update the code values of the row.  Any code change triggers a recalculation of the AccuracyPerLine value.
            MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN).Value = dataRows(0).Item(MTREVIEWCRITERIA_MTREVIEWCODEDESCRIPTION_COLUMN)
            MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_MTREVIEWCRITERIAID_COLUMN).Value = dataRows(0).Item(MTREVIEWCRITERIA_MTREVIEWCODECRITERIAID_COLUMN)
            MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_SEVERITYDESCRIPTION_COLUMN).Value = dataRows(0).Item(MTREVIEWCRITERIA_SEVERITYDESCRIPTION_COLUMN)
            ' The deduction is copied last and the score recomputed, so changing a code on a row
            ' immediately changes the displayed accuracy.
            MTReviewGrid.CurrentRow.Cells(MTREVIEWGRID_DEDUCTION_COLUMN).Value = dataRows(0).Item(MTREVIEWCRITERIA_DEDUCTION_COLUMN)

            UpdateAccuracyPerLine()

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.UpdateAutoCompleteComboBoxRow", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, True)
        End Try

    End Sub


    ''' <summary>
    ''' Declared without a return type; True closes the drop-down. Back and Delete count as
    ''' navigation here so the list that ProcessCmdKey drops open is not closed again.
    ''' </summary>
    Private Function IsNotNavigationKey(ByVal e As System.Windows.Forms.KeyEventArgs)
        'Determined from the key code of the pressed key.
        Try
            'Keep the dropdown open for navigation keys and the backspace and delete keys.
            If e.KeyCode = Keys.Right Or _
               e.KeyCode = Keys.Left Or _
               e.KeyCode = Keys.Up Or _
               e.KeyCode = Keys.Down Or _
               e.KeyCode = Keys.PageDown Or _
               e.KeyCode = Keys.PageUp Or _
               e.KeyCode = Keys.Back Or _
               e.KeyCode = Keys.Delete Then

                Return False
            Else
                'A character key was pressed.
                Return True
            End If

        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.IsNotNavigationKey", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
            Return True
        End Try

    End Function

    Private Property IgnoreRowFocus() As Boolean
        'When True the RowFocus event is not raised.
        Get
            Return m_IgnoreRowFocus
        End Get
        Set(ByVal value As Boolean)
            m_IgnoreRowFocus = value
        End Set
    End Property

    ''' <summary>
    ''' Returns one entry per grid row, in grid order and including the placeholder row, so index n
    ''' matches row n. Rows without a code give an empty string. An empty grid gives a one-element
    ''' array holding an empty string, not an empty array.
    ''' </summary>
    Public ReadOnly Property BookmarkList() As String()
        'Returns the list of bookmarks of the grid rows.
        Get
            Dim rowCount As Integer
            Dim dataGridViewRow As DataGridViewRow
            Dim bookmarks(0) As String
            bookmarks(0) = String.Empty

            Try
                rowCount = MTReviewGrid.Rows.Count
                If rowCount > 0 Then
                    ReDim bookmarks(rowCount - 1)

                    For index As Integer = 0 To (rowCount - 1)
                        bookmarks(index) = String.Empty
                        dataGridViewRow = MTReviewGrid.Rows(index)
                        If Not TypeOf dataGridViewRow.Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN).Value Is DBNull AndAlso dataGridViewRow.Cells(MTREVIEWGRID_MTREVIEWCODEDESCRIPTION_COLUMN).Value <> String.Empty Then
                            bookmarks(index) = CStr(dataGridViewRow.Cells(MTREVIEWGRID_BOOKMARKROOT_COLUMN).Value & dataGridViewRow.Cells(MTREVIEWGRID_BOOKMARKNUMBER_COLUMN).Value)
                        End If

                        dataGridViewRow = Nothing
                    Next
                End If
            Catch ex As Exception
                NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.BookmarkList", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, True)
            End Try

            Return bookmarks

        End Get

    End Property

    ''' <summary>
    ''' A negative value means not graded and blanks the label. The label text is the only record of
    ''' whether a score exists; AccuracyPerLineIsSet and the DocumentIsGraded argument both read it.
    ''' Example: 97.456 shows as 97.46%. CStr formats with the current culture, so the decimal
    ''' separator follows the system settings.
    ''' </summary>
    Public WriteOnly Property AccuracyPerLine() As Double
        'Shows the score of the current Utterance Version
        Set(ByVal value As Double)
            Try
                'When the value is less than 0 the grade is considered void.
                If value < 0 Then
                    lblAccuracyValue.Text = String.Empty
                Else
                    lblAccuracyValue.Text = CStr(Math.Round(value, 2)) & "%"
                End If

                'Signal the hosting container whether the document is graded or not.
                If m_suppressDocumentIsGradedEvent = False Then
                    ' Raised on every set, even when the value did not change, unless suppressed.
                    RaiseEvent DocumentIsGraded((lblAccuracyValue.Text <> String.Empty))
                End If

            Catch ex As Exception
                NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.AccuracyPerLine", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
            End Try

        End Set

    End Property

    Public ReadOnly Property AccuracyPerLineIsSet() As Boolean
        'Returns if the AccuracyPerLine is set or not
        Get
            Try
                'true if the AccuracyPerLine value is set; false if AccuracyPerLine value is empty.
                If String.IsNullOrEmpty(lblAccuracyValue.Text) Then
                    Return False
                Else
                    Return True
                End If

            Catch ex As Exception
                NetLog.GlobalErrorsLog("InteropQAReview.v10MTReviewGridCtl.AccuracyPerLineIsSet", ex, NetLog.ERROR_SEVERITY_TYPE.CRITICAL, False)
                'Return false if AccuracyPerLine error.
                Return False
            End Try

        End Get

    End Property

#End Region

End Class
