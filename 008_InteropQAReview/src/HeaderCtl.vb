Imports System.Windows.Forms
Imports System.Data
Imports System.Runtime.InteropServices
Imports DotNetTraceLibrary
Imports DotNetTraceLibrary.NetLog
Imports System.ComponentModel

''' <summary>
''' Changing ClassId, InterfaceId, EventsId or the ProgId gives the control a new COM identity, so
''' hosts registered against the old one can no longer create it.
''' </summary>
<ComClass(HeaderCtl.ClassId, HeaderCtl.InterfaceId, HeaderCtl.EventsId)> _
<ProgId("InteropQAReview.HeaderCtl.10")> _
Public Class HeaderCtl
	''' <summary>
	''' These values are positions in GradingGrid.Columns after SetupGrid runs in QAReview mode, not
	''' positions in the table. The grid generates columns in table order (errorDescription,
	''' severityDescription, deduction, comment, bookmark, errorCriteriaID, bookmarkRoot). Removing
	''' errorDescription shifts the rest down by one, and the appended description combo column
	''' lands at 6. Reordering the table columns or dropping that removal breaks every comparison
	''' against these values.
	''' </summary>
	Private Enum GridColumnIndexes
		'Column 0 through 2 are now hidden and have been rearranged to enforce tabbing order in RDR mode for the headerCtl grid
		Bookmark 					= 3
		Description 				= 6
		SeverityDescription 		= 0
		Deduction 					= 1
		Comment 					= 2
		ErrorCriteriaID				= 4
		BookmarkRoot				= 5
	End Enum

	''' <summary>
	''' Display order that SetupGrid applies through the displayIndex arguments to ReDefineColumn.
	''' </summary>
	Private Enum GridColumnDisplayIndexes
		Bookmark 					= 0
		Description 				= 1
		SeverityDescription 		= 2
		Deduction 					= 3
		Comment						= 4
		ErrorCriteriaID				= 5
		BookmarkRoot				= 6
	End Enum

	Private Enum QAMode
		QAReview 	= 0
		RDR 		= 1
	End Enum

#Region "Events and Properties"

	'Flag that sets what mode we are in (qareview or rdr)
	' QAMode.QAReview:
	'Control allows editing of critiques and does not bind to Comment column unless error descriptions returns a match
	' QAMode.RDR:
	'Control is readonly and must bind on all four columns
	Private m_Mode As QAMode

	Dim WithEvents m_AutoCompleteCombo As ComboBox

#End Region

#Region "Class definition and root level methods"
	'These GUIDs provide the COM identity for this class and its COM interfaces.
	Public Const ClassId As String = "5BE531A6-39DF-40FC-ACF1-D33DC23A1FEA"
	Public Const InterfaceId As String = "44B4B953-3156-4092-97F3-2EB3453D828C"
	Public Const EventsId As String = "853DA9CC-9725-4508-BD57-0763E8401AFB"

	'''''member data'''''
	Private Const BKMKPREFIX As String = "escriptionbkmk"
	Private m_GridSet As DataSet
	Private m_CriteriaSet As DataSet
	Private m_CriteriaDescriptionList As New List(Of String)
	Private m_RowID As Integer = 0
	Private m_GradesXmlFile As String = "[no grades file was set]"
	Private m_LineCount As Double

	'Everytime we add a new item to the grid, this flag counts how many items we've added.
	'When new items are added to the grid, the bookmark description points to a specific RowId,
	'then altering the text in the bookmark will update the appropriate row in the grid.

	'Flag to stop cell focus events from firing when we manually move to a cell using the keyboard or combobox
	' when focus is moved programitically, we do not want the other windows to be triggering -> set ignore focus so cellentere/click wont affect behaviour
	Private m_IgnoreRowFocus As Boolean = False


	'''''Methods'''''

	'These routines perform the additional COM registration needed by ActiveX controls
	<EditorBrowsable(EditorBrowsableState.Never)> _
	<ComRegisterFunction()> _
	Private Shared Sub Register(ByVal t As Type)
		' Runs at COM registration and adds the extra registry entries an ActiveX control needs.
		ComRegistration.RegisterControl(t)
	End Sub
	<ComUnregisterFunction()> _
	<EditorBrowsable(EditorBrowsableState.Never)> _
	Private Shared Sub Unregister(ByVal t As Type)
		ComRegistration.UnregisterControl(t)
	End Sub


	''Root level Events
	Public Event Click()
	Public Event DblClick()

	Private Sub HeaderCtl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
		RaiseEvent Click()
	End Sub
	Private Sub HeaderCtl_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DoubleClick
		RaiseEvent DblClick()
	End Sub

	'''''Properties
	'basic properties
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
	Public Overloads Property ForegroundColor() As Integer
		Get
			Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.ForeColor)
		End Get
		Set(ByVal value As Integer)
			MyBase.ForeColor = ActiveXControlHelpers.GetColorFromOleColor(value)
		End Set
	End Property
	Public Overloads Property BackgroundColor() As Integer
		Get
			Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.BackColor)
		End Get
		Set(ByVal value As Integer)
			MyBase.BackColor = ActiveXControlHelpers.GetColorFromOleColor(value)
		End Set
	End Property
	Public Overrides Property BackgroundImage() As Image
		Get
			Return Nothing
		End Get
		Set(ByVal value As Image)
			If Not (value Is Nothing) Then
				MsgBox("Setting the background image of an Interop UserControl is not supported, please use a PictureBox instead.", MsgBoxStyle.Information)
			End If
			' The base image is always cleared, so the getter's Nothing matches the real state.
			MyBase.BackgroundImage = Nothing
		End Set
	End Property

	'''''Methods
	Public Overrides Sub Refresh()
		MyBase.Refresh()
	End Sub

	Private Sub UserControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
		ActiveXControlHelpers.HandleFocus(Me)
	End Sub

	' Notes:  Container messages like WM_SETFOCUS are not delivered to the interop control,
	' so this UserControl captures the host messages it wants & translates them into events
	Public Sub New()
		MyBase.New()
		Me.InitializeComponent()
		'Raise the Load event
		Me.OnCreateControl()
	End Sub
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags:=System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)> _
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Message 7 raises Enter directly. For message 528 with WParam 513 or 516, Enter is raised
        ' only when focus is not already inside the control. MyBase.WndProc still runs for every
        ' message.
        If m.Msg = 7 Then
            Me.OnEnter(New EventArgs)
        ElseIf m.Msg = 528 Then
            If m.WParam.ToInt32 = 513 OrElse m.WParam.ToInt32 = 516 Then
                If Me.ContainsFocus = False Then
                    Me.OnEnter(New EventArgs)
                End If
            End If
        ElseIf m.Msg = 2 Then 'Used to ensure that the host will clean up the control properly
            ' The checks keep a repeated message 2 from disposing the control twice.
            If Me.IsDisposed = False AndAlso Me.Disposing = False Then
                Me.Dispose()
            End If
        End If
        MyBase.WndProc(m)
    End Sub

    Private Sub HeaderCtl_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
		' Every child added gets ValidationHandler, so leaving any child can fire the composite
		' Leave and Validating events.
		ActiveXControlHelpers.WireUpHandlers(e.Control, New System.EventHandler(AddressOf ValidationHandler))
	End Sub
	Friend Sub ValidationHandler(ByVal sender As Object, ByVal e As System.EventArgs)
		'If the container contains focus, then there is no need to validate the composite control
		If Me.ContainsFocus Then Exit Sub

		'Manually trigger the Leave and Validation events
		'   because we are firing from a contained controls Leave event which is too late
		'   to automatically trigger the composite control events
		Me.OnLeave(e)
		If Me.CausesValidation Then
			'Only fire the validated event if the control isn't canceled.
			Dim validateEventArgs As New System.ComponentModel.CancelEventArgs()
			Me.OnValidating(validateEventArgs)
			' A cancelled validation returns focus to the active child instead of raising
			' Validated.
			If validateEventArgs.Cancel AndAlso (Not Me.ActiveControl Is Nothing) Then
				Me.ActiveControl.Focus()
			Else
				Me.OnValidated(e)
			End If
		End If
	End Sub

	'#Events
	Public Event RowFocus(ByVal bookmark As String)
	Public Event DeleteBookmark(ByVal bookmark As String)
	Public Event UpdateBookmark(ByVal bookmark As String, ByVal newvalue As String)
	Public Event CreateBookmark(ByVal bookmark As String, ByVal newvalue As String)
#End Region

#Region "grid and grading criteria setup"
	Public Sub Init(ByVal GradingCriteriaFile As String)
		Try
			' Each setup runs only once per instance. A later Init with a different criteria file
			' does not reload the criteria. In RDR mode no criteria are loaded at all.
			If m_CriteriaSet Is Nothing And Mode = QAMode.QAReview Then SetupGradingCriteria(GradingCriteriaFile)
			If m_GridSet Is Nothing Then SetupGrid()
		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.init", ex, ERROR_SEVERITY_TYPE.Medium, True)
		End Try
	End Sub

	Public Sub ClearGriddata()

		Try
			If Not m_GridSet Is Nothing Then
				m_GridSet.Tables(0).Rows.Clear()
				' Resetting RowID restarts bookmark numbering at 1 for the next added row.
				RowID = 0
				GradingGrid.Update()
				GradingGrid_UpdateScore()
				Notification = String.Empty
			End If
		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.cleargriddata", ex, ERROR_SEVERITY_TYPE.Medium, True)
		End Try

	End Sub
	Private Sub SetupGrid()

		Try
			m_GridSet = New DataSet
			m_GridSet.DataSetName = "InfoResponse"

			'account for scrollbar width on possible right-side scroll bar + 2px border space
			GradingGrid.Width = GradingGrid.Parent.Width - 3
			'set the notification box maxsize width to be inside the grid if a gridscrollbar is present
			lblNotification.MaximumSize = New Size(GradingGrid.Width - lblNotification.Location.X, 26)
			' The table is bound while AutoGenerateColumns is still True, so the grid creates one
			' column per table column. The Remove, rename and ReDefineColumn calls below depend on
			' those generated columns existing.
			GradingGrid.DataSource = CreateGradingTable()

			'Define some basic properties;
			GradingGrid.AutoGenerateColumns = False
			GradingGrid.AllowUserToAddRows = True
			GradingGrid.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
			GradingGrid.ColumnHeadersDefaultCellStyle.Font = New Font("Microsoft Sans Serif", 8, FontStyle.Bold)
			GradingGrid.AllowUserToResizeRows = True				'Allow the users to drag window borders to resize row/column data
			GradingGrid.AllowUserToResizeColumns = True
			If (Mode = QAMode.QAReview) Then
				'QA Mode - 
				' Replace the errorDescription text box column with a combobox column named description

				Dim errDescriptionCol As New DataGridViewComboBoxColumn
				errDescriptionCol.Name = "description"
				errDescriptionCol.DataSource = m_CriteriaDescriptionList
				' Bound to errorDescription before it is added: Mono binds a column only when it is
				' added (or the grid rebinds). ReDefineColumn for "description" sets the same name.
				errDescriptionCol.DataPropertyName = "errorDescription"
				GradingGrid.Columns.Remove("errorDescription")
				GradingGrid.Columns.Add(errDescriptionCol)

				'shade the columns that are filled from the grading criteria
				ReDefineColumn("bookmark", , , , , "gray")
				ReDefineColumn("deduction", , , , , "gray")
				ReDefineColumn("severityDescription", , , , , "gray")

			Else
				'RDR mode..
				'just show and hide the appropriate columns from display index;
				' Bookmark column 0 = visible, but not editable, data sourced from the number only portion of the bookmark field
				' Severity column 1 = visible, but not editable, data sourced from severity
				' Deduction column 2 = visible, but not editable, data sourced from deduction
				' descriptionCol = description, combined errorDescription... must extract value from the errorDescription portion of the bookmark field, and determine deduction by different lookup string
				GradingGrid.AllowUserToAddRows = False
				GradingGrid.AllowUserToDeleteRows = False

				'Change the name of the errorDescription column because QA grid expects columns named as such
				GradingGrid.Columns("errorDescription").Name = "description"

				ReDefineColumn("comment", , , , True, , True)
				ReDefineColumn("description", , , , True, , True, True)

			End If
			ReDefineColumn("bookmark", 34, GridColumnDisplayIndexes.Bookmark, "#", True, , True)
			ReDefineColumn("description", 341, GridColumnDisplayIndexes.Description, "Description", False, , True, , "errorDescription")
			ReDefineColumn("severityDescription", 110, GridColumnDisplayIndexes.SeverityDescription, "Severity", True, , True)
			ReDefineColumn("deduction", 90, GridColumnDisplayIndexes.Deduction, "Deduction", True, , True, , , "MiddleCenter")

			'redefine these columns to be invisible
			ReDefineColumn("errorCriteriaID", , GridColumnDisplayIndexes.ErrorCriteriaID, , True, , False)
			ReDefineColumn("bookmarkRoot", , GridColumnDisplayIndexes.BookmarkRoot, , True, , False)

			'set the size of the comment column based on how wide the grid is
			Dim commentWidth As Integer = GradingGrid.Width - _
				GradingGrid.Columns("bookmark").Width - _
				GradingGrid.Columns("deduction").Width - _
				GradingGrid.Columns("severityDescription").Width - _
				GradingGrid.Columns("description").Width - _
				GradingGrid.RowHeadersWidth - _
				19
			ReDefineColumn("comment", commentWidth, GridColumnDisplayIndexes.Comment, "Comments", , , True, True)

		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.SetupGrid", ex, ERROR_SEVERITY_TYPE.Medium, True)
		End Try

	End Sub 'Setup Grid

	''' <summary>
	''' Column order here is the positional order used by Rows.Add in
	''' AddGridRowFromComboboxSelection and the source of the indexes in GridColumnIndexes. Every
	''' column is String, including bookmark and deduction, which are converted to numbers where
	''' they are summed or compared.
	''' </summary>
	Private Function CreateGradingTable() As DataTable
		Try
			Dim ErrorTable As DataTable
			ErrorTable = m_GridSet.Tables.Add("error")
			ErrorTable.Columns.Add("errorDescription", GetType(System.String))
			ErrorTable.Columns.Add("severityDescription", GetType(System.String))
			ErrorTable.Columns.Add("deduction", GetType(System.String))
			ErrorTable.Columns.Add("comment", GetType(System.String))
			ErrorTable.Columns.Add("bookmark", GetType(System.String))
			ErrorTable.Columns.Add("errorCriteriaID", GetType(System.String))
			ErrorTable.Columns.Add("bookmarkRoot", GetType(System.String))

			Return ErrorTable

		Catch ex As Exception
			' On failure an empty DataTable not attached to m_GridSet is returned, so the grid
			' gets no usable columns.
			GlobalErrorsLog("InteropQAReview.HeaderCtl.CreateGradingTable", ex, ERROR_SEVERITY_TYPE.Medium, False)
			Return New DataTable
		End Try
	End Function

	''' <summary>
	'''  Redefine named column with any changes specified.  Any undefined parameters will be ignored 
	''' </summary>
	''' <param name="columnName">String. the name of the grid column to apply the changes to.</param>
	''' <param name="width">Integer. reset the width of the column if specified</param>
	''' <param name="displayIndex">Integer. reset the displayed order in which the column appears</param>
	''' <param name="headerText">String. rename the header text property of the column</param>
	''' <param name="readOnlyMode">Boolean. Set readonly property of column</param>
	''' <param name="backgroundColor">String. set columns background color formatting </param>
	''' <param name="visible">Boolean. Automatically set the visible base property of the column</param>
	''' <param name="wrap">Boolean. If wrap is true, then set the wrap format of the default style to be true</param>
	''' <param name="dataPropertyName">String. Set the path of the data association with the column (ie, 'parent.child.property' if datamember is first set, then this would be 'property')</param>
	''' <remarks></remarks>
	Private Sub ReDefineColumn(ByVal columnName As String, _
	   Optional ByVal width As Integer = -1, _
	   Optional ByVal displayIndex As Integer = -1, _
	   Optional ByVal headerText As String = "", _
	   Optional ByVal readOnlyMode As Boolean = False, _
	   Optional ByVal backgroundColor As String = "", _
	   Optional ByVal visible As Boolean = True, _
	   Optional ByVal wrap As Boolean = False, _
	   Optional ByVal dataPropertyName As String = "", _
	   Optional ByVal textAlign As String = "")
		' An unknown column name fails inside the Try and is only logged. readOnlyMode can only
		' set ReadOnly, never clear it. Only "gray"/"white" and "MiddleCenter" have any effect.
		Try
			Dim column As DataGridViewColumn = GradingGrid.Columns(columnName)

			If width <> -1 Then column.Width = width
			If displayIndex <> -1 Then column.DisplayIndex = displayIndex
			' Mono leaves a moved column beside the one it displaces (.NET puts it in place); one more
			' move past the other, of that column or of this one, finishes it there.
			If displayIndex <> -1 AndAlso column.DisplayIndex > displayIndex Then GradingGrid.Columns.Cast(Of DataGridViewColumn)().First(Function(c) c.DisplayIndex = displayIndex).DisplayIndex = displayIndex + 2
			If column.DisplayIndex < displayIndex Then column.DisplayIndex = displayIndex + 1

			If headerText <> String.Empty Then column.HeaderText = headerText
			If readOnlyMode Then column.ReadOnly = True


			'always set the visible property of the column
			column.Visible = visible

			'if wrap property is set to true then force wrap mode on
			If wrap Then column.DefaultCellStyle.WrapMode = DataGridViewTriState.True

			If dataPropertyName <> String.Empty Then column.DataPropertyName = dataPropertyName

			If backgroundColor = "gray" Then column.DefaultCellStyle.BackColor = Color.LightGray
			If backgroundColor = "white" Then column.DefaultCellStyle.BackColor = Color.White

			If textAlign = "MiddleCenter" Then column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.ReDefineColumn", ex, ERROR_SEVERITY_TYPE.Medium, False)
		End Try

	End Sub


	Private Sub SetupGradingCriteria(ByVal GradingCriteriaFile As String)

		Try

			m_CriteriaSet = New DataSet()
			' Only the first table of the criteria file is used. Its errorDescription values
			' become the combo list and the lookup key for every grid row.
			m_CriteriaSet.ReadXml(GradingCriteriaFile)

			With m_CriteriaSet.Tables(0)
				For i As Integer = 0 To .Rows.Count - 1
					m_CriteriaDescriptionList.Add(.Rows(i)("errorDescription"))
				Next
			End With
			' The combo column is bound to this list, so the dropdown shows the sorted order.
			m_CriteriaDescriptionList.Sort()
		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.SetupGradingCriteria", ex, ERROR_SEVERITY_TYPE.Medium, True)
		End Try
	End Sub


