Imports System.IO
Imports System.Threading

''' <summary>
''' Plugs in the stand-in pedal of stubs/win32 (its settings are environment variables; a new
''' set plugs in a new device), drives it through its input file and records what USBFootPedal
''' raises, as MTFootPedal listens to it.
''' </summary>
Friend Class PedalRecorder
    Public ReadOnly Pedal As New USBFootPedal()
    Public ReadOnly InputFile As String = Path.Combine(Path.GetTempPath(), "pedal-" & Guid.NewGuid().ToString("N") & ".txt")
    Private ReadOnly m_Events As New List(Of String)

    Public Shared Sub PlugIn(ByVal vendor As String, ByVal product As String, Optional ByVal version As String = "14", Optional ByVal inputFile As String = Nothing)
        Environment.SetEnvironmentVariable("USBPEDAL_VENDOR", vendor)
        Environment.SetEnvironmentVariable("USBPEDAL_PRODUCT", product)
        Environment.SetEnvironmentVariable("USBPEDAL_VERSION", version)
        Environment.SetEnvironmentVariable("USBPEDAL_INPUT", inputFile)
    End Sub

    Public Sub New(Optional ByVal plugged As Boolean = True)
        File.WriteAllText(InputFile, "")
        If plugged Then PlugIn("1523", "255", inputFile:=InputFile)
        AddHandler Pedal.OnLeftButton, Sub(s) Record("left " & s.ToString())
        AddHandler Pedal.OnCenterButton, Sub(s) Record("center " & s.ToString())
        AddHandler Pedal.OnRightButton, Sub(s) Record("right " & s.ToString())
        AddHandler Pedal.OnStop, Sub() Record("stop")
        AddHandler Pedal.OnError, Sub(code, message) Record("error " & code)
    End Sub

    Private Sub Record(ByVal text As String)
        SyncLock m_Events
            m_Events.Add(text)
        End SyncLock
    End Sub

    Public ReadOnly Property Events As String()
        Get
            SyncLock m_Events
                Return m_Events.ToArray()
            End SyncLock
        End Get
    End Property

    ''' <summary>Appends lines to the pedal's input: reports as hex bytes, or remove / arrive.</summary>
    Public Sub Send(ByVal ParamArray lines() As String)
        File.AppendAllLines(InputFile, lines)
    End Sub

    ''' <summary>Pumps this thread's messages (the pedal's notification window lives here) until
    ''' count events have come, or five seconds have passed.</summary>
    Public Function WaitFor(ByVal count As Integer) As String()
        Dim until As Date = Date.Now.AddSeconds(5)
        Do While Events.Length < count AndAlso Date.Now < until
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return Events
    End Function

    ''' <summary>What came within a short while, for checks that nothing more comes.</summary>
    Public Function Settle() As String()
        Dim until As Date = Date.Now.AddMilliseconds(400)
        Do While Date.Now < until
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return Events
    End Function
End Class
