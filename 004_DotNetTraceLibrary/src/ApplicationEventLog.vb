''' <summary>
''' A module for facilitating writing to the Application Event Log
''' </summary>
Public Module ApplicationEventLog
	Private m_EventLog As EventLog
	Private m_Initialized As Boolean = False
	Private m_EventSource As String = "EditScriptMT"

	''' <summary>
	''' Initializes the event log with the default source if it hasn't been done already.
	''' </summary>
	''' <remarks>Called automatically by WriteEntry when the event log is not initialized yet.</remarks>
	Public Sub Init()
		' Only the first successful call takes effect; later calls, with or without a source name,
		' keep the source already set.
		If m_Initialized Then Return
		SourceEventLog()
		' Set only after setup succeeds, so a failed setup is tried again on the next write.
		m_Initialized = True
	End Sub

	''' <summary>
	''' Initializes the event log if it hasn't been done already.
	''' </summary>
	''' <param name="sourceName">The source to display for events in this event log.</param>
	Public Sub Init(ByVal sourceName As String)
		If m_Initialized Then Return
		m_EventSource = sourceName
		SourceEventLog()
		m_Initialized = True
	End Sub

	''' <summary>
	''' Source the event log
	''' </summary>
	Private Sub SourceEventLog()
		If Not EventLog.SourceExists(m_EventSource) Then
			EventLog.CreateEventSource(m_EventSource, "Application")
		End If
		m_EventLog = New EventLog()
		m_EventLog.Source = m_EventSource
	End Sub


	Public Sub WriteEntry(ByVal entry As String)
		Try
			' Errors from creating the source are swallowed here as well, so writing an entry
			' never raises to the caller.
			If Not m_Initialized Then Init()  ' If the event log wasn't created, set it up
			m_EventLog.WriteEntry(entry)
		Catch ex As Exception
			' Ignore exceptions in writing to the event log
		End Try
	End Sub


End Module