#End Region

#Region "Criteria-Grid Methods"

	Public Sub AddGridRowFromComboboxSelection(ByVal description As String)

		Try
			NetLog.GlobalTrace("InteropQAReview.HeaderCtl.AddGridRowFromComboboxSelection", "Entering sub", TRACE_LEVEL.Normal, True, False, LOG_ENTRY_TYPE.Information)

			Dim foundrows() As DataRow
			' Single quotes are doubled for the DataTable.Select filter, e.g. patient's becomes
			' 'patient''s'. Exactly one criteria row must match; duplicate descriptions in the
			' criteria file make the row impossible to add.
			foundrows = m_CriteriaSet.Tables(0).Select("errorDescription = '" & Replace(description, "'", "''") & "'")
			If foundrows.Length <> 1 Then
				GlobalErrorsLog("InteropQAReview.HeaderCtl.AddGridRowFromComboboxSelection", "Mismatch between grading criteria and dataset.", ERROR_SEVERITY_TYPE.Medium, False)
				Return
			End If

			Dim drow As DataRow = foundrows(0)

			'This sub is called when a cell editing is in progress.  ignore rowfocus events from focus while adding a row.
			m_IgnoreRowFocus = True

			' While the grid shows no new-row placeholder, the row added to m_GridSet below is not
			' mixed up with it. The placeholder comes back afterwards.
			GradingGrid.AllowUserToAddRows = False

			' RowID only grows while the grid holds rows. ClearGriddata is the only place that
			' resets it.
			RowID += 1	'get a new unique rowid value

			'and apply the errorDescription to the new row
			m_GridSet.Tables(0).Rows.Add(description, drow("severityDescription"), drow("deduction"), String.Empty, RowID, drow("errorCriteriaID"), BKMKPREFIX)

			' Example: RowID 3, description "Wrong dose" and deduction 0.5 give "[3 - Wrong dose
			' (0.5)]" and bookmark name BKMKPREFIX & "3".
			Dim strBookmarkDescription As String = "[" & RowID & " - " & description & " (" & drow("deduction") & ")]"
			Dim bookmark As String = BKMKPREFIX & RowID

			RaiseEvent CreateBookmark(bookmark, strBookmarkDescription)

			'Show the placeholder again and precalculate the score
			GradingGrid.AllowUserToAddRows = True
			GradingGrid.Update()
			GradingGrid_UpdateScore()

			'set the new current cell; on Mono this move alone starts a blank row in the table
			If Type.GetType("Mono.Runtime") Is Nothing Then GradingGrid.CurrentCell = GradingGrid.Rows(GradingGrid.NewRowIndex).Cells(GridColumnIndexes.Description)
			m_IgnoreRowFocus = False	'restore focus event processing

		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.AddGridRowFromComboboxSelection", ex, ERROR_SEVERITY_TYPE.Medium, True)
		End Try

	End Sub

	''' <summary>
	'''  Clears the current row when the description is emptied, otherwise fills the row from the matching grading criterion.
	''' </summary>
	''' <remarks></remarks>
	Private Sub EditDescription(ByVal description As String)

		Try
			NetLog.GlobalTrace("InteropQAReview.HeaderCtl.EditDescription", "Entering sub", TRACE_LEVEL.Normal, True, False, LOG_ENTRY_TYPE.Information)

			' Clearing the description blanks every other cell of the row, including bookmark and
			' bookmarkRoot. No bookmark event is raised here.
			If description = String.Empty Then
				GradingGrid.CurrentRow.Cells("severityDescription").Value = String.Empty
				GradingGrid.CurrentRow.Cells("deduction").Value = String.Empty
				GradingGrid.CurrentRow.Cells("comment").Value = String.Empty
				GradingGrid.CurrentRow.Cells("bookmark").Value = String.Empty
				GradingGrid.CurrentRow.Cells("errorCriteriaID").Value = String.Empty
				GradingGrid.CurrentRow.Cells("bookmarkRoot").Value = String.Empty
			Else
				MatchGridValsToDescription(description)

			End If

			GradingGrid_UpdateScore()

		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.EditDescription", ex, ERROR_SEVERITY_TYPE.Medium, True)
		End Try

	End Sub

	''' <summary>
	''' When a new combobox error description is selected, it populates the corresponding cells in the grid
	''' </summary>
	''' <remarks></remarks>
	Private Sub MatchGridValsToDescription(ByVal description As String)
		Try
			Dim foundrows() As DataRow
			foundrows = m_CriteriaSet.Tables(0).Select("errorDescription = '" & Replace(description, "'", "''") & "'")
			If foundrows.Length <> 1 Then
				GlobalErrorsLog("InteropQAReview.HeaderCtl.MatchGridValsToDescription", "Mismatch between grading criteria and dataset.", ERROR_SEVERITY_TYPE.Medium, False)
				Return
			End If

			'assign a bookmark or update existing bookmark and severity and deductions cells to match the description found in the hidden field
			' A row whose description was cleared has an empty bookmark, and gets a new one too.
			If TypeOf (GradingGrid.CurrentRow.Cells("bookmark").Value) Is System.DBNull OrElse CStr(GradingGrid.CurrentRow.Cells("bookmark").Value) = "" Then
				'assign a new row id number
				RowID += 1
				GradingGrid.CurrentRow.Cells("bookmark").Value = RowID ' causes a bookmark to be made automatically
			Else
				'update existing bookmark description
				RaiseEvent UpdateBookmark(GradingGrid.CurrentRow.Cells("bookmarkRoot").Value & GradingGrid.CurrentRow.Cells("bookmark").Value, "[" & GradingGrid.CurrentRow.Cells("bookmark").Value & " - " & description & " (" & foundrows(0)("deduction") & ")]")

			End If

			SynchCriteriaAndGRIDRows(foundrows(0), "severityDescription")
			SynchCriteriaAndGRIDRows(foundrows(0), "deduction")
			SynchCriteriaAndGRIDRows(foundrows(0), "errorCriteriaId")


		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.MatchGridValsToDescription", ex, ERROR_SEVERITY_TYPE.Medium, False)
		End Try

	End Sub

	''' <summary>
	'''  With a handle on a particular datarow, this method will update the cell in the current datagrid row to match the
	'''  value stored in that datarow.
	''' </summary>
	''' <param name="myDataRow"></param>
	''' <param name="columnName"></param>
	''' <remarks></remarks>
	Private Sub SynchCriteriaAndGRIDRows(ByVal myDataRow As DataRow, ByVal columnName As String)
		Try
			GradingGrid.CurrentRow.Cells(columnName).Value = myDataRow.Item(columnName)
		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.SynchCriteriaAndGridRows", ex, ERROR_SEVERITY_TYPE.Medium, False)
		End Try
	End Sub

#Region "Load Grades XML"

	''' <summary>
	''' The designer hides Button1, so this handler runs only if the button is made visible.
	''' </summary>
	Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
		Init("C:\Documents and Settings\sampleuser\Application Data\eScription\EditScriptMT\QAGradeCriteria_83_83_playURL.xml")

		GradesXMLFile = "C:\Documents and Settings\sampleuser\Desktop\Local_8212819.qag"

		LoadGridXML()
	End Sub

	''' <summary>
	'''  Update the grades.qag xml file with the contents of the grid and criteria.
	''' </summary>
	''' <remarks></remarks>
	Public Sub SaveGridXML()
		Try
			'Nothing to do
			If Mode = QAMode.RDR Then
				NetLog.GlobalTrace("InteropQAReview.HeaderCtl.SaveGridXML", "Ignoring attempt to save XML while in RDR mode", TRACE_LEVEL.Normal, True, False, LOG_ENTRY_TYPE.Information)
				exit sub
			End If

			EndCurrentEdit()
			' The whole dataset is written, so the file root is InfoResponse with one error
			' element per row.
			m_GridSet.WriteXml(GradesXMLFile)

		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.SaveGridXML", ex, ERROR_SEVERITY_TYPE.Medium, True)
		End Try

	End Sub

	''' <summary>
	'''  When editScript MT attempts to prevent the user from saving a dictation with some appended grading criteria
	'''  that has not yet been reviewed, it will call this subroutine to determine if the grid is effectively empty.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GridIsEmpty() As Boolean

		Try

			' The pending edit is committed first, so a description still being typed counts.
			EndCurrentEdit()

			For idx As Integer = 0 To m_GridSet.Tables(0).Rows.Count - 1
				With m_GridSet.Tables(0).Rows(idx)
					' Only rows with a non-empty errorDescription count. Rows left blank do not
					' block the caller.
					If Not TypeOf (.Item("errorDescription")) Is System.DBNull Then
						If .Item("errorDescription") <> String.Empty Then
							Return False
						End If
					End If
				End With
			Next
			Return True

		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.GridIsEmpty", ex, ERROR_SEVERITY_TYPE.Medium, False)
			' A failure reports the grid as not empty.
			Return False
		End Try

	End Function

	Private Sub EndCurrentEdit()
		Try
			Dim rowIsBlank As Boolean = False

			If GradingGrid.CurrentRow Is Nothing Then Exit Sub
			'reset the currentcell of the grid in order to commit the current edit
			If (TypeOf (GradingGrid.CurrentRow.Cells(GridColumnIndexes.Description).Value) Is System.DBNull) Then
				rowIsBlank = True
			Else
				If (GradingGrid.CurrentRow.Cells(GridColumnIndexes.Description).Value = String.Empty) Then
					rowIsBlank = True
				End If
			End If


			' For a blank row the current cell is moved to row 0 before committing, then restored.
			' m_IgnoreRowFocus is raised during the move so RowEnter does not send RowFocus to the
			' host. With 0 or 1 rows there is nowhere to move to, so nothing is committed.
			If (rowIsBlank) Then
				If GradingGrid.Rows.Count = 1 Or GradingGrid.Rows.Count = 0 Then Exit Sub
				Dim oldCell As DataGridViewCell = GradingGrid.CurrentCell
				m_IgnoreRowFocus = True
				GradingGrid.CurrentCell = GradingGrid.Rows(0).Cells(0)
				Me.BindingContext.Item(GradingGrid.DataSource).EndCurrentEdit()
				GradingGrid.CurrentCell = oldCell
				m_IgnoreRowFocus = False
			Else
				Me.BindingContext.Item(GradingGrid.DataSource).EndCurrentEdit()
			End If

		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.EndCurrentEdit", ex, ERROR_SEVERITY_TYPE.Medium, False)

		End Try
	End Sub

	''' <summary>
	'''  If the dictation review data is requested, this command will populate the criteria and grid with the saved values
	'''  for the currently selected file.
	''' </summary>
	''' <remarks></remarks>
	Public Sub LoadGridXML()

		Try
			If System.IO.File.Exists(GradesXMLFile) = True Then

				'this is here to replace possible legacy grades which included review score node when savecount was incremented
				'we won't update the score count anymore so we should delete that node
				'ignore row focus events for and gridselection change behaviour until data grid is loaded
				IgnoreRowFocus = True

				Dim xmlDoc As New System.Xml.XmlDocument
				' External references in the grades file are not fetched while it is loaded.
				xmlDoc.XmlResolver = Nothing
				xmlDoc.Load(GradesXMLFile)

				'remove reviewScore node and updateScoreDisplay
				If xmlDoc.ChildNodes.Count > 0 Then	'xml document has child elements
					'if the root element has children and the first is reviewScore then remove reviewScore node and save the qag file
					If xmlDoc.DocumentElement.HasChildNodes = True AndAlso xmlDoc.DocumentElement.ChildNodes(0).Name = "reviewScore" Then
						xmlDoc.DocumentElement.RemoveChild(xmlDoc.DocumentElement.ChildNodes(0))
						xmlDoc.Save(GradesXMLFile)
					End If
				End If

				ClearGriddata()
				NetLog.GlobalTrace("InteropQAReview.HeaderCtl.LoadGridXML", "Begin Loading from qag file: " & GradesXMLFile, TRACE_LEVEL.Normal, True, False, LOG_ENTRY_TYPE.Information)
				' The qag file on disk is rewritten before it is read, so this change stays in the
				' file.
				ReplaceXMLNullValues(GradesXMLFile)
				' ReadXml appends rows to the existing table. ClearGriddata above keeps a reload
				' from duplicating rows. m_GridSet must already exist, so Init has to run before
				' loading.
				' The placeholder is hidden while the table fills: Mono shows one row too few otherwise.
				GradingGrid.AllowUserToAddRows = False
				m_GridSet.ReadXml(GradesXMLFile)
				GradingGrid.AllowUserToAddRows = (Mode = QAMode.QAReview)
				'Adjust the rowID to work from the largest key.. now that the grid is loaded with its data
				UpdateRowID()
				GradingGrid.Sort(GradingGrid.Columns("bookmark"), System.ComponentModel.ListSortDirection.Ascending)
				' The score is only recomputed in QAReview mode with criteria loaded. In RDR mode
				' the accuracy label keeps its previous text.
				If (Not IsNothing(m_CriteriaSet)) And (Me.Mode = QAMode.QAReview) Then
					GradingGrid_UpdateScore()
				End If
				IgnoreRowFocus = False
				NetLog.GlobalTrace("InteropQAReview.HeaderCtl.LoadGridXML", "Finished loading successfully.", TRACE_LEVEL.Normal, True, False, LOG_ENTRY_TYPE.Information)

			Else
				NetLog.GlobalTrace("InteropQAReview.HeaderCtl.LoadGridXML", "The qag file: " & GradesXMLFile & " was not found for this dictation", TRACE_LEVEL.Normal, True, False, LOG_ENTRY_TYPE.Information)
			End If

		Catch ex As Exception
			IgnoreRowFocus = False
			GlobalErrorsLog("InteropQAReview.HeaderCtl.LoadGridXML", NetLog.ErrorMessage(ex), ERROR_SEVERITY_TYPE.Medium, True)
		End Try

	End Sub

	''' <summary>
	'''  Workaround to nulls in grid.. read the qag file and replace all instances of null values.. and put that fix back into the file
	'''  before doing a fileload.
	''' </summary>
	''' <param name="filename"></param>
	''' <remarks></remarks>
	Private Sub ReplaceXMLNullValues(ByVal filename As String)
		Try

			' FileSystem.ReadAllText
			' existing file is read from disk. 
			' file must exist or else exception occurs. 
			' return value of sub is text. 
			Dim newText As String = My.Computer.FileSystem.ReadAllText(filename)

			' Replace substring. 
			' ... These commands occur in memory. 
			newText = Replace(newText, ">null<", ("><"))

			' FileSystem.WriteAllText
			' Writes out new file. Overwrites existing file unless Append=True. 
			My.Computer.FileSystem.WriteAllText(filename, newText, False)

		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.ReplaceXMLNullValues", ex, ERROR_SEVERITY_TYPE.Medium, False)
		End Try

	End Sub

	''' <summary>
	''' increment the rowID counter to the very largest rowId number
	''' </summary>
	''' <remarks></remarks>
	Private Sub UpdateRowID()
		Try
			'iterate through the datatable and increment rowID
			If Not (m_GridSet.Tables(0) Is Nothing) Then
				For idx As Integer = 0 To m_GridSet.Tables(0).Rows.Count - 1
					' The bookmark strings are compared to the Integer numerically through late
					' binding, so "10" beats 9. Example: loaded bookmarks 1, 2 and 7 leave RowID
					' at 7, and the next row gets 8. A row whose bookmark is not numeric, such as
					' a cleared row's empty one, is skipped.
					If IsNumeric(m_GridSet.Tables(0).Rows(idx)("bookmark")) AndAlso m_GridSet.Tables(0).Rows(idx)("bookmark") > RowID Then
						RowID = m_GridSet.Tables(0).Rows(idx)("bookmark")
					End If
				Next
			End If

		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.UpdateRowID", ex, ERROR_SEVERITY_TYPE.Medium, False)
		End Try

	End Sub
