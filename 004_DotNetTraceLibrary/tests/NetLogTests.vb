Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' NetLog keeps its state per process (the first Init wins), so each case runs in an AppDomain of
''' its own, with its folder handed over as domain data.
''' </summary>
Public Class NetLogTests

    ''' <summary>
    ''' Each case gets a fresh, uniquely named temporary folder, so lines from other cases do not
    ''' mix into the lines a case counts.
    ''' </summary>
    Private Shared Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "netlog-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>
    ''' The new domain's base is the test assembly's folder, so it can load the test and library
    ''' assemblies. The folder travels as domain data because the callback runs in the other domain.
    ''' Unloading in Finally drops NetLog's state even when an assert throws.
    ''' </summary>
    Private Shared Sub InOwnDomain(ByVal dir As String, ByVal body As CrossAppDomainDelegate)
        Dim setup As New AppDomainSetup()
        setup.ApplicationBase = Path.GetDirectoryName(GetType(NetLogTests).Assembly.Location)
        Dim domain As AppDomain = AppDomain.CreateDomain("NetLog", Nothing, setup)
        Try
            domain.SetData("dir", dir)
            domain.DoCallBack(body)
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

    ''' <summary>
    ''' Read inside the child domain: the value InOwnDomain set before DoCallBack.
    ''' </summary>
    Private Shared ReadOnly Property Folder As String
        Get
            Return CStr(AppDomain.CurrentDomain.GetData("dir"))
        End Get
    End Property

    ''' <summary>
    ''' Joins the parts under the case's folder. For example, Lines("Logs", "root.log") reads
    ''' Folder\Logs\root.log.
    ''' </summary>
    Private Shared Function Lines(ByVal ParamArray parts() As String) As String()
        Return File.ReadAllLines(Path.Combine(Folder, Path.Combine(parts)))
    End Function

    <Fact>
    Public Sub GlobalTraceAppendsATabSeparatedLineToTheDetailLog()
        InOwnDomain(NewFolder(), AddressOf TraceTwice)
    End Sub

    ''' <summary>
    ''' The detail log is Logs\&lt;root&gt;.log. A plain trace goes only there, so no summary file
    ''' appears.
    ''' </summary>
    Private Shared Sub TraceTwice()
        NetLog.Init(Folder, "root")
        NetLog.GlobalTrace("App.Form1.Save", "first")
        ' False here drops the time stamp, which leaves the first column empty.
        NetLog.GlobalTrace("App.Form1.Save", "second", NetLog.TRACE_LEVEL.NORMAL, False)
        Dim detail() As String = Lines("Logs", "root.log")
        Assert.Equal(2, detail.Length)
        ' Four tab-separated columns: stamp, process name, proc and message.
        Dim cols() As String = detail(0).Split(ControlChars.Tab)
        Assert.Equal(4, cols.Length)
        ' The stamp is three two-digit date fields, then hours, minutes and seconds, then
        ' three-digit milliseconds.
        Assert.Matches("^\d\d-\d\d-\d\d \d\d:\d\d:\d\d\.\d\d\d$", cols(0))
        Assert.Equal(Process.GetCurrentProcess().ProcessName, cols(1))
        Assert.Equal("App.Form1.Save", cols(2))
        Assert.Equal("first", cols(3))
        ' Without a stamp the line still starts with its tab.
        Assert.StartsWith(ControlChars.Tab & Process.GetCurrentProcess().ProcessName, detail(1))
        Assert.False(File.Exists(Path.Combine(Folder, "Logs", "rootSummary.log")))
    End Sub

    <Fact>
    Public Sub GlobalSummaryLogWritesToTheDetailAndSummaryLogs()
        InOwnDomain(NewFolder(), AddressOf SummaryOnce)
    End Sub

    ''' <summary>
    ''' A summary line goes to both the detail and summary logs, and Single checks that each file
    ''' holds just this one line.
    ''' </summary>
    Private Shared Sub SummaryOnce()
        NetLog.Init(Folder, "root")
        NetLog.GlobalSummaryLog("App.Main", "summary line")
        Assert.EndsWith(ControlChars.Tab & "summary line", Lines("Logs", "root.log").Single())
        Assert.EndsWith(ControlChars.Tab & "summary line", Lines("Logs", "rootSummary.log").Single())
    End Sub

    <Fact>
    Public Sub GlobalErrorsLogWithAMessageWritesAParsedErrorRecord()
        InOwnDomain(NewFolder(), AddressOf ErrorMessageRecord)
    End Sub

    Private Shared Sub ErrorMessageRecord()
        NetLog.Init(Folder, "root")
        ' The error number is taken after "Error " (3021) and the line number after "line: " (42).
        ' The proc App.Form1.Save splits into module Form1 and member Save, while the component is
        ' the process name.
        Dim message As String = "Error 3021: No current record. The error occured at line: 42 in Save"
        NetLog.GlobalErrorsLog("App.Form1.Save", message, NetLog.ERROR_SEVERITY_TYPE.Warning, False)
        Dim record As String = String.Join(vbLf, Lines("Errors", "rootError.log"))
        Assert.Matches("^\s*<error>", record)
        ' Warning is written as severity 4, and False is written as displayedToUser N.
        Assert.Contains("<severity>4</severity>", record)
        Assert.Contains("<displayedToUser>N</displayedToUser>", record)
        Assert.Contains("<errorNumber>3021</errorNumber>", record)
        Assert.Contains("<lineNumber>42</lineNumber>", record)
        Assert.Contains("<component>" & Process.GetCurrentProcess().ProcessName & "</component>", record)
        Assert.Contains("<module>Form1</module>", record)
        Assert.Contains("<member>Save</member>", record)
        Assert.Contains("<errorDescription>" & message & "</errorDescription>", record)
        ' The message is traced to the detail and summary logs too.
        Assert.EndsWith(ControlChars.Tab & message, Lines("Logs", "root.log").Single())
        Assert.EndsWith(ControlChars.Tab & message, Lines("Logs", "rootSummary.log").Single())
    End Sub

    <Fact>
    Public Sub ErrorNumbersAndLineNumbersFollowTheMessageRules()
        InOwnDomain(NewFolder(), AddressOf MessageRules)
    End Sub

    Private Shared Sub MessageRules()
        NetLog.Init(Folder, "root")
        NetLog.GlobalErrorsLog("Save", "SubError 5 happened")
        NetLog.GlobalErrorsLog("Save", "Error #5 happened")
        NetLog.GlobalErrorsLog("Save", "nothing to parse")
        ' All three records are appended to one error file, so each count of 3 means every record
        ' matched.
        Dim records As String = File.ReadAllText(Path.Combine(Folder, "Errors", "rootError.log"))
        ' A glued word and a non-number give 0, as does a message without "Error ".
        Assert.Equal(3, Regex.Matches(records, "<errorNumber>0</errorNumber>").Count)
        Assert.Equal(3, Regex.Matches(records, "<lineNumber>0</lineNumber>").Count)
        ' The default severity is Error (2); a proc without dots sets only the member.
        Assert.Equal(3, Regex.Matches(records, "<severity>2</severity>").Count)
        Assert.Equal(3, Regex.Matches(records, "<module/>").Count)
    End Sub

    <Fact>
    Public Sub GlobalErrorsLogWithAThrownExceptionWritesItsRecord()
        InOwnDomain(NewFolder(), AddressOf ExceptionRecord)
    End Sub

    ''' <summary>
    ''' When an exception is given, the error number is -100 and the description is the message, a
    ''' colon, a line break, then the exception's message.
    ''' </summary>
    Private Shared Sub ExceptionRecord()
        NetLog.Init(Folder, "root")
        Try
            Throw New InvalidOperationException("disk gone")
        Catch ex As Exception
            NetLog.GlobalErrorsLog("App.Form1.Save", "While saving", ex, NetLog.ERROR_SEVERITY_TYPE.Error, False)
        End Try
        Dim record As String = File.ReadAllText(Path.Combine(Folder, "Errors", "rootError.log"))
        Assert.Contains("<errorNumber>-100</errorNumber>", record)
        Assert.Contains("<severity>2</severity>", record)
        Assert.Matches("<errorDescription>While saving: \r?\ndisk gone", record)
        ' The member comes from the exception's stack trace, which names the method where it was
        ' thrown, not from the proc argument.
        Assert.Matches("<member>ExceptionRecord\s*</member>", record)
        Assert.Contains("While saving:", File.ReadAllText(Path.Combine(Folder, "Logs", "root.log")))

        ' A trace as Windows writes it: the record names the innermost frame.
        NetLog.GlobalErrorsLog("App.Form1.Save", "", New WindowsTraceException(), NetLog.ERROR_SEVERITY_TYPE.Error, False)
        record = File.ReadAllText(Path.Combine(Folder, "Errors", "rootError.log"))
        Assert.Matches("<module>Orders\s*</module>\s*<member>Save\s*</member>\s*<lineNumber>12\s*</lineNumber>", record)
    End Sub

    ''' <summary>
    ''' Overrides StackTrace with two fixed frames, innermost first, in the "at X in file:line N"
    ''' form.
    ''' </summary>
    Private Class WindowsTraceException
        Inherits Exception
        Public Overrides ReadOnly Property StackTrace As String
            Get
                Return "   at App.Orders.Save() in C:\src\Orders.vb:line 12" & vbCrLf & "   at App.Form1.Button1_Click() in C:\src\Form1.vb:line 40"
            End Get
        End Property
    End Class

    <Fact>
    Public Sub TheFirstInitWins()
        InOwnDomain(NewFolder(), AddressOf InitTwice)
    End Sub

    ''' <summary>
    ''' The second Init, with another folder and root, changes nothing. The trace lands in the first
    ''' root's log, AppPath stays the first folder, and an explicit Init is not the editor's log.
    ''' </summary>
    Private Shared Sub InitTwice()
        NetLog.Init(Folder, "root")
        NetLog.Init(Path.Combine(Folder, "other"), "other")
        NetLog.GlobalTrace("P", "x")
        Assert.Equal(Folder, NetLog.AppPath)
        Assert.Single(Lines("Logs", "root.log"))
        Assert.False(NetLog.IsEditScriptLog)
    End Sub

    <Fact>
    Public Sub TheParameterlessInitReusesTheSavedLogRoot()
        ' Environment variables are process-wide, so the child domain sees XDG_CONFIG_HOME set
        ' here. The editor folder under it holds the saved root file.
        Dim dir As String = NewFolder()
        Dim appPath As String = Path.Combine(dir, "bradaTro", "EditScriptMTV10")
        Directory.CreateDirectory(appPath)
        File.WriteAllLines(Path.Combine(appPath, "CurrentLogRoot.txt"), {"Saved1", "Older"})
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", dir)
        InOwnDomain(appPath, AddressOf TraceWithoutInit)
        ' Only the first line, Saved1, names the log. This check runs after the child domain has
        ' been unloaded.
        Assert.True(File.Exists(Path.Combine(appPath, "Logs", "Saved1.log")))
    End Sub

    <Fact>
    Public Sub TheParameterlessInitSavesANewRootWhenNoneIsSaved()
        Dim dir As String = NewFolder()
        ' A first run: the editor's folder does not exist yet.
        Dim appPath As String = Path.Combine(dir, "bradaTro", "EditScriptMTV10")
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", dir)
        InOwnDomain(appPath, AddressOf TraceWithoutInit)
        ' The new root is saved as the only line of CurrentLogRoot.txt, and the missing editor
        ' folder has been created along the way.
        Dim root As String = File.ReadAllLines(Path.Combine(appPath, "CurrentLogRoot.txt")).Single()
        Assert.Matches("^\w{3}\d\d_\d{4}$", root)
        Assert.True(File.Exists(Path.Combine(appPath, "Logs", root & ".log")))
    End Sub

    ''' <summary>
    ''' No Init comes before the trace. The first GlobalTrace initialises NetLog itself under the
    ''' editor folder found through XDG_CONFIG_HOME.
    ''' </summary>
    Private Shared Sub TraceWithoutInit()
        NetLog.GlobalTrace("P", "lazy")
        Assert.True(NetLog.IsEditScriptLog)
        Assert.Equal("EditScript MT", NetLog.AppName)
    End Sub

End Class
