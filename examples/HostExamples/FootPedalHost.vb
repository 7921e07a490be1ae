Imports MTFootPedalLibrary

''' <summary>
''' Initializes MTFootPedal on USB or COM1..COM6 and prints each event until the pedal stops (the
''' stand-in pedals stop at "remove" or "stop" in their input; see README).
''' </summary>
Module FootPedalHost
    Private m_Stopped As Boolean

    Sub Run(ByVal args() As String)
        Dim pedal As New MTFootPedal()
        AddHandler pedal.OnLeftButton, Sub(s) Console.WriteLine("left " & s.ToString())
        AddHandler pedal.OnCenterButton, Sub(s) Console.WriteLine("center " & s.ToString())
        AddHandler pedal.OnRightButton, Sub(s) Console.WriteLine("right " & s.ToString())
        AddHandler pedal.OnError, Sub(code, message) Console.WriteLine("error " & code & ": " & message)
        AddHandler pedal.OnStop, Sub()
                                     Console.WriteLine("stop")
                                     m_Stopped = True
                                 End Sub
        Dim device As MTFootPedal.FootPedalInputDevice = CType([Enum].Parse(GetType(MTFootPedal.FootPedalInputDevice), args(0), True), MTFootPedal.FootPedalInputDevice)
        Dim ready As Boolean = pedal.Initialize(device, True)
        Console.WriteLine("initialized: " & ready)
        ' The USB pedal's removal reaches a window of this thread, so its messages are pumped.
        Do While ready AndAlso Not m_Stopped
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        pedal.CleanUp()
    End Sub
End Module