#End Region

	Private Sub GradingGrid_UpdateScore()
		Try
			' Before SetupGrid binds the table the grid has no columns, and the "deduction"
			' lookups in SumDeductions would fail.
			If GradingGrid.Columns.Count < 5 Then Exit Sub
			Dim totalErrors As Double = SumDeductions()
			ReviewScore = AccuracyPercentage(totalErrors)

		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.GradingGrid_UpdateScore", ex, ERROR_SEVERITY_TYPE.Medium, False)
		End Try
	End Sub

	Private Function SumDeductions() As Double

		Try
			Dim errTotal As Double = 0

			' This loop includes the grid's new row. Its empty cell is skipped by the checks
			' below.
			For idx As Integer = 0 To GradingGrid.RowCount - 1
				' DBNull is tested separately from the empty-string test because a DBNull value
				' cannot be compared to a string.
				If TypeOf (GradingGrid.Rows(idx).Cells("deduction").Value) Is System.DBNull Then
					Continue For
				End If
				If GradingGrid.Rows(idx).Cells("deduction").Value = String.Empty Then
					Continue For
				End If

				' The string deduction is converted to Double by late binding, e.g. "0.5" and "1"
				' total 1.5. A non-numeric value lands in the Catch, which returns 0 and so shows
				' a score of 100.
				errTotal = errTotal + GradingGrid.Rows(idx).Cells("deduction").Value
			Next

			Return errTotal
		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.SumDeductions", ex, ERROR_SEVERITY_TYPE.Medium, False)
			Return 0
		End Try

	End Function

	Private Function AccuracyPercentage(ByVal errTotal As Double) As Double
		Try

			Dim score As Double = 100
			' LineCount never returns 0, so there is no division by zero. Example: 200 lines and 3
			' deduction points give (200 - 3) * 100 / 200 = 98.5.
			score = ((LineCount - errTotal) * 100) / LineCount


			' score cannot be negative
			If score < 0 Then score = 0
			Return score

		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.AccuracyPercentage", ex, ERROR_SEVERITY_TYPE.Medium, True)
			Return 100
		End Try

	End Function

	Private Sub GradingGrid_CellBeginEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles GradingGrid.CellBeginEdit
		'user is trying to edit the comment column
		'verify the description column is not empty
		Try

			If Not (e.ColumnIndex = GridColumnIndexes.Comment And Mode = QAMode.QAReview) Then
				Exit Sub
			End If


			' Comments can only be entered after a description is chosen, and only in QAReview
			' mode. Cancelling here also stops EditingControlShowing from running.
			If TypeOf (GradingGrid.CurrentRow.Cells(GridColumnIndexes.Description).Value) Is System.DBNull Then
				e.Cancel = True
				MsgBox("You must select a grading criterion before you can enter a comment.", , "EditScript MT")

			ElseIf (GradingGrid.CurrentRow.Cells(GridColumnIndexes.Description).Value = String.Empty) Then
				e.Cancel = True
				MsgBox("You must select a grading criterion before you can enter a comment.", , "EditScript MT")
			End If
		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.GradingGrid_CellBeginEdit", ex, ERROR_SEVERITY_TYPE.Medium, False)
		End Try


	End Sub

