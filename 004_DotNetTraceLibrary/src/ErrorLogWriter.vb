Option Compare Text
Option Explicit On

Imports System.Text

''' <summary>
''' Turns error messages and exceptions into error records, writes each record to the inherited
''' output, and either shows the user a message box or echoes the full message to the detail and
''' summary trace.
''' </summary>
Friend Class ErrorLogWriter
	Inherits LogWriter

	Sub New()
		MyBase.New(LogWriter.LogType.[Error])
	End Sub

	''' <summary>
	''' Displays a message box detailing that an error occurred
	''' </summary>
	''' <param name="proc">The current procedure</param>
	''' <param name="errorInfo">The information of the error occurred</param>
	Private Sub ShowError(ByVal proc As String, _
						  ByVal errorInfo As ErrorLogWriter.ParsedError)

		Dim traceMsg As String
		Dim msg As String

		' Any failure while tracing or showing the box goes to the event log and is not rethrown,
		' so reporting an error never raises a second one.
		Try
			msg = NetLog.AppName & " has encountered an unexpected problem.  The details of the problem are displayed below." & vbCrLf & vbCrLf & _
					"You may continue to work within " & NetLog.AppName & ".  If you continue to have problems with " & NetLog.AppName & ", please contact your IT Support Staff for assistance." & vbCrLf & vbCrLf & _
					errorInfo.ErrorDescription

			' Traced before the box is shown, since MessageBox.Show blocks until the user presses
			' OK.
			traceMsg = NetLog.LogStatement(proc, "MSGBOX: " & msg, True)
			' Show information in the Trace window
			NetLog.WriteToDetailAndSummary(traceMsg)

			MessageBox.Show(msg, NetLog.AppName, MessageBoxButtons.OK) ' Display the MsgBox

			NetLog.WriteToDetailAndSummary(NetLog.LogStatement(proc, "User pressed OK", True))
		Catch ex As Exception
			ApplicationEventLog.WriteEntry("DotNetTraceLibrary.ErrorLogWriter.ShowError" & vbTab & ex.Message)
		Finally
		End Try
	End Sub


	''' <summary>
	''' Write a message to the error log
	''' </summary>
	''' <param name="proc">The name of the current procedure</param>
	''' <param name="message">An error message</param>
	''' <param name="errorType">Probably MAJOR</param>
	''' <param name="displayedToUser">The user received a message box or similar message</param>
	Public Overloads Sub WriteLine(ByVal proc As String, _
								   ByVal message As String, _
								   ByVal errorType As NetLog.ERROR_SEVERITY_TYPE, _
								   ByVal displayedToUser As Boolean)


		Dim errorInfo As New ErrorLogWriter.ParsedErrorMessage(proc, message, errorType, displayedToUser)

		DistributeToLogs(proc, errorInfo, displayedToUser)
	End Sub

	''' <summary>
	''' Write an exception to the error log
	''' </summary>
	''' <param name="proc">The name of the current procedure</param>
	''' <param name="ex">An exception</param>
	''' <param name="errorType">Probably MAJOR</param>
	''' <param name="displayedToUser">The user received a message box or similar message</param>
	Public Overloads Sub WriteLine(ByVal proc As String, _
								   ByVal ex As Exception, _
								   ByVal errorType As NetLog.ERROR_SEVERITY_TYPE, _
								   ByVal displayedToUser As Boolean)

		Dim errorInfo As New ErrorLogWriter.ParsedException(ex, errorType, displayedToUser)

		DistributeToLogs(proc, errorInfo, displayedToUser)
	End Sub


	''' <summary>
	''' Write an exception to the error log
	''' </summary>
	''' <param name="proc">The name of the current procedure</param>
	''' <param name="additionalMessage">Additional text to add to the exception message for context purposes</param>
	''' <param name="ex">An exception</param>
	''' <param name="errorType">Probably MAJOR</param>
	''' <param name="displayedToUser">The user received a message box or similar message</param>
	Public Overloads Sub WriteLine(ByVal proc As String, _
								   ByVal additionalMessage As String, _
								   ByVal ex As Exception, _
								   ByVal errorType As NetLog.ERROR_SEVERITY_TYPE, _
								   ByVal displayedToUser As Boolean)

		Dim errorInfo As New ErrorLogWriter.ParsedException(ex, errorType, displayedToUser, additionalMessage)

		DistributeToLogs(proc, errorInfo, displayedToUser)
	End Sub

	''' <summary>
	''' Populate the individual logs with pertinent information and values.  
	''' </summary>
	''' <param name="proc">The name of the current procedure</param>
	''' <param name="errorInfo">Usage and stack information of the error or exception</param>
	''' <param name="displayedToUser">Did the user receive a message box or similar message</param>
	Private Sub DistributeToLogs(ByVal proc As String, _
								 ByVal errorInfo As ErrorLogWriter.ParsedError, _
								 ByVal displayedToUser As Boolean)

		' Used only when no message box is shown, because ShowError traces its own text.
		Dim fullMessage As String
		fullMessage = NetLog.LogStatement(proc, errorInfo.FullMessage, True)

		' Only write to the error log itself
		AppendErrorNode(errorInfo)

		' The error record is written in both cases; only the trace text differs. For exceptions,
		' the box carries the filtered stack, while FullMessage carries the complete trace.
		If displayedToUser Then ' A message box should be returned to the user
			ShowError(proc, errorInfo)
		Else
			NetLog.WriteToDetailAndSummary(fullMessage)
		End If

	End Sub

	''' <summary>
	''' Write the error description to the error log 
	''' </summary>
	''' <param name="ErrorNode">The description of the error</param>
	Private Sub AppendErrorNode(ByVal ErrorNode As ErrorLogWriter.ParsedError)
		' Each record goes to exactly one destination, never both.
		If UseSendTrace() Then
			SendTraceMessage(ErrorNode.ToString)
		Else
			WriteToDisk(ErrorNode.ToString)
		End If
	End Sub


	''' <summary>
	''' Represents information extracted from an exception or error message for entering into the error log XML file
	''' </summary>
	Private MustInherit Class ParsedError
		''' <summary>
		''' Filled by the subclasses; any field left as Nothing comes out as an empty tag in
		''' ToString.
		''' </summary>
		Protected m_ErrorNumber As String
		Protected m_LineNumber As String
		Protected m_Method As String
		Protected m_Module As String
		Protected m_Component As String

		Protected m_ErrorDescription As String
		Protected m_Severity As String
		Protected m_DisplayedToUser As String
		Public MustOverride ReadOnly Property FullMessage() As String

		Public Sub New()
		End Sub

		Public Sub New(ByVal severity As NetLog.ERROR_SEVERITY_TYPE, _
					   ByVal displayedToUser As Boolean)
			' CStr of an enum gives its numeric value, so the record holds a number rather than
			' the member name.
			m_Severity = CStr(severity)
			If displayedToUser Then
				m_DisplayedToUser = "Y"
			Else
				m_DisplayedToUser = "N"
			End If
		End Sub

		Public Property ErrorDescription() As String
			Get
				' The "Undefined" fallback applies only to this property; ToString reads the field
				' directly and writes a missing description as an empty tag.
				If IsNothing(m_ErrorDescription) Then
					Return "Undefined"
				Else
					Return m_ErrorDescription
				End If
			End Get
			Set(ByVal value As String)
				m_ErrorDescription = value
			End Set
		End Property

		''' <summary>
		''' The timestamp is taken when the record is rendered, not when the error object was built.
		''' Every record reports a count of 1.
		''' </summary>
		Public Overrides Function ToString() As String
			Return NodeStart("error", 1) & vbCrLf & _
					CompleteNode("firstOccurrence", DateTime.Now.ToString("MM/dd/yyyy HH:mm:ss"), 2) & vbCrLf & _
					CompleteNode("severity", m_Severity, 2) & vbCrLf & _
					CompleteNode("displayedToUser", m_DisplayedToUser) & vbCrLf & _
					CompleteNode("errorNumber", m_ErrorNumber, 2) & vbCrLf & _
					CompleteNode("errorDescription", m_ErrorDescription) & vbCrLf & _
					CompleteNode("component", m_Component, 2) & vbCrLf & _
					CompleteNode("module", m_Module, 2) & vbCrLf & _
					CompleteNode("member", m_Method, 2) & vbCrLf & _
					CompleteNode("lineNumber", m_LineNumber, 2) & vbCrLf & _
					CompleteNode("count", "1", 2) & vbCrLf & _
					NodeEnd("error", 1)
		End Function
		Private Function CompleteNode(ByVal nodeName As String, ByVal nodeValue As String, Optional ByVal nestLevel As Long = 0) As String
			Dim completeNodeText As String

			' Len of Nothing is 0, so both missing and empty values give a self-closing tag. Each
			' nest level indents 4 spaces: CompleteNode("severity", "2", 2) gives 8 spaces then
			' <severity>2</severity>.
			If Len(nodeValue) = 0 Then
				completeNodeText = Space(CInt(nestLevel * 4)) & "<" & nodeName & "/>"
			Else
				completeNodeText = Space(CInt(nestLevel * 4)) & "<" & nodeName & ">" & nodeValue & "</" & nodeName & ">"
			End If
			Return completeNodeText
		End Function

		Private Function NodeStart(ByVal nodeName As String, Optional ByVal nestLevel As Long = 0) As String
			Return Space(CInt(nestLevel * 4)) & "<" & nodeName & ">"
		End Function

		Private Function NodeEnd(ByVal nodeName As String, Optional ByVal nestLevel As Long = 0) As String
			Return Space(CInt(nestLevel * 4)) & "</" & nodeName & ">"
		End Function

	End Class

	''' <summary>
	''' Represents information and punctuation found in exceptions
	''' </summary>
	Private Class ParsedException
		Inherits ParsedError

		Private m_NonSystemStack As String
		Private m_StackTop As String

		Private m_Ex As Exception
		Private m_AdditionalMessage As String

		Sub New(ByVal ex As Exception, _
				ByVal severity As NetLog.ERROR_SEVERITY_TYPE, _
				ByVal displayedToUser As Boolean, _
				Optional ByVal additionalMessage As String = "")

			MyBase.New(severity, displayedToUser)

			m_Ex = ex
			ParseException(ex, additionalMessage)
		End Sub

		Private Sub ParseException(ByVal ex As Exception, ByVal additionalMessage As String)
			' The stack must be parsed first, because GetExceptionProcedure reads m_StackTop.
			ParseStack(ex)
			' Exceptions carry no error number of their own, so every one is recorded as -100.
			m_ErrorNumber = "-100"
			GetExceptionProcedure()

			' The record keeps only the filtered stack; FullMessage still uses the complete trace.
			m_ErrorDescription = ex.Message & vbCrLf & m_NonSystemStack

			If additionalMessage.Length > 0 Then
				m_ErrorDescription = additionalMessage & ": " & vbCrLf & m_ErrorDescription

				m_AdditionalMessage = additionalMessage
			Else
				m_AdditionalMessage = ""
			End If
		End Sub

		Private Sub ParseStack(ByVal ex As Exception)
			Dim stackParts As String()

			' Attempt to find relevant parts of the stack that make up the top of the stack trace
			stackParts = Split(ex.StackTrace, vbCrLf, , CompareMethod.Text)

			' The first line of the trace, the frame that raised the error, is used. A Nothing or
			' empty trace splits to one empty string, leaving the top, line number and procedure
			' fields empty.
			m_StackTop = ExceptionStackTop(stackParts)
			m_LineNumber = StackTopLineNumber(m_StackTop)

			m_NonSystemStack = NonSystemStack(stackParts).ToString()
		End Sub

		Private Sub GetExceptionProcedure()
			Dim parenLoc As Integer
			Dim procDetails As String
			Dim procDetailParts() As String

			' A frame reads "   at App.Form1.Save() in ...". Skipping the 3 leading spaces leaves
			' "at App.Form1.Save", giving method "Save", module "Form1" and, once "at " is
			' removed, component "App". With deeper namespaces only the last three dot parts are
			' kept. Without a parenthesis nothing is set.
			parenLoc = m_StackTop.IndexOf("(")
			If parenLoc > 0 Then
				procDetails = m_StackTop.Substring(3, parenLoc - 3)

				procDetailParts = procDetails.Split("."c)
				For i As Integer = procDetailParts.Length - 1 To 0 Step -1
					Select Case i
						Case procDetailParts.Length - 1
							m_Method = procDetailParts(i)
						Case procDetailParts.Length - 2
							m_Module = procDetailParts(i)
						Case procDetailParts.Length - 3
							m_Component = Replace(procDetailParts(i), "at ", "")
					End Select
				Next
			End If
		End Sub

		''' <summary>
		''' Strip the portion of the stack trace that was called out in this program
		''' The System part of the stack can be overly complicated for a programmer to decipher
		''' </summary>
		''' <param name="stackParts">The lines of the stack trace</param>
		''' <returns>The stack lines that are not System or Microsoft members</returns>
		Private Function NonSystemStack(ByVal stackParts() As String) As System.Text.StringBuilder
			Dim topStack As New StringBuilder("")

			For i As Integer = 0 To stackParts.Length - 1
				' Frames naming System or Microsoft, including Microsoft.VisualBasic, are dropped;
				' every other frame is kept in order.
				If Not IsSystemStackMember(stackParts(i)) Then
					If i = 0 Then
						' The first one
						topStack.Append(stackParts(i))
					Else
						topStack.Append(vbCrLf & stackParts(i))
					End If
				End If
			Next
			Return topStack
		End Function

		Private Function IsSystemStackMember(ByVal stackMember As String) As Boolean
			Dim isSystemMember As Boolean = False

			' String.Contains is ordinal, so this match is case-sensitive despite Option Compare
			' Text.
			If stackMember.Contains("at System.") Then
				isSystemMember = True
			ElseIf stackMember.Contains("at Microsoft.") Then
				isSystemMember = True
			End If
			Return isSystemMember
		End Function

		''' <summary>
		''' Parse the line number that raised the error out of the stack
		''' </summary>
		''' <param name="stackTop">The stack member that raised the error</param>
		''' <returns>The line number</returns>
		Private Function StackTopLineNumber(ByVal stackTop As String) As String
			Dim lineNumber As String
			Dim lineNumPos As Integer
			Dim lineNumberParts As String()

			Try
				lineNumPos = stackTop.LastIndexOf(":Line ", StringComparison.CurrentCultureIgnoreCase)
				lineNumberParts = stackTop.Substring(lineNumPos).Split(" "c)
				If lineNumberParts.Length = 2 Then
					lineNumber = lineNumberParts(1)
				Else
					lineNumber = ""
				End If
			Catch ex As Exception
				NetLog.GlobalTrace("DotNetTraceLibrary.ErrorLogWriter.ParsedException", "Error: " & ex.Message, NetLog.TRACE_LEVEL.NORMAL, True, False, NetLog.LOG_ENTRY_TYPE.Default)
				lineNumber = ""
			End Try
			Return lineNumber
		End Function

		Private Function ExceptionStackTop(ByVal stackParts() As String) As String
			Dim stackTop As String = ""
			Try
				stackTop = stackParts(0)
			Catch ex As Exception
				ApplicationEventLog.WriteEntry("DotNetTraceLibrary.ErrorLogWriter.StackTop" & vbTab & ex.Message)
				stackTop = ""
			Finally
				If IsNothing(stackTop) Then stackTop = ""
			End Try
			Return stackTop
		End Function

		''' <summary>
		''' Extra text inserted before message by the programmer
		''' </summary>
		''' <value>Not standard in exception</value>
		''' <remarks>Should convey context and purpose beyond the system message</remarks>
		Public ReadOnly Property AdditionalMessage() As String
			Get
				If IsNothing(m_AdditionalMessage) Then
					m_AdditionalMessage = ""
				End If
				Return m_AdditionalMessage
			End Get
		End Property

		''' <summary>
		''' The first few lines of the exception message, indicating the method that triggered the error
		''' </summary>
		''' <returns>First few lines of exception</returns>
		Public ReadOnly Property BriefMessage() As String
			Get
				If AdditionalMessage.Length > 0 Then
					Return AdditionalMessage & ":" & vbCrLf & _
						   m_Ex.Message & vbCrLf & _
						   "Occurred: " & m_StackTop

				Else
					Return m_Ex.Message & vbCrLf & _
						   "Occurred: " & m_StackTop
				End If
			End Get
		End Property

		Public Overrides ReadOnly Property FullMessage() As String
			Get
				Return BriefMessage() & vbCrLf & _
					   "Stack: " & vbCrLf & m_Ex.StackTrace
			End Get
		End Property

	End Class

	''' <summary>
	''' Represents predictably formatted error messages programatically thrown
	''' </summary>
	Private Class ParsedErrorMessage
		Inherits ParsedError

		''' <summary>
		''' Takes a traditional error message and extracts interesting information and returns the message untouched. If part of the message
		''' is fouled by a framework, the portion of the message that is important is extracted.  If an accidental error is thrown within a 
		''' framework like a Controller, the target project error message is extracted and informaton embedded in the error message is parsed.
		''' </summary>
		''' <param name="proc">Host procedure name</param>
		''' <param name="message">Error message thrown to the framework error handler (caught by the host procedure)</param>
		''' <param name="errorType">Error severity type</param>
		''' <param name="displayedToUser">Was the user shown a message box or similar application text prompting a response?</param>
		Sub New(ByVal proc As String, _
				ByVal message As String, _
				ByVal errorType As NetLog.ERROR_SEVERITY_TYPE, _
				ByVal displayedToUser As Boolean)

			MyBase.New(errorType, displayedToUser)
			ParseMessage(message)
			ParseProc(proc)
		End Sub

		Public Overrides ReadOnly Property FullMessage() As String
			Get
				Return m_ErrorDescription
			End Get
		End Property

		Private Sub ParseMessage(ByVal message As String)
			Dim colonPosition As Integer
			m_ErrorNumber = GetErrorNumber(message, colonPosition)
			m_ErrorDescription = message
			m_LineNumber = GetLineNumber(message, colonPosition)
		End Sub

		Private Function GetLineNumber(ByVal message As String, ByVal colonPosition As Integer) As String
			Dim lineNumber As String = "0"
			Dim lineNumberStart As Integer
			Dim lineNumberCtr As Long

			lineNumberStart = InStr(1, message, "The error occured at line:", CompareMethod.Text)
			' The phrase, spelling included, is 26 characters and matched without case. Adding 26
			' to its 1-based position and taking the rest also skips the space after the colon:
			' "The error occured at line: 42" gives "42". Without the phrase the result is "0".
			If lineNumberStart > 0 Then
				' Grab the line number by skipping the length of the substring "The error occured at line: "
				lineNumberStart = lineNumberStart + 26
				lineNumber = Trim(Right(message, Len(message) - lineNumberStart))
				' Only the leading digits are kept: "42 in Save" becomes "42", and text without
				' leading digits becomes empty.
				If Not IsNumeric(lineNumber) Then
					For lineNumberCtr = 1 To Len(lineNumber)
						If Not IsNumeric(Mid(lineNumber, CInt(lineNumberCtr), 1)) Then
							lineNumberCtr = lineNumberCtr - 1
							Exit For
						End If
					Next lineNumberCtr
					lineNumber = Mid(lineNumber, 1, CInt(lineNumberCtr))
				End If
			End If
			Return lineNumber
		End Function

		Private Function GetErrorNumber(ByVal message As String, ByRef colonPosition As Integer) As String
			Dim errorNumber As String = ""
			Dim errorNumberTemp As String
			Dim errorNumberLoc As Integer
			Dim nonNumberByte As Boolean
			Dim messageLength As Integer
			Dim currentByte As String

			Try

				' Only the first "Error " in the message is considered. If a word character is
				' glued in front of it, as in "(Error 5)" or "SubError 5", the result stays "0".
				errorNumberTemp = ""
				' Assume this is an Access error. Moving on.
				errorNumber = "0"

				' Find the error
				errorNumberLoc = InStr(1, message, "Error ", CompareMethod.Text)

				' No error number
				If errorNumberLoc = 0 Then Exit Try

				' It's part of a bigger word
				If errorNumberLoc > 1 AndAlso IsPartOfWord(Mid(message, errorNumberLoc - 1, 1)) Then Exit Try

				' The scan starts on the space after "Error". Leading spaces are skipped; after
				' the first non-space, either the next space or any character other than a digit
				' or '-' ends it. "Error 3021: No current record" gives "3021", and "Error #5"
				' gives "0".
				nonNumberByte = False

				messageLength = Len(message)

				' Scan from the start of the error position to the next colon or end
				' of the Message.
				For colonPosition = (errorNumberLoc + 5) To messageLength
					' Get the next byte
					currentByte = Mid(message, colonPosition, 1)

					If currentByte <> " " Then
						nonNumberByte = True
					ElseIf nonNumberByte Then
						Exit For
					End If

					' If the current byte is not a part of a number then break
					If Not PartOfNumber(currentByte) Then Exit For

					' Add this byte to the error number.
					If currentByte <> " " Then errorNumberTemp = errorNumberTemp & currentByte
				Next colonPosition

				If Len(errorNumberTemp) > 0 Then errorNumber = errorNumberTemp
				Exit Try
			Catch ex As Exception
				ApplicationEventLog.WriteEntry("DotNetTraceLibrary.ErrorLogWriter.ParsedErrorMessage" & vbTab & NetLog.ErrorMessage(ex))
				errorNumber = "0"
			Finally
				If IsNothing(errorNumber) Then errorNumber = "0"
			End Try
			Return errorNumber
		End Function

		Private Function PartOfNumber(ByVal character As String) As Boolean
			Select Case character
				Case "-", " "
					Return True
				Case Else
					Return IsNumeric(character)
			End Select
		End Function

		Private Function IsPartOfWord(ByVal previousCharacter As String) As Boolean
			On Error Resume Next
			' If the previous byte is a comma or blank 
			' then it is not a part of a word. Otherwise, 
			' assume it is.
			Select Case previousCharacter
				' Only these five characters separate words; letters, digits, brackets, quotes and
				' line breaks all count as part of a word.
				Case " ", ",", ".", "-", ":"
					' Part of a sentence
					IsPartOfWord = False
					Exit Function
			End Select

			' Not sentence punctuation
			IsPartOfWord = True

		End Function

		Private Sub ParseProc(ByVal proc As String)
			Dim procParts() As String
			Dim size As Integer

			' Only the last two dot parts are used: "App.Form1.Save" sets module "Form1" and
			' method "Save". A name without dots sets only the method.
			procParts = proc.Split("."c)
			size = procParts.Length - 1
			For i As Integer = size To 0 Step -1
				Select Case i
					Case size
						m_Method = procParts(i)
					Case size - 1
						m_Module = procParts(i)
				End Select
			Next
			' The component is always the running process name, never taken from proc.
			m_Component = Process.GetCurrentProcess().ProcessName
		End Sub
	End Class


End Class
