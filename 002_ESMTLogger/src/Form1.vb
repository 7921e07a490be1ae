Imports System.Xml
Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Hidden form that receives trace text from other processes through WM_COPYDATA and sorts it into
''' three queues by the dwData code, while a background thread flushes the queues about once a
''' second until closing clears its flag.
''' </summary>
Public Class Form1
    Private Const WM_USER As Integer = 1024
    Private Const ESMT_NOTIFYPROCMON As Integer = WM_USER + 1
    Private Const WM_COPYDATA As Integer = &H4A
    ''' <summary>
    ''' Mirrors the native COPYDATASTRUCT layout so Marshal.PtrToStructure can read the block LParam
    ''' points to; dwData carries the trace type, 1 detail, 2 summary or 3 error, matching
    ''' TRACE_TYPE.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Private Structure CopyDataStruct
        Public dwData As IntPtr
        Public cbData As Integer
        Public lpData As IntPtr
    End Structure
    Private m_DetailLog As MessageQueue
    Private m_SummaryLog As MessageQueue
    Private m_ErrorLog As MessageQueue

    Private WriteThread As Threading.Thread
    Private m_ContinueWritingTraceStatements As Boolean = True
    Private m_DetailLogPath As String
    Private m_SummaryLogPath As String
    Private m_sErrorLogPath As String
    Private m_TotalDetailTraceLength As Integer = 0
    Private m_TotalSummaryTraceLength As Integer = 0
    Private m_WriteStream As IO.StreamWriter = Nothing
    Private Declare Sub OutputDebugString Lib "kernel32" Alias "OutputDebugStringA" (ByVal lpOutputString As String)
    Private m_CommandLine As Arguments
    Private Enum TRACE_TYPE
        DetailTrace = 1
        SummaryTrace = 2
        ErrorTrace = 3
    End Enum
    Public Sub New()
        InitializeComponent()
        Visible = False
    End Sub

    Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
        Select Case msg.Msg
            Case ESMT_NOTIFYPROCMON
                ProcmonCommunicator.PostMessageToMonitor(ProcmonCommunicator.PM_ESMTLOGGER)
            Case WM_COPYDATA
                Try
                    ' The sender's data is only valid while this message is handled, so QueueData
                    ' copies the text out before returning; WParam carries the XML flag, and only
                    ' its string form "1" turns formatting on.
                    Dim cd As CopyDataStruct = CType(Marshal.PtrToStructure(msg.LParam, GetType(CopyDataStruct)), CopyDataStruct)
                    Me.QueueData(cd, msg.WParam.ToString)
                Catch ex As Exception
                    DotNetTraceLibrary.ApplicationEventLog.WriteEntry(ex.Message & ex.ToString)
                    MsgBox(ex.Message & ": " & ex.ToString(), MsgBoxStyle.Exclamation)
                End Try
        End Select
        MyBase.WndProc(msg)
    End Sub

    Private Sub QueueData(ByVal cds As CopyDataStruct, ByVal formatAsXML As String)
        ' An empty payload is dropped, and so is any dwData other than 1, 2 or 3.
        If cds.cbData > 0 Then
            Dim msg As String
            ' cbData is a byte count read as ANSI text, and the same count is passed to the queue
            ' as the message length.
            msg = Marshal.PtrToStringAnsi(cds.lpData, cds.cbData)
            If formatAsXML = "1" Then
                Try
                    Dim xmlData As String
                    Dim xmlText As String

                    ' The text from the XML declaration onward is replaced by its indented form,
                    ' and the prefix is kept. If there is no declaration, IndexOf returns -1,
                    ' Substring throws, and the message is queued unformatted.
                    xmlText = msg.Substring(msg.IndexOf("<?xml version=""1.0""?>"))
                    xmlData = XMLFormat(xmlText)

                    msg = msg.Substring(0, msg.IndexOf("<?xml version=""1.0""?>")) & xmlData
                Catch ex As Exception
                    DotNetTraceLibrary.ApplicationEventLog.WriteEntry(ex.Message & ex.ToString)

                End Try
            End If
            Select Case cds.dwData
                Case 1
                    m_DetailLog.AddToQueue(msg, cds.cbData)
                Case 2
                    m_SummaryLog.AddToQueue(msg, cds.cbData)
                Case 3
                    m_ErrorLog.AddToQueue(msg, cds.cbData)
            End Select
        End If
    End Sub
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        OutputDebugString("ESMTLogger.Form1.Form1_Load:" & vbTab & "Entering sub")

        Me.Hide()

        m_CommandLine = New Arguments()
        Me.Text = Caption(m_CommandLine.AppName)
        ' All three queues receive the same parsed arguments.
        m_DetailLog = New MessageQueue(MessageQueue.MessageType.Detail, m_CommandLine)
        m_SummaryLog = New MessageQueue(MessageQueue.MessageType.Summary, m_CommandLine)
        m_ErrorLog = New MessageQueue(MessageQueue.MessageType.Error, m_CommandLine)
        WriteThread = New Threading.Thread(AddressOf WriteThreadProc)

        ' The writer thread starts only after the queues it flushes have been assigned.
        WriteThread.Start()

    End Sub
    Private Function Caption(ByVal application As String) As String
        If application.Length > 0 Then
            ' For example, the caption "Log" with the application "App" gives "Log - App".
            Return Me.Text & " - " & application
        Else
            Return Me.Text
        End If
    End Function

    Private Sub WriteThreadProc()
        Try
            ' The flag is checked before each one-second sleep and flush, so stopping takes up to
            ' a second, and the flush after the loop writes anything queued meanwhile.
            While m_ContinueWritingTraceStatements
                Threading.Thread.Sleep(1000)
                Try
                    Me.FlushQueues()
                Catch ex As Exception
                    ' A failed flush is reported into the detail and summary logs, and the loop
                    ' keeps running.
                    Me.LogError("Form1.WriteThreadProc Error: " & ex.Message & vbNewLine & ex.StackTrace)
                End Try
            End While
            Me.FlushQueues()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub FlushQueues()
        ' Go through the list of log strings and write them out to disk
        m_DetailLog.FlushQueueToDisk()
        m_SummaryLog.FlushQueueToDisk()
        m_ErrorLog.FlushQueueToDisk()
    End Sub

    Private Sub LogError(ByVal errString As String)
        Try
            ' Log errors to both detail and summary errors, so that people will see it in either
            ' output mode
            m_DetailLog.LogError(errString)
            m_SummaryLog.LogError(errString)
        Catch ex As Exception
        End Try
    End Sub

    Public Property ContinueWritingTraceStatements() As Boolean
        Get
            Return m_ContinueWritingTraceStatements
        End Get
        Set(ByVal Value As Boolean)
            m_ContinueWritingTraceStatements = Value
        End Set
    End Property

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        OutputDebugString("Form1_FormClosing")
        Me.FlushQueues()
        ' Flushes on the UI thread, then clears the flag; the writer thread then leaves its loop
        ' and flushes once more.
        m_ContinueWritingTraceStatements = False
    End Sub

    Private Sub Form1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
    End Sub

    Private Sub Form1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
    End Sub


    Private Function XMLFormat(ByVal unformattedXml As String) As String


        Try


            Dim xmlOutput As New XmlDocument()
            ' With no resolver set, external references in the incoming XML are not fetched while
            ' loading.
            xmlOutput.XmlResolver = Nothing

            xmlOutput.LoadXml(unformattedXml)

            Dim stringBuilder As New StringBuilder
            Dim xmlWriterSettings As New XmlWriterSettings()

            xmlWriterSettings.Indent = True

            Dim xmlTextWriter As XmlWriter = XmlWriter.Create(stringBuilder, xmlWriterSettings)

            xmlOutput.WriteTo(xmlTextWriter)

            xmlTextWriter.Flush()

            Return stringBuilder.ToString

        Catch ex As Exception

            DotNetTraceLibrary.ApplicationEventLog.WriteEntry(ex.Message & ": " & ex.ToString)
            ' On any parse or write error, the caller gets this explanatory text with the raw XML
            ' in place of the formatted XML, so the message is still queued.
            XMLFormat = "ESMTLogger.Form1.XMLFormat: Error while formatting the XML as below :" & vbNewLine & vbNewLine & "Error :" & ex.Message & vbNewLine & vbNewLine & "XML : " & unformattedXml


        End Try

    End Function

End Class
