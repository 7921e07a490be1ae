Imports System.Runtime.InteropServices

''' <summary>
''' One instance per log type. Each line goes either to the editor's trace window or is appended to
''' this writer's file.
''' </summary>
Friend Class LogWriter

    Private Const WM_COPYDATA As Integer = &H4A
    ' Message structure

    <StructLayout(LayoutKind.Sequential)> _
    Private Structure CopyDataStruct

        Public dwData As IntPtr
        'data to send

        Public cbData As Integer
        'length of that data

        Public lpData As Integer
        'pointer to the data
    End Structure

    ' External calls
    Private Declare Sub OutputDebugString Lib "kernel32" Alias "OutputDebugStringA" (ByVal lpOutputString As String)
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As IntPtr) As Integer
    ' The class name goes as a plain string, so Nothing reaches FindWindowA as NULL.
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    Private Declare Function IsWindow Lib "user32" Alias "IsWindow" (ByVal hwnd As Integer) As Integer
    Private Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer

    ' Constructors ====================================================================
    Public Sub New(ByVal typeOfLog As LogType)
        ' The directory and name must be set before the path is built. The directory is created
        ' here, so construction throws if it cannot be made.
        SetLogNameAndDir(typeOfLog)
        VerifyDirectoryExistence()
        m_LogPath = m_LogDir & "\" & m_LogName
        NetLogType = typeOfLog
    End Sub


    ' Private Member Variables =================================================================
    Private m_LogPath As String = ""
    Private m_LogDir As String = ""
    Private m_LogName As String = ""
    Private m_NetLogType As LogType
    Private m_hWndGlobalTrace As Integer
    Private m_GlobalTraceWndCaption As String

    ' Enums ==================================================================================
    Public Enum LogType
        Detail = 1
        Summary = 2
        [Error] = 3
    End Enum

    ' Private Functions ========================================================================
    Private Sub SetLogNameAndDir(ByVal typeOfLog As LogType)
        Select Case typeOfLog
            Case LogType.Detail
                m_LogDir = NetLog.AppPath & "\Logs"
                m_LogName = NetLog.LogRoot & ".log"
            Case LogType.Summary
                m_LogDir = NetLog.AppPath & "\Logs"
                m_LogName = NetLog.LogRoot & "Summary.log"
            Case LogType.Error
                ' This directory ends with a backslash, so the built path has a doubled separator,
                ' which Windows path handling accepts.
                m_LogDir = NetLog.AppPath & "\Errors\"
                m_LogName = NetLog.LogRoot & "Error.log"
        End Select
    End Sub

    Public Property LogDir() As String
        Get
            Return Me.m_LogDir
        End Get
        Set(ByVal value As String)
            Me.m_LogDir = value
        End Set
    End Property

    Private Sub VerifyDirectoryExistence()
        If Not IO.Directory.Exists(m_LogDir) Then
            IO.Directory.CreateDirectory(m_LogDir)
        End If
    End Sub

    ' Public Functions =========================================================================

    Public Property NetLogType() As LogType
        Get
            Return Me.m_NetLogType
        End Get
        Set(ByVal value As LogType)
            Me.m_NetLogType = value
        End Set
    End Property

    ''' <summary>
    ''' The target is chosen per line. Opening or closing the trace window switches output mid-run
    ''' without a restart.
    ''' </summary>
    Public Overridable Sub WriteLine(ByVal message As String)
        If UseSendTrace() Then
            SendTraceMessage(message)
        Else
            WriteToDisk(message)
        End If
    End Sub

    ''' <summary>
    ''' The file is opened in append mode and closed for every line, so no handle stays open between
    ''' writes. A write failure shows a message box instead of throwing to the caller.
    ''' </summary>
    Protected Sub WriteToDisk(ByVal message As String)
        Dim srFile As IO.StreamWriter = Nothing
        Dim Msg As String = ""

        Try
            Msg = "LogWriter.WriteToDisk" & "(" & m_LogName & ")" & vbTab & message
            OutputDebugString(Msg)
            srFile = New IO.StreamWriter(m_LogPath, True)
            srFile.WriteLine(message)
        Catch Ex As Exception
            MsgBox("Error writing to the EditScript log: " & Me.m_LogPath & vbCrLf & Ex.Message)
        Finally
            If Not srFile Is Nothing Then srFile.Close()
        End Try
    End Sub

    Private Function ESMTGlobalTraceWindow() As Integer
        Dim lphwndGlobalTrace As Integer = 0

        ' First, check the existing handle -- if it is a valid window, then verify hWnd has not changed
        If IsWindow(m_hWndGlobalTrace) <> 0 And _
            WindowCaption(m_hWndGlobalTrace) = m_GlobalTraceWndCaption Then

            lphwndGlobalTrace = m_hWndGlobalTrace

            ' Don't have a good handle -- try another method.
        Else
            ' ESMT window handle failed to get a valid handle
            ' try to find the handle for that ESMT window
            m_hWndGlobalTrace = FindWindow(Nothing, "GlobalTracer - EditScriptMT")

            ' Did found the ESMT window.
            If IsWindow(m_hWndGlobalTrace) Then
                m_GlobalTraceWndCaption = "GlobalTracer - EditScriptMT"
                lphwndGlobalTrace = m_hWndGlobalTrace
            End If
        End If
        ' Zero means no trace window, so the caller falls back to disk.
        Return lphwndGlobalTrace
    End Function

    Private Function WindowCaption(ByVal hWnd As Integer) As String
        Dim sLPStr As String
        Dim nRes As Long
        Dim sStr As String

        ' The caption is read into a 256-character buffer, so longer captions are cut. "***NONE"
        ' stands for no text.
        sLPStr = New String(vbNullChar, 256)
        nRes = GetWindowText(hWnd, sLPStr, 256)
        If nRes > 0 Then
            sStr = Left(sLPStr, nRes)
        Else
            sStr = "***NONE"
        End If
        Return sStr
    End Function

    Protected Function UseSendTrace() As Boolean

        ' for pairs end is not where the trace window is. it is on the senderside and receiver side of the pair.
        ' for dictationplayer to editscript; prog is talking to same machin as senderside
        Return (NetLog.IsEditScriptLog AndAlso ESMTGlobalTraceWindow() <> 0)
    End Function

    Protected Sub SendTraceMessage(ByVal message As String)
        Dim CopyData As CopyDataStruct
        CopyData = New CopyDataStruct
        ' dwData carries the log type so the receiver can tell detail lines from summary lines.
        CopyData.dwData = m_NetLogType
        CopyData.cbData = message.Length
        CopyData.lpData = Marshal.AllocCoTaskMem(message.Length)
        Marshal.FreeCoTaskMem(CopyData.lpData)
        CopyData.lpData = Marshal.StringToCoTaskMemAnsi(message)
        Dim lpData As IntPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(CopyData))
        Marshal.StructureToPtr(CopyData, lpData, True)
        ' WM_COPYDATA with SendMessage blocks until the trace window has handled the message, so
        ' both buffers can be freed once it returns.
        LogWriter.SendMessage(m_hWndGlobalTrace, WM_COPYDATA, 0, lpData)
        Marshal.FreeCoTaskMem(CopyData.lpData)
        Marshal.FreeCoTaskMem(lpData)
    End Sub


End Class