#Region "EditingControls"
	Private Sub GradingGrid_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles GradingGrid.EditingControlShowing
		Try
			'This method is only called when a cell in the grid goes into editing mode
			'(cell beginedit - and not cancelled)

			'If the cell isn't a combobox, limit the text to 256 characters.
			If TypeOf e.Control Is TextBox Then
				Dim cellTextBox = CType(e.Control, TextBox)
				' Text editors, such as the comment cell, accept at most 256 characters.
				cellTextBox.MaxLength = 256
			End If

			If TypeOf e.Control Is ComboBox Then
				' The grid reuses its editing control, and the WithEvents field routes KeyDown
				' from whichever combo was shown last.
				m_AutoCompleteCombo = CType(e.Control, ComboBox)
				' DropDown style allows typing, which the autocomplete against the criteria list
				' needs.
				m_AutoCompleteCombo.DropDownStyle = ComboBoxStyle.DropDown
				m_AutoCompleteCombo.AutoCompleteMode = AutoCompleteMode.SuggestAppend
				m_AutoCompleteCombo.AutoCompleteSource = AutoCompleteSource.ListItems

				If TypeOf GradingGrid.CurrentCell.Value Is System.DBNull Then
					'is this the new empty row reserved for creating new rows?
					m_AutoCompleteCombo.Text = String.Empty

				ElseIf GradingGrid.CurrentCell.Value = String.Empty Then
					m_AutoCompleteCombo.Text = String.Empty
				End If
			End If


		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.GradingGrid_EditingControlShowing", ex, ERROR_SEVERITY_TYPE.Medium, True)
		End Try

	End Sub

	''' <summary>
	''' handle combobox dropdown visibility while typing key events are happening
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub m_AutoCompleteCombo_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles m_AutoCompleteCombo.KeyDown
		Try
			' Typing closes the list so the autocomplete suggestion is shown instead. Arrows,
			' paging, Back and Delete leave it open.
			If IsNotNavigationKey(e) Then
				m_AutoCompleteCombo.DroppedDown = False
			End If
		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.m_AutoCompleteCombo_KeyDown", ex, ERROR_SEVERITY_TYPE.Medium, False)
		End Try
	End Sub

	Private Function IsNotNavigationKey(ByVal e As KeyEventArgs)
		'check keys which we don't want to hide the dropdown for

		Try
			' Back and Delete count as navigation here so the list stays open while text is
			' removed. ProcessCmdKey reopens it in that case.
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
				Return True
			End If
		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.IsNotNavigationKey", ex, ERROR_SEVERITY_TYPE.Medium, False)
			Return True
		End Try

	End Function

	Private Sub GradingGrid_CellEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GradingGrid.CellEndEdit
		Try
			' The description combo column of the QAReview layout.
			If e.ColumnIndex = GridColumnIndexes.Description Then
				UpdateAutocompleteComboBoxCell()
			End If

		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.GradingGrid_CellEndEdit", ex, ERROR_SEVERITY_TYPE.Medium, False)
		End Try


	End Sub

	Private Sub UpdateAutocompleteComboBoxCell(Optional RevertBack As Boolean=false)

		'first verify the current string describes an existing errorDescription 
		'if not, then clear the current cell value as well as the current combobox text.

		Try

			If Not (IsNothing(m_AutoCompleteCombo)) Then

				Dim index As Integer = m_AutoCompleteCombo.FindStringExact(m_AutoCompleteCombo.Text)
				' Text that matches no criterion, or a revert from Escape, restores the cell's
				' current value into the combo. The typed text is discarded and EditDescription is
				' not called.
				If ((index <> -1) Or (m_AutoCompleteCombo.Text = String.Empty)) And (Not RevertBack) Then

					' match the current grid cell with the currently selected value in the combobox
					' this works even if the current combo has no text in it as well.. because it will point to index=-1 which does not have text.

					m_AutoCompleteCombo.SelectedIndex = index
					GradingGrid.CurrentCell.Value = m_AutoCompleteCombo.Text

					'synchronized the criteria data with the gridrow data
					EditDescription(m_AutoCompleteCombo.Text)
				Else
					'set the combobox and the grid cell to an empty string if otherwise and bypass the search process
					If TypeOf GradingGrid.CurrentCell.Value Is System.DBNull Then
						'is this the new empty row reserved for creating new rows?
						m_AutoCompleteCombo.Text = String.Empty

					Else
						m_AutoCompleteCombo.Text = GradingGrid.CurrentCell.Value
					End If
				End If

				'Force an end to the editing mode in the current grid cell (datachangehandlers are triggered at this point as well)
				GradingGrid.EndEdit()
			Else
				GlobalErrorsLog("InteropQAReview.HeaderCtl.UpdateAutocompleteComboBoxCell", "m_AutoCompleteCombobox was set to nothing, the cell could not be properly updated.", ERROR_SEVERITY_TYPE.Medium, False)
			End If

		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.UpdateAutocompleteComboBoxCell", ex, ERROR_SEVERITY_TYPE.Medium, True)
		End Try

	End Sub
