Imports System.IO

''' <summary>
''' Each test gets a new instance, and with it its own config folder. Dispose stops every pedal that
''' Started began.
''' </summary>
Public Class USBFootPedalTests
    Implements IDisposable

    Private ReadOnly m_AppData As String = Path.Combine(Path.GetTempPath(), "pedalapp-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly m_Started As New List(Of USBFootPedal)

    Public Sub New()
        ' The nested folder is created up front so that a test can drop a flag file into it.
        Directory.CreateDirectory(Path.Combine(m_AppData, "bradaTro", "EditScriptMT"))
        ' Points the library's config lookup at this instance's folder.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", m_AppData)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each pedal As USBFootPedal In m_Started
            pedal.StopMonitoring()
        Next
    End Sub

    Private Function Started(ByVal recorder As PedalRecorder) As PedalRecorder
        ' Initialize has to succeed before StartMonitoring, and the pedal is remembered so that
        ' Dispose stops it.
        Assert.True(recorder.Pedal.Initialize(True))
        recorder.Pedal.StartMonitoring()
        m_Started.Add(recorder.Pedal)
        Return recorder
    End Function

    <Fact>
    Public Sub InitializeFindsOnlyThePedal()
        Dim none As New PedalRecorder(plugged:=False)
        ' Setting the variables to Nothing deletes them, so no device is plugged in.
        PedalRecorder.PlugIn(Nothing, Nothing)
        Assert.False(none.Pedal.Initialize(True))
        Assert.Equal({"error 301"}, none.Events)

        Dim other As New PedalRecorder(plugged:=False)
        ' Vendor 1523 with product 254 is a device that is not the pedal.
        PedalRecorder.PlugIn("1523", "254")
        Assert.False(other.Pedal.Initialize(True))
        Assert.Equal({"error 302"}, other.Events)

        Dim pedal As New PedalRecorder()
        Assert.True(pedal.Pedal.Initialize(True))
        Assert.Empty(pedal.Events)
    End Sub

    <Fact>
    Public Sub Version272IsWarnedOfOnTheFirstInitializationOnly()
        Dim first As New PedalRecorder()
        ' Version 272 raises error -1 on a first initialization, yet Initialize still returns
        ' True.
        PedalRecorder.PlugIn("1523", "255", "272")
        Assert.True(first.Pedal.Initialize(True))
        Assert.Equal({"error -1"}, first.Events)
        ' No new PlugIn call here, so the 272 device stays plugged; Initialize(False) raises
        ' nothing.
        Dim later As New PedalRecorder(plugged:=False)
        Assert.True(later.Pedal.Initialize(False))
        Assert.Empty(later.Events)
    End Sub

    ''' <summary>
    ''' The second byte holds the buttons: 1 left, 2 center, 4 right. For example, 03 while center
    ''' is held raises left ButtonDown, and 01 then raises center ButtonUp.
    ''' </summary>
    Private Shared ReadOnly Reports() As String = {
        "00 01 00", "00 01 00", "00 00 00",                 ' left; a repeat raises nothing
        "00 02 00", "00 00 00", "00 04 00",
        "00 05 00", "00 00 00", "00 07 00",                 ' 5 and 7 are ignored
        "00 02 00", "00 03 00", "00 01 00", "00 00 00",     ' held left: only the center release
        "00 04 00", "00 06 00", "00 04 00", "00 00 00"}     ' held right: a center press raises nothing
    Private Shared ReadOnly Expected() As String = {
        "left ButtonDown", "left ButtonUp", "center ButtonDown", "center ButtonUp", "right ButtonDown", "right ButtonUp",
        "center ButtonDown", "left ButtonDown", "center ButtonUp", "left ButtonUp", "right ButtonDown", "right ButtonUp"}

    Private Sub ReportsRaiseTheExpectedEvents()
        Dim recorder As PedalRecorder = Started(New PedalRecorder())
        recorder.Send(Reports)
        ' Settle then confirms that no event arrives after the twelfth.
        Assert.Equal(Expected, recorder.WaitFor(Expected.Length))
        Assert.Equal(Expected, recorder.Settle())
    End Sub

    <Fact>
    Public Sub ReportsRaiseButtonEvents()
        ReportsRaiseTheExpectedEvents()
    End Sub

    <Fact>
    Public Sub TheOldReadingPathRaisesTheSameEvents()
        ' The flag file in the config folder selects the other reading path, which must give the
        ' same events.
        File.WriteAllText(Path.Combine(m_AppData, "bradaTro", "EditScriptMT", "UseOldUSB.flg"), "")
        ReportsRaiseTheExpectedEvents()
    End Sub

    <Fact>
    Public Sub StopMonitoringStopsTheEventsAndStartMonitoringResumes()
        Dim recorder As PedalRecorder = Started(New PedalRecorder())
        recorder.Send("00 01 00")
        recorder.WaitFor(1)
        recorder.Pedal.StopMonitoring()
        ' Once the worker has ended, a report waits for the next start.
        recorder.Settle()
        ' A report sent while stopped stays in the input until StartMonitoring reads it.
        recorder.Send("00 00 00")
        Assert.Equal({"left ButtonDown"}, recorder.Settle())
        recorder.Pedal.StartMonitoring()
        Assert.Equal({"left ButtonDown", "left ButtonUp"}, recorder.WaitFor(2))
    End Sub

    <Fact>
    Public Sub AReadEndedByTheRemovalBringsNoInput()
        Dim input As String = New PedalRecorder().InputFile
        ' HIDDevice is driven directly on the pedal that PedalRecorder plugged in.
        Dim device As New HIDDevice(1523, 255), reports As New Concurrent.ConcurrentQueue(Of String), removed As Boolean
        ' Reports are joined as decimal bytes, so "00 01 00" arrives as "0 1 0".
        AddHandler device.InputReceived, Sub(report) reports.Enqueue(String.Join(" ", report))
        AddHandler device.DeviceDisconnected, Sub() removed = True
        Assert.True(device.Initialize(True))
        device.StartMonitoring()
        File.AppendAllLines(input, {"00 01 00"})
        Dim until As Date = Date.Now.AddSeconds(5)
        Do While reports.IsEmpty AndAlso Date.Now < until
            Threading.Thread.Sleep(10)
        Loop
        ' The next read is pending when the pedal is removed.
        Threading.Thread.Sleep(100)
        File.AppendAllLines(input, {"remove"})
        ' The removal reaches the notification window on this thread, so this loop pumps messages.
        Do While Not removed AndAlso Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        ' Leaves time for any input from the ended read to appear before checking that only one
        ' report came.
        Threading.Thread.Sleep(200)
        device.StopMonitoring()
        Assert.True(removed)
        Assert.Equal({"0 1 0"}, reports)
    End Sub

    <Fact>
    Public Sub RemovalRaisesOnStopAndArrivalReconnects()
        Dim recorder As PedalRecorder = Started(New PedalRecorder())
        recorder.Send("00 02 00", "remove")
        Assert.Equal({"center ButtonDown", "stop"}, recorder.WaitFor(2))
        ' On arrival the same pedal reconnects without another StartMonitoring, so the release is
        ' still raised.
        recorder.Send("arrive")
        recorder.Settle()
        recorder.Send("00 00 00")
        Assert.Equal({"center ButtonDown", "stop", "center ButtonUp"}, recorder.WaitFor(3))
    End Sub
End Class
