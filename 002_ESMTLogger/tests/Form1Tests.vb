Imports System.IO

''' <summary>
''' Starts ESMTLogger's Form1 in its own process (see Driver) with LOGROOT=Run1, APPPATH=a folder
''' holding Logs and Errors and APPNAME=x, once for the whole class.
''' </summary>
Public Class Form1Tests
    Implements IClassFixture(Of Form1Tests.Run)

    Public Class Run
        Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "esmtlogger-" & Guid.NewGuid().ToString("N"))
        Public ReadOnly Output As String

        Public Sub New()
            Directory.CreateDirectory(Path.Combine(Folder, "Logs"))
            Directory.CreateDirectory(Path.Combine(Folder, "Errors"))
            ' The editor's own folder, where NetLog's parameterless Init keeps its logs.
            Directory.CreateDirectory(Path.Combine(Folder, "bradaTro", "EditScriptMTV10"))
            Dim start As New ProcessStartInfo("mono", """" & GetType(Driver).Assembly.Location & """ LOGROOT=Run1 APPPATH=" & Folder & " APPNAME=x")
            start.UseShellExecute = False
            start.RedirectStandardOutput = True
            start.EnvironmentVariables("XDG_CONFIG_HOME") = Folder
            start.EnvironmentVariables("APPDATA") = Folder
            Using driver As Process = Process.Start(start)
                ' A driver stopped by a message box is ended; its output is only a few lines.
                If Not driver.WaitForExit(60000) Then driver.Kill()
                Output = driver.StandardOutput.ReadToEnd()
            End Using
        End Sub

        Public Function Lines(ByVal ParamArray parts() As String) As String()
            Return File.ReadAllLines(Path.Combine(Folder, Path.Combine(parts)))
        End Function
    End Class

    Private ReadOnly m_Run As Run

    Public Sub New(ByVal run As Run)
        m_Run = run
    End Sub

    <Fact>
    Public Sub LinesReachTheirThreeFilesAtTheNextFlushAndOnClose()
        Assert.Contains("caption=GlobalTracer - x", m_Run.Output)
        Assert.Contains("written before a flush=False", m_Run.Output)
        Assert.Contains("written after a flush=True", m_Run.Output)
        Dim detail() As String = m_Run.Lines("Logs", "Run1.log")
        Assert.Equal("detail one", detail.First())
        ' "detail two" was sent just before the form closed.
        Assert.Equal("detail two", detail.Last())
        Assert.Equal({"summary one"}, m_Run.Lines("Logs", "Run1Summary.log"))
        Assert.Equal({"error one"}, m_Run.Lines("Errors", "Run1Errors.log"))
    End Sub

    <Fact>
    Public Sub AnXmlPartIsIndentedAndAMalformedOneIsReported()
        Dim detail As String = String.Join(vbLf, m_Run.Lines("Logs", "Run1.log"))
        Assert.Matches("text<\?xml version=""1.0""[^?]*\?>\n<a>\n\s+<b>x</b>\n</a>", detail)
        Assert.Contains("badESMTLogger.Form1.XMLFormat: Error while formatting the XML as below :", detail)
        Assert.Contains("XML : <?xml version=""1.0""?><a><b>x</a>", detail)
    End Sub

    <Fact>
    Public Sub TheProcessMonitorNoticeLogsThatTheMonitorIsNotFound()
        Dim errors As String = String.Join(vbLf, Directory.GetFiles(Path.Combine(m_Run.Folder, "bradaTro", "EditScriptMTV10", "Errors")).Select(AddressOf File.ReadAllText))
        Assert.Contains("<errorDescription>Unable to find ESMT Process Monitor window</errorDescription>", errors)
    End Sub
End Class