#End Region

	'Override to GradingGrid.ProcessCmdKey
	' When the events are executing.. we can use this code to:
	' add focus redirection to the horizontal arrows and tab keys.
	' we can use this code to terminate combobox behaviour
	' we can use this code to handle a delete button key event
	Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

		Try

			' Outside QAReview mode the function returns False, so every key gets normal handling.
			If Not (Mode = QAMode.QAReview) Then
				Exit Function
			End If

			Dim keyEventCode As Keys = msg.WParam.ToInt32

			' Tab, Left and Right are always handled here and return True, so the grid's own
			' handling of these keys never runs. They move between cells in a fixed order instead.
			If keyEventCode = Keys.Tab Or keyEventCode = Keys.Left Or keyEventCode = Keys.Right Then
				'redirect tabevents.. combobox controls take tab events for access to edittext modes
				'and the acc datagrid might pass tab through to another control.

				'complete the edit on the current cell if it is not already complete
				If GradingGrid.IsCurrentCellInEditMode AndAlso (GradingGrid.CurrentCell.ColumnIndex = GridColumnIndexes.Description) Then
					UpdateAutocompleteComboBoxCell()
				End If

				' Only Shift alone reverses Tab. Tab with Shift plus another modifier moves right.
				If (ModifierKeys = Keys.Shift And keyEventCode = Keys.Tab) Or (keyEventCode = Keys.Left) Then
					'Execute logic for SHIFT+TAB Key or no shift + Left Arrow
					GradingGrid.CurrentCell = GradingGrid_GetCellLeft()
				Else
					'Execute logic for No Shift + Tab Key or No Shift + Right Arrow
					GradingGrid.CurrentCell = GradingGrid_GetCellRight()
				End If

				Return True

			ElseIf GradingGrid.IsCurrentCellInEditMode AndAlso GradingGrid.CurrentCell.ColumnIndex = GridColumnIndexes.Description Then

				If keyEventCode = Keys.Escape Then
					UpdateAutocompleteComboBoxCell(True)
				ElseIf keyEventCode = Keys.Enter Then
					UpdateAutocompleteComboBoxCell()
				End If

				'reopen the dropdown list when the combobox text is being cleared with backspace or delete
				'(only those keys ask for the selected text: once Enter or Escape ended the edit, Mono's combo cannot answer)
				If (keyEventCode = Keys.Back Or keyEventCode = Keys.Delete) AndAlso (Me.ActiveControl.ToString = m_AutoCompleteCombo.ToString And keyEventCode = Keys.Back And (m_AutoCompleteCombo.Text.Length <= 1 Or m_AutoCompleteCombo.Text.Length = m_AutoCompleteCombo.SelectedText.Length) _
					Or m_AutoCompleteCombo.Text.Length = m_AutoCompleteCombo.SelectedText.Length And keyEventCode = Keys.Delete) Then
					m_AutoCompleteCombo.DroppedDown = True
				End If
			ElseIf keyEventCode = Keys.Delete Then
				'Take care of the DELETE key: ask the host to remove the bookmark of the selected row

				If GradingGrid.SelectedRows.Count > 1 Then
					MsgBox("You can only remove one row at a time", , "EditScript MT")
					Return True
				End If

				'only rows that have a bookmark value can have their bookmark removed
				If (Not TypeOf (GradingGrid.SelectedRows.Item(0).Cells("bookmark").Value) Is System.DBNull) Then

					Dim bookmark As String = GradingGrid.SelectedRows.Item(0).Cells("bookmark").Value
					Dim bookmarkRoot As String = GradingGrid.SelectedRows.Item(0).Cells("bookmarkRoot").Value
					'remove the bookmark if the bookmark value was not empty

					If bookmark.Length > 0 Then
						RaiseEvent DeleteBookmark(bookmarkRoot & bookmark)
						Notification = "You have removed a row from the grid. You can use QA-Review menu commands to highlight-next, highlight-previous, and then undo revisions."
					End If

				End If

			End If

			Return False
		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.ProcessCmdKey", ex, ERROR_SEVERITY_TYPE.Medium, False)
			Return False
		End Try

	End Function

	Private Function GradingGrid_GetCellLeft() As DataGridViewCell
		Try
			Select Case GradingGrid.CurrentCell.ColumnIndex
				Case GridColumnIndexes.SeverityDescription, GridColumnIndexes.Deduction, GridColumnIndexes.Comment		'Severity, Deduction & Comment
					Return GradingGrid.CurrentRow.Cells("description")		'jump back to the description cell of this row
				Case GridColumnIndexes.Bookmark
					' Moving left from the first row wraps to the comment cell of the last grid
					' row.
					If (GradingGrid.CurrentCell.RowIndex - 1 >= 0) Then
						Return GradingGrid.Rows(GradingGrid.CurrentCell.RowIndex - 1).Cells("comment")			'jump up to previous row comment cell or last row comment cell
					Else
						Return GradingGrid.Rows(GradingGrid.Rows.Count - 1).Cells("comment")
					End If
				Case GridColumnIndexes.ErrorCriteriaID		'Hidden column
					MsgBox("Grid Selection error, invisible cell was selected!", , "EditScript MT")
				Case GridColumnIndexes.Description	'previous cell should be in previous row in comment box 
					If (GradingGrid.CurrentCell.RowIndex - 1 >= 0) Then
						Return GradingGrid.Rows(GradingGrid.CurrentCell.RowIndex - 1).Cells("comment")			'jump up to previous row comment cell or last row comment cell
					Else
						Return GradingGrid.Rows(GradingGrid.Rows.Count - 1).Cells("comment")
					End If
				Case Else
			End Select

			Return GradingGrid.CurrentCell
		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.GradingGrid_GetCellLeft", ex, ERROR_SEVERITY_TYPE.Medium, False)
			Return GradingGrid.CurrentCell
		End Try

	End Function
	Private Function GradingGrid_GetCellRight() As DataGridViewCell
		Try
			Select Case GradingGrid.CurrentCell.ColumnIndex
				Case GridColumnIndexes.SeverityDescription										'Severity ...
					Return GradingGrid.CurrentRow.Cells("comment")				'jump to comment
				Case GridColumnIndexes.Deduction												'Deduction ...
					Return GradingGrid.CurrentRow.Cells("comment")				'jump to comment
				Case GridColumnIndexes.Comment													'comment goes to the next row description
					' Moving right from the last row's comment wraps to row 0.
					If GradingGrid.CurrentCell.RowIndex + 1 < GradingGrid.Rows.Count Then		'next row description
						Return GradingGrid.Rows(GradingGrid.CurrentCell.RowIndex + 1).Cells("description")
					Else
						Return GradingGrid.Rows(0).Cells("description")
					End If
				Case GridColumnIndexes.Bookmark													'bookmark becomes description
					Return GradingGrid.CurrentRow.Cells("description")			'own row

				Case GridColumnIndexes.ErrorCriteriaID											'Hidden column
					MsgBox("Grid Selection error, invisible cell was selected!", , "EditScript MT")

				Case GridColumnIndexes.Description
					Return GradingGrid.CurrentRow.Cells("comment")				'own row, as long as it is on an entry row

				Case Else
			End Select

			Return GradingGrid.CurrentCell
		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.GradingGrid_GetCellRight", ErrorMessage(ex), ERROR_SEVERITY_TYPE.Medium, False)
			Return GradingGrid.CurrentCell
		End Try
	End Function

