''' <summary>
''' Holds process-wide logging state and routes trace, summary and error calls to two LogWriter
''' instances and an ErrorLogWriter. An Init overload must set AppPath and LogRoot before
''' InitLogWriters runs, because each LogWriter builds its folder and file path from them in its
''' constructor. m_Initialized lets the first completed Init win, and every public logging entry
''' point runs the parameterless Init when nothing has completed yet. The parameterless Init leaves
''' m_IsEditScriptLog True, so LogWriter may send lines to a trace window it finds, while the
''' two-argument Init clears it so detail and summary lines go to disk.
''' </summary>
Public Module NetLog

    ''' <summary>
    ''' Severity codes:
    '''  1    fatal requires immediate attention
    '''  2    request received but not processed
    '''  3    request received but partially fulfilled
    '''  4    request received and completely fulfilled
    '''  5    for informational purposes only
    ''' </summary>
    Public Enum ERROR_SEVERITY_TYPE
        AbnormalTermination = 1         ' indicates a terminating error or exception, want to save info
        [Error] = 2                     ' indicates error handled gracefully, but some action taken
        WarningMessageBox = 3           ' indicates error handled gracefully and information provided to user via msg box
        Warning = 4                     ' indicates warning, no message provided to user, no functionality compromised
        Information = 5                 ' indicates no error, log as info so can track occurrence of event
        ' Other names that callers use for the levels above
        CRITICAL = AbnormalTermination
        HIGH = [Error]
        Failure = [Error]
        Medium = WarningMessageBox
        WARNING_MSG = WarningMessageBox
        NOT_SPECIFIED = Information
    End Enum

    Private Const cSessionStatsIniName As String = "Session.ini"
    ''' <summary>
    ''' Filled only by DebuggerObjectInitialized, and used late-bound, so its members are resolved
    ''' at run time.
    ''' </summary>
    Private m_objBradatroDbg As Object
    ''' <summary>
    ''' These three stay Nothing until InitLogWriters runs, which is why every logging entry point
    ''' checks m_Initialized first.
    ''' </summary>
    Private m_ErrorLog As ErrorLogWriter
    Private m_SummaryLog As LogWriter
    Private m_DetailLog As LogWriter
    Private m_AppName As String = ""
    Private m_AppPath As String = ""
    Private m_LogRoot As String = ""
    Private m_ComponentName As String = ""
    Private m_sSessionStatFile As String = ""
    ''' <summary>
    ''' Read by LogWriter.UseSendTrace; only the two-argument Init sets it to False.
    ''' </summary>
    Private m_IsEditScriptLog As Boolean = True
    ''' <summary>
    ''' Set only after the writers are built, so an Init that throws leaves it False and the next
    ''' logging call retries with the parameterless Init.
    ''' </summary>
    Private m_Initialized As Boolean = False

    Public Enum SESSION_STAT_TYPE
        SessionStartDate
        SessionEndDate
        SessionStartTime
        SessionEndTime
        Severity2Count
        Severity3Count
        Severity4Count
        Machine
        User
        LogName    ' name of the daily detail log
        Version
        Institution
        LastUploadTime
        LastUploadDate
        NumDictationsUploaded
        DictationMinutes
        ScriptComparisonLog
        CurrentDictation
        Realm
        URL
    End Enum

    Public Enum TRACE_LEVEL
        MINIMUM = 1
        NORMAL = 2
        DEBUG = 3
        HEAVYDEBUG = 4
        ' Other names that callers use for the levels above
        TRACE_L2 = NORMAL
        DETAILED = DEBUG
        Verbose = HEAVYDEBUG
    End Enum

    Public Enum LOG_ENTRY_TYPE
        [Default] = 1
        Information = [Default]         ' another name that callers use
        InitialPlaySilences = 2
        InitialAudioSpeed = 3
        StartPlay = 4
        StopPlay = 5
        ChangeAudioSpeed = 6
        ChangePlaySilence = 7
        StartHeaderEditor = 8
        EndHeaderEditor = 9
        StartCCListDialog = 10
        EndCCListDialog = 11
        StartTemplateRetriever = 12
        EndTemplateRetriever = 13
        StartHL7SearchRequest = 14
        EndHL7SearchRequest = 15
        StartHL7SearchDialog = 16
        EndHL7SearchDialog = 17
        KSBeforeFirstPlay = 18
        KSBetweenStartEnd = 19
        KSBetweenEndStart = 20
        KSBetweenEndUpload = 21
        InsertColonAndCap = 22
        InsertPeriodAndCap = 23
        CapitalizeAllSelected = 24
        InsertInlineContact = 25
        DictationRequested = 26
        DictationLoaded = 27
        CursorToRectangle = 28
        RectangoCursor = 29
        UploadDictation = 30
        SaveAndClose = 31
        Insertion = 32
        StartWorkqueueDialog = 33
        EndWorkqueueDialog = 34
        StartWorkqueueRefresh = 35
        EndWorkqueueRefresh = 36
        StartTransMetrics = 37
        EndTransMetrics = 38
        EditScriptVersion = 39
        ReviseQueueCols = 40
        EndReviseQueueCols = 41
        InsertComma = 42
        WorkqueueMode = 43
        KeyStroke = 44
        LowerCaseSelected = 45
        SplitDictation = 46
        StartNetScriptSearch = 47
        EndNetScriptSearch = 48
        LeftButtonDown = 49
        RightButtonDown = 50
        LeftButtonUp = 51
        RightButtonUp = 52
        ShowHelp = 53
        ResetHeader = 54
        ChangeHeaderFormat = 55
        ViewFeedbackLink = 56
        StartPause = 57
        EndPause = 58
        HeaderFieldClick = 59
        HeaderButtonClick = 60
        ContactDialogFieldClick = 61
        ContactDialogButtonClick = 62
        SearchDialogFieldClick = 63
        SearchDialogButtonClick = 64
        ShowHeaderSummary = 65
        MainWindowLosingFocus = 66
        MainWindowRegainingFocus = 67
        StartAddendumDialog = 68
        EndAddendumDialog = 69
        HeaderFieldGotFocus = 70
    End Enum

    ''' <summary>
    ''' The order matters: EditScriptLogRoot reads its file under AppPath, and InitLogWriters needs
    ''' both AppPath and LogRoot. The path is a fixed subfolder of the current user's
    ''' application-data folder.
    ''' </summary>
    Public Sub Init()
        If m_Initialized Then Return
        NetLog.AppPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\bradaTro\EditScriptMTV10"
        ' Reuses the root saved by an earlier run, so all runs append to the same set of log files
        ' until that file changes.
        NetLog.LogRoot = EditScriptLogRoot()
        InitLogWriters()
        NetLog.AppName = "EditScript MT"
        m_Initialized = True

    End Sub

    Public ReadOnly Property IsEditScriptLog() As Boolean
        Get
            Return m_IsEditScriptLog
        End Get
    End Property

    ''' <summary>
    ''' If Init throws, for example because a folder cannot be created, m_Initialized is still
    ''' False, so GlobalErrorsLog runs the parameterless Init, which moves AppPath to the
    ''' application-data folder before the error is written. The -1 severity is outside the named
    ''' levels.
    ''' </summary>
    Public Sub DefaultInit()
        Try
            Init(System.Environment.CurrentDirectory, GetNewLogRoot())

        Catch Ex As Exception
            GlobalErrorsLog("DotNetTraceLibrary.NetLog.DefaultInit", Ex, CType(-1, ERROR_SEVERITY_TYPE))
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Does nothing if any Init already completed, so a parameterless Init started lazily by an
    ''' earlier logging call keeps its paths and trace-window mode.
    ''' </summary>
    Public Sub Init(ByVal applicationDir As String, ByVal RootPortionOfLogName As String)
        If m_Initialized Then Return
        NetLog.AppPath = applicationDir
        NetLog.LogRoot = RootPortionOfLogName
        InitLogWriters()
        m_IsEditScriptLog = False
        m_Initialized = True

    End Sub

    Public Property AppName() As String
        Get
            ' Falls back to the process name on each read while no name has been set.
            If m_AppName.Length = 0 Then m_AppName = System.Diagnostics.Process.GetCurrentProcess.ProcessName
            Return m_AppName
        End Get
        Set(ByVal value As String)
            m_AppName = value
        End Set
    End Property

    ''' <summary>
    ''' Both accessors return Nothing until an Init has run.
    ''' </summary>
    Friend Function DetailLogWriter() As LogWriter
        Return m_DetailLog
    End Function

    Friend Function SummaryLogWriter() As LogWriter
        Return m_SummaryLog
    End Function

    ''' <summary>
    ''' Detail and summary writers share the Logs folder and differ only by file name; each
    ''' constructor creates its folder if missing.
    ''' </summary>
    Private Sub InitLogWriters()
        m_ErrorLog = New ErrorLogWriter()
        m_DetailLog = New LogWriter(LogWriter.LogType.Detail)
        m_SummaryLog = New LogWriter(LogWriter.LogType.Summary)
    End Sub


    ''' <summary>
    ''' Any failure to open or read the file, such as a first run with no file, yields a fresh
    ''' time-based root that is saved for later runs. An empty file gives a Nothing root, which VB
    ''' concatenation treats as empty, giving names such as ".log".
    ''' </summary>
    Private Function EditScriptLogRoot() As String
        Dim szString As String
        Dim oReader As IO.StreamReader

        Try
            oReader = New IO.StreamReader(NetLog.AppPath & "\CurrentLogRoot.txt")
            szString = oReader.ReadLine
            oReader.Close()

        Catch Ex As Exception
            szString = GetNewLogRoot()
            ' If this write throws inside the Catch, the exception leaves the parameterless Init
            ' before m_Initialized is set.
            WriteLogRoot(szString)

        End Try

        Return szString

    End Function


    Private Function GetNewLogRoot() As String
        ' Month abbreviation, day, 24-hour hour and minute, e.g. March 7 at 21:05 gives
        ' "Mar07_2105". The month text follows the current culture.
        Return Date.Now.ToString("MMMdd_HHmm")
    End Function

    Private Sub WriteLogRoot(ByVal logRoot As String)
        ' No append flag, so the file is overwritten and holds only the latest root. On a first
        ' run the folder may not exist yet.
        IO.Directory.CreateDirectory(NetLog.AppPath)
        Dim oWriter As New IO.StreamWriter(NetLog.AppPath & "\CurrentLogRoot.txt")
        oWriter.WriteLine(logRoot)
        oWriter.Close()
    End Sub

    Public Property AppPath() As String
        Get
            Return m_AppPath
        End Get
        Set(ByVal value As String)
            m_AppPath = value
        End Set
    End Property

    Public Property LogRoot() As String
        Get
            Return m_LogRoot
        End Get
        Set(ByVal value As String)
            m_LogRoot = value
        End Set
    End Property


    ''' <summary>
    ''' Only the detail log receives the line; LogWriter.WriteLine decides between the trace window
    ''' and the disk file.
    ''' </summary>
    Public Sub GlobalTrace(ByVal proc As String, ByVal msg As String, Optional ByVal traceLevel As TRACE_LEVEL = TRACE_LEVEL.NORMAL, Optional ByVal bWithTimeStamp As Boolean = True, Optional ByVal bLogEntryAndExit As Boolean = False, Optional ByVal eProductivityEvent As LOG_ENTRY_TYPE = LOG_ENTRY_TYPE.Default)

        If Not m_Initialized Then Init()

        m_DetailLog.WriteLine(LogStatement(proc, msg, bWithTimeStamp))

    End Sub

    ''' <summary>
    ''' Fields are tab-separated. With proc "Load", msg "ok" and no timestamp, the result is a tab,
    ''' the process name, a tab, "Load", a tab, then "ok", so the columns stay aligned either way.
    ''' </summary>
    Friend Function LogStatement(ByVal proc As String, ByVal msg As String, Optional ByVal withTimeStamp As Boolean = True) As String

        Dim sStamp As String

        sStamp = ""
        If withTimeStamp Then
            sStamp = Date.Now.ToString("MM-dd-yy HH:mm:ss.fff")
        End If

        Return sStamp & vbTab & System.Diagnostics.Process.GetCurrentProcess.ProcessName & vbTab & proc & vbTab & msg

    End Function


    ''' <summary>
    ''' Each writer may choose the trace window, where the message carries its own log type in
    ''' dwData (1 for detail, 2 for summary), so a receiver can tell the two copies apart.
    ''' </summary>
    Friend Sub WriteToDetailAndSummary(ByVal Statement As String)

        m_DetailLog.WriteLine(Statement)
        m_SummaryLog.WriteLine(Statement)

    End Sub

    ''' <summary>
    ''' The three overloads differ only in what they pass on; each initializes lazily, then hands
    ''' everything to the error writer.
    ''' </summary>
    Public Sub GlobalErrorsLog(ByVal Proc As String, ByVal Message As String, Optional ByVal errorType As ERROR_SEVERITY_TYPE = ERROR_SEVERITY_TYPE.Error, _
                                Optional ByVal displayToUser As Boolean = False)

        If Not m_Initialized Then Init()
        m_ErrorLog.WriteLine(Proc, Message, errorType, displayToUser)

    End Sub

    Public Sub GlobalErrorsLog(ByVal proc As String, ByVal ex As Exception, Optional ByVal errorType As ERROR_SEVERITY_TYPE = ERROR_SEVERITY_TYPE.Error, _
                                Optional ByVal displayToUser As Boolean = False)

        If Not m_Initialized Then Init()
        m_ErrorLog.WriteLine(proc, ex, errorType, displayToUser)

    End Sub

    Public Sub GlobalErrorsLog(ByVal proc As String, ByVal additionalMessage As String, ByVal ex As Exception, Optional ByVal errorType As ERROR_SEVERITY_TYPE = ERROR_SEVERITY_TYPE.Error, _
                                Optional ByVal displayToUser As Boolean = False)

        If Not m_Initialized Then Init()
        m_ErrorLog.WriteLine(proc, additionalMessage, ex, errorType, displayToUser)

    End Sub

    ''' <summary>
    ''' A Nothing ex throws here. An exception that was never thrown has no stack trace, which
    ''' concatenates as empty text.
    ''' </summary>
    Public Function ErrorMessage(ByVal ex As Exception) As String

        Return ex.Message & vbCrLf & "Stack Trace: " & vbCrLf & vbCrLf & ex.StackTrace

    End Function


    ''' <summary>
    ''' Unlike GlobalTrace, the same formatted line goes to both the detail and the summary log.
    ''' </summary>
    Public Sub GlobalSummaryLog(ByVal proc As String, ByVal msg As String, Optional ByVal traceLevel As TRACE_LEVEL = TRACE_LEVEL.NORMAL, Optional ByVal bWithTimeStamp As Boolean = True, _
                    Optional ByVal bLogEntryAndExit As Boolean = False, Optional ByVal eProductivityEvent As LOG_ENTRY_TYPE = LOG_ENTRY_TYPE.Default)
        If Not m_Initialized Then Init()

        WriteToDetailAndSummary(LogStatement(proc, msg, bWithTimeStamp))

    End Sub


    ''' <summary>
    ''' Caches the text before the first dot, so "Host.Tool" gives "Host". An empty process name
    ''' yields an empty result, which is recomputed on every call.
    ''' </summary>
    Private Function ComponentName() As String
        Dim Ar() As String

        If m_ComponentName.Length = 0 Then
            Ar = Split(System.Diagnostics.Process.GetCurrentProcess.ProcessName, ".")
            m_ComponentName = Ar(0)
        End If
        Return m_ComponentName

    End Function


    ''' <summary>
    ''' Creates the COM object by its ProgID. Any exception, from a missing registration or from
    ''' either late-bound call, is swallowed and gives False, so True means creation and both calls
    ''' returned without error.
    ''' </summary>
    Private Function DebuggerObjectInitialized() As Boolean
        Dim b As Boolean
        Try
            b = False
            m_objBradatroDbg = CreateObject("bradaTroDbgV8.clsDebug")
            If Not m_objBradatroDbg Is Nothing Then
                m_objBradatroDbg.Init(ComponentName)
                m_objBradatroDbg.ParseErrorsToDiagnose()
                b = True
            End If
        Catch

        End Try

        Return b
    End Function

End Module
