' Finds the monitor process's top-level window by its class and title, then posts that window a
' notification message that carries this process's id. The PM_ constants are message numbers above
' WM_USER that callers pass to PostMessageToMonitor. Each post looks the window up again through
' ProcMonHwnd, so a monitor that has restarted is still found. Lookup failures and exceptions are
' logged through NetLog instead of being thrown.
Imports Microsoft.Win32
Imports DotNetTraceLibrary

Module ProcmonCommunicator
    Public Const ESMTPROCMON_CRASHEVENT As String = "ESMTProcMonCrashEvent"

    Private Declare Function GetCurrentProcessId Lib "kernel32" () As Integer
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    Private Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Private Declare Function IsWindow Lib "user32" (ByVal hWnd As Integer) As Integer
    Private Const WM_USER = &H400

    Private Declare Function CreateEvent Lib "kernel32" Alias "CreateEventA" (ByVal lpEventAttributes As Integer, ByVal bManualReset As Integer, ByVal bInitialState As Integer, ByVal lpName As String) As Integer

    ''' <summary>
    ''' Message ids count up from WM_USER (&amp;H400), so PM_WINWORD is &amp;H401 and PM_MONITORMON
    ''' is &amp;H40D; the receiving window must use the same numbering.
    ''' </summary>
    Public Const PM_WINWORD = WM_USER + 1
    Public Const PM_ESMTSTATE = WM_USER + 2
    Public Const PM_DBR1 = WM_USER + 3
    Public Const PM_DBR2 = WM_USER + 4
    Public Const PM_DBR3 = WM_USER + 5
    Public Const PM_TMON1 = WM_USER + 6
    Public Const PM_TMON2 = WM_USER + 7
    Public Const PM_TMON3 = WM_USER + 8
    Public Const PM_EDITSCRIPTMT = WM_USER + 9
    Public Const PM_ESMTLOGGER = WM_USER + 10
    Public Const PM_ESMTTEMPLATE = WM_USER + 11
    Public Const PM_STARTMON = WM_USER + 12
    Public Const PM_MONITORMON = WM_USER + 13


    ''' <summary>
    ''' Tries two window class names with the same title and falls back to the second only when the
    ''' first handle is not a live window; the handle is returned through the function name and
    ''' stays 0 when neither lookup finds a window.
    ''' </summary>
    Private Function ProcMonHwnd() As Integer
        Try
            Dim winClassStr = "ThunderRT6FormDC"
            Dim winTitleStr = "ESMTProcMon"
            ProcMonHwnd = FindWindow(winClassStr, winTitleStr)
            If IsWindow(ProcMonHwnd) = 0 Then
                winClassStr = "ThunderFormDC"
                ProcMonHwnd = FindWindow(winClassStr, winTitleStr)
            End If
            If IsWindow(ProcMonHwnd) = 0 Then
                NetLog.GlobalErrorsLog("modProcMonMessages.ProcMonHwnd", "Unable to find ESMT Process Monitor window", NetLog.ERROR_SEVERITY_TYPE.Error, False)
            Else
                NetLog.GlobalTrace("modProcMonMessages.ProcMonHwnd", "Posting message to " & Hex(ProcMonHwnd), NetLog.TRACE_LEVEL.NORMAL, True, False, NetLog.LOG_ENTRY_TYPE.Information)
            End If
        Catch ex As Exception
            NetLog.GlobalErrorsLog("ESMTLogger.ProcmonCommunicator.ProcMonHwnd", ex, CType(-1, NetLog.ERROR_SEVERITY_TYPE), False)
        Finally

        End Try
    End Function


    Public Sub PostMessageToMonitor(ByVal uMsg As Long)
        Try
            NetLog.GlobalTrace("modProcMonMessages.PostMessageToMonitor", "Posting message " & uMsg, NetLog.TRACE_LEVEL.NORMAL, True, False, NetLog.LOG_ENTRY_TYPE.Information)
            ' wParam carries this process's id so the monitor can tell which process sent the
            ' message, and lParam is always 0. PostMessage returns without waiting for the monitor
            ' to handle the message.
            PostMessage(ProcMonHwnd(), uMsg, GetCurrentProcessId(), 0)
        Catch ex As Exception
            NetLog.GlobalErrorsLog("ESMTLogger.ProcmonCommunicator.PostMessageToMonitor", ex, CType(-1, NetLog.ERROR_SEVERITY_TYPE), False)
        Finally

        End Try
    End Sub

End Module