#End Region

#Region "Row_Cell Focus events"
	Private Sub GradingGrid_RowEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GradingGrid.RowEnter
		Try
			NetLog.GlobalTrace("InteropQAReview.HeaderCtl.GradingGrid_RowEnter", "Entered new row", TRACE_LEVEL.Normal, True, False, LOG_ENTRY_TYPE.Information)

			If Not (m_IgnoreRowFocus) Then
				' The bookmark name sent to the host is built from BKMKPREFIX and the row number.
				' Rows without a number send the literal text "Nothing", which the host has to
				' recognise.
				If Not (TypeOf (GradingGrid.Rows(e.RowIndex).Cells("bookmark").Value) Is System.DBNull Or _
						GradingGrid.Rows(e.RowIndex).Cells("bookmark").Value Is Nothing) Then
					RaiseEvent RowFocus(BKMKPREFIX & GradingGrid.Rows(e.RowIndex).Cells("bookmark").Value)
				Else
					RaiseEvent RowFocus("Nothing")
				End If
			End If

		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.GradingGrid_RowEnter", ex, ERROR_SEVERITY_TYPE.Medium, False)
		End Try


	End Sub

	Private Sub GradingGrid_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles GradingGrid.GotFocus
		Try
			'restore the last selected cell and row to the acc grid when it gains focus without displaying the dropdown
			NetLog.GlobalTrace("InteropQAReview.HeaderCtl.GradingGrid_GotFocus", "The Grading Grid has focus.", TRACE_LEVEL.Normal, True, False, LOG_ENTRY_TYPE.Information)

			' When no whole row is selected, the focus is moved off a bookmark cell onto the
			' editable description cell.
			If (GradingGrid.SelectedRows.Count = 0) Then
				MoveFromBookMarkCell()
			End If

		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.GradingGrid_GotFocus", ex, ERROR_SEVERITY_TYPE.Medium, False)
		End Try
	End Sub

	Public Sub MoveFromBookMarkCell()
        Try
            If (Mode = QAMode.QAReview) Then
                If Not (GradingGrid.CurrentCell Is Nothing) Then
                    If (GradingGrid.CurrentCell.ColumnIndex = GridColumnIndexes.Bookmark) Then GradingGrid.CurrentCell = GradingGrid.CurrentRow.Cells("description")
                End If
            End If
        Catch ex As Exception
            GlobalErrorsLog("InteropQAReview.HeaderCtl.MoveFromBookMarkCell", ex, ERROR_SEVERITY_TYPE.Medium, False)
        End Try

    End Sub

	Private Sub GradingGrid_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GradingGrid.CellClick
		Try
			'redirect focus event to RDR window
			If (Mode = QAMode.RDR) Then
				'Only redirect index focus events if row focus events were not to be ignored
				If Not (m_IgnoreRowFocus) Then
					If Not (TypeOf (GradingGrid.Rows(e.RowIndex).Cells("bookmark").Value) Is System.DBNull Or _
							GradingGrid.Rows(e.RowIndex).Cells("bookmark").Value Is Nothing) Then
						RaiseEvent RowFocus(BKMKPREFIX & GradingGrid.Rows(e.RowIndex).Cells("bookmark").Value)
					Else
						RaiseEvent RowFocus("Nothing")
					End If
				End If
			End If

		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.GradingGrid_CellClick", ex, ERROR_SEVERITY_TYPE.Medium, False)
		End Try


	End Sub

