' Buffers log lines in memory and appends them in batches to one log file per queue type, chosen
' at construction. Callers add lines with AddToQueue from any thread and later call
' FlushQueueToDisk, which joins the buffered lines into one string and passes it to WriteToDisk.
' LogError skips the buffer and appends straight to the same file. All three lock on
' m_MessageArray, so buffered flushes and direct error writes never touch the file at the same
' time. Failures are reported to the application event log instead of being thrown to the caller.
Imports System.IO
Imports System.Text
Imports DotNetTraceLibrary


Public Class MessageQueue
    Implements IDisposable

    Private m_Disposed As Boolean = False


    ''' <summary>
    ''' The queue type picks both the target file, under Logs or Errors, and whether flushed lines
    ''' are also echoed to an attached debugger.
    ''' </summary>
    Enum MessageType
        Detail
        Summary
        [Error]
    End Enum

    Private Declare Sub OutputDebugString Lib "kernel32" Alias "OutputDebugStringA" (ByVal lpOutputString As String)

    Private m_MessageArray As New ArrayList
    ''' <summary>
    ''' m_TotalMessageLength estimates the size of the flushed text so the StringBuilder starts with
    ''' enough capacity; each flush resets it to zero.
    ''' </summary>
    Private m_LogPath As String, m_TotalMessageLength As Integer
    Private m_LogType As MessageType


    ''' <summary>
    ''' The path is built from AppPath and LogRoot: with LogRoot "Run1", a Summary queue writes to
    ''' AppPath\Logs\Run1Summary.log.
    ''' </summary>
    Public Sub New(ByVal QueueType As MessageType, ByVal CommandLineArgs As Arguments)

        With CommandLineArgs
            Select Case QueueType
                Case MessageType.Detail
                    m_LogPath = .AppPath & "\Logs\" & .LogRoot & ".log"

                Case MessageType.Summary
                    m_LogPath = .AppPath & "\Logs\" & .LogRoot & "Summary.log"

                Case MessageType.Error
                    m_LogPath = .AppPath & "\Errors\" & .LogRoot & "Errors.log"
            End Select

            m_LogType = QueueType

        End With
    End Sub

    Public Sub AddToQueue(ByVal statement As String, ByVal dataLen As Integer)
        SyncLock m_MessageArray
            m_MessageArray.Add(statement)

            ' Adds 2 for the vbCrLf appended to each line at flush time; dataLen comes from the
            ' caller and is not measured here.
            m_TotalMessageLength += dataLen + 2
        End SyncLock

    End Sub

    Public Sub FlushQueueToDisk()
        Try
            Dim messageBuffer As StringBuilder

            SyncLock m_MessageArray
                messageBuffer = New StringBuilder(m_TotalMessageLength)

                For Each Message As String In m_MessageArray
                    ' Each line is echoed to the debugger before the file write, so it still
                    ' appears there if the write then fails.
                    ODS(Message)
                    messageBuffer.Append(Message & vbCrLf)
                Next

                ' Clearing inside the lock puts each line in exactly one flush. The file write
                ' runs inside the lock too, so two flushes never open the file at once and their
                ' lines stay in order. If that write fails, the cleared lines are not queued again.
                m_MessageArray.Clear()

                m_TotalMessageLength = 0

                ' WriteToDisk catches and reports its own errors, so the Catch below only covers
                ' failures in the earlier steps.
                WriteToDisk(messageBuffer, m_LogPath)
            End SyncLock
        Catch ex As Exception
            ApplicationEventLog.WriteEntry(NetLog.ErrorMessage(ex))
        End Try
    End Sub

    Public Sub LogError(ByVal errorString As String)
        Try
            Try
                SyncLock m_MessageArray
                    ' Thread-safe error logging
                    Using errorLog As New StreamWriter(m_LogPath, True)
                        With errorLog
                            ' The string is written exactly as given, with no line break added, so
                            ' the caller must supply any separator.
                            .Write(errorString)
                            .Flush()
                            .Close()
                        End With
                    End Using
                End SyncLock
            Catch ex As Exception
                ' If writing to the event log also throws, the empty outer Catch absorbs it, so
                ' LogError never raises an exception.
                ApplicationEventLog.WriteEntry("MessageQueue.LogError encountered an error writing the following string: " & errorString & ControlChars.CrLf & "The error encountered was: " & ControlChars.CrLf & NetLog.ErrorMessage(ex))
            End Try
        Catch outerEx As Exception
        End Try

    End Sub

    Private Sub WriteToDisk(ByVal writeString As StringBuilder, ByVal filePath As String)
        Try
            ' An empty buffer leaves the file alone, so a flush with nothing queued does not
            ' create a file.
            If writeString.Length > 0 Then
                Using memWriter As New StreamWriter(filePath, True)

                    With memWriter
                        .Write(writeString)
                        .Flush()
                        .Close()
                    End With
                End Using
            End If

        Catch ex As Exception
            Dim exMessage As String = NetLog.ErrorMessage(ex)

            ApplicationEventLog.WriteEntry(exMessage)

            ODS(exMessage)
        End Try

    End Sub

    Private Sub ODS(ByVal message As String)
        ' Only Detail queues send text to the debugger; Summary and Error lines go to their file
        ' alone.
        If m_LogType = MessageType.Detail Then OutputDebugString(message)
    End Sub

    Public ReadOnly Property LogPath() As String
        Get
            Return m_LogPath
        End Get
    End Property

#Region " IDisposable "
    Sub Dispose() Implements System.IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ' NOTE: Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not m_Disposed Then
            If disposing Then
                m_MessageArray = Nothing
            End If
        End If
        m_Disposed = True
    End Sub
#End Region

End Class