#End Region

#Region "auto-scoring"
	Private Sub GradingGrid_RowsRemoved(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles GradingGrid.RowsRemoved

		GradingGrid_UpdateScore()

	End Sub
#End Region

#Region "standard interface methods"

	''' <summary>
	'''  externally callable version of the internal EndCurrentEdit method .. can be called before messageboxes
	'''  to flush binding data if the user hits enter while working in the message box
	''' </summary>
	''' <remarks></remarks>
	Public Sub EndEdit()

		Try
			' CommitEdit pushes the editor's value into the cell without leaving edit mode.
			GradingGrid.CommitEdit(DataGridViewDataErrorContexts.Commit)
		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.EndEdit", ex, ERROR_SEVERITY_TYPE.Medium, False)
		End Try

	End Sub

	''' <summary>
	'''  externally callable version of grid beginedit.. works like endEdit
	''' </summary>
	''' <remarks></remarks>
	Public Sub BeginEdit()
		Try
			'do not start editing an empty description cell

			If Not (GradingGrid.CurrentCell.ColumnIndex = GridColumnIndexes.Description And (TypeOf GradingGrid.CurrentCell.Value Is System.DBNull)) Then
				GradingGrid.BeginEdit(False)
			End If

		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.BeginEdit", ex, ERROR_SEVERITY_TYPE.Medium, False)
		End Try

	End Sub

    Public Sub SelectEmptyRow()
        Try
            Dim i As Integer = GradingGrid.NewRowIndex
            ' NewRowIndex 0 means only the new row exists, so the current cell is left alone. In
            ' RDR mode there is no new row and the index is -1, so the lookup fails and is only
            ' logged.
            If Not (i = 0) Then GradingGrid.CurrentCell = GradingGrid.Rows(GradingGrid.NewRowIndex).Cells("description")
        Catch ex As Exception
            GlobalErrorsLog("InteropQAReview.HeaderCtl.SelectEmptyRow", ex, ERROR_SEVERITY_TYPE.Medium, False)
        End Try

    End Sub

	Public Sub SelectLatestComment()
		Try
			If (GradingGrid.NewRowIndex = 0) Then
				GradingGrid.CurrentCell = GradingGrid.Rows(0).Cells("comment")
			Else
				'go to last comment cell
				GradingGrid.CurrentCell = GradingGrid.Rows(GradingGrid.NewRowIndex - 1).Cells("comment")
			End If

		Catch ex As Exception
			GlobalErrorsLog("InteropQAReview.HeaderCtl.SelectLatestComment", ex, ERROR_SEVERITY_TYPE.Medium, False)
		End Try

	End Sub

#End Region

#Region "Public properties"

	Property LineCount() As Double
		Get
			' 0 means the line count was never set. 100 is used instead, so each deduction point
			' then costs exactly one percent.
			If m_LineCount = 0 Then
				Return 100
			Else
				Return m_LineCount
			End If
		End Get
		Set(ByVal value As Double)
			m_LineCount = value
		End Set
	End Property

	''' <summary>
	''' Shown next to the label "Transcriptionist Under Review:".
	''' </summary>
	WriteOnly Property MtName() As String
		Set(ByVal value As String)
			lblMTName.Text = value
		End Set
	End Property

	Property GradesXMLFile() As String
		Get
			Return m_GradesXmlFile
		End Get
		Set(ByVal value As String)
			m_GradesXmlFile = value
		End Set
	End Property

	Private Property RowID() As Integer
		Get
			Return m_RowID
		End Get
		Set(ByVal value As Integer)
			m_RowID = value
		End Set
	End Property

	Property Notification() As String
		Get
			Return lblNotification.Text
		End Get
		Set(ByVal value As String)
			' An empty value only hides the label. The old text stays, so the getter still returns
			' it.
			If value = String.Empty Then
				lblNotification.Visible = False
			Else
				lblNotification.Text = value
				lblNotification.Visible = True
			End If
		End Set
	End Property

	''' <summary>
	''' Exposed as Integer for COM callers: 0 is QAReview, 1 is RDR. Set it before Init, because
	''' Init and SetupGrid choose their layout from it.
	''' </summary>
	Property Mode() As Integer
		Get
			If IsNothing(m_Mode) Then Return QAMode.QAReview Else Return m_Mode
		End Get
		Set(ByVal value As Integer)
			m_Mode = CType(value, QAMode)
		End Set
	End Property

	WriteOnly Property ReviewScore() As Double
		Set(ByVal value As Double)
			Try
				' Example: 98.456 shows as "98.46%".
				lblAccuracyValue.Text = Math.Round(value, 2) & "%"
			Catch ex As Exception
				GlobalErrorsLog("InteropQAReview.HeaderCtl.ReviewScore", ex, ERROR_SEVERITY_TYPE.Medium, False)
			End Try
		End Set
	End Property

	Property IgnoreRowFocus() As Boolean
		Get
			Return m_IgnoreRowFocus
		End Get
		Set(ByVal value As Boolean)
			m_IgnoreRowFocus = value
		End Set
	End Property
#End Region


End Class
