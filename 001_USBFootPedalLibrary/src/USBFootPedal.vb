''' <summary>
''' Turns raw input reports from one HID foot pedal, matched by fixed vendor and product IDs, into
''' per-button down and up events. Initialize, StartMonitoring and StopMonitoring pass straight
''' through to the wrapped HIDDevice. Each report arrives on that device's worker thread, and its
''' second byte is compared with the last accepted state in m_OldInput. Disconnects and errors are
''' forwarded as OnStop and OnError.
''' </summary>
Public Class USBFootPedal
	Const VENDOR_ID As Int16 = 1523
	Const PRODUCT_ID As Int16 = 255
	''' <summary>
	''' Bits of report byte 1: left is bit 0, center bit 1 and right bit 2, so 5 means left plus
	''' right and 7 means all three.
	''' </summary>
	Const LEFT_BUTTON_PRESSED = &H1
	Const CENTER_BUTTON_PRESSED = &H2
	Const RIGHT_BUTTON_PRESSED = &H4
	Const LEFT_AND_RIGHT_BUTTONS_PRESSED = &H5
	Const ALL_BUTTONS_PRESSED = &H7
	Private WithEvents m_HIDDevice As HIDDevice
	''' <summary>
	''' Last accepted button byte. It starts at 0, with all buttons up, and stays unchanged when a
	''' report is skipped, so transitions are measured from that state.
	''' </summary>
	Private m_OldInput As Byte = 0
	Public Enum ButtonStatus
		ButtonDown = 0
		ButtonUp = 1
	End Enum
	Public Event OnLeftButton(ByVal Status As ButtonStatus)
	Public Event OnCenterButton(ByVal Status As ButtonStatus)
	Public Event OnRightButton(ByVal Status As ButtonStatus)
	Public Event OnStop()
	Public Event OnError(ErrorCode As Integer, ErrorMessage As String)

    Public Sub New()
        m_HIDDevice = New HIDDevice(VENDOR_ID, PRODUCT_ID)
	End Sub

	Public Function Initialize(ByVal FirstInitialization As Boolean) As Boolean
		Return m_HIDDevice.Initialize(FirstInitialization)
	End Function

	Public Sub StartMonitoring()
		m_HIDDevice.StartMonitoring()
	End Sub

	Public Sub StopMonitoring()
		m_HIDDevice.StopMonitoring()

	End Sub

	Private Sub m_HIDDevice_InputReceived(ByVal Input() As Byte) Handles m_HIDDevice.InputReceived
		Dim NewInput As Byte
		Dim LeftButtonChanged As Boolean
        Dim CenterButtonChanged As Boolean
        Dim RightButtonChanged As Boolean
        Dim LeftHeld As Boolean = False
        Dim RightHeld As Boolean = False

		' Byte 0 is not read; the button bits are in byte 1.
		NewInput = Input(1)
		If NewInput = m_OldInput Then
			Return
		End If
		' Left-plus-right and all-three chords are dropped without updating m_OldInput, so the
		' next report is compared with the state before the chord.
		If NewInput = ALL_BUTTONS_PRESSED Then Return
        If NewInput = LEFT_AND_RIGHT_BUTTONS_PRESSED Then Return
        ' A button counts as held when its bit is set in both the old and the new byte.
        If (NewInput And LEFT_BUTTON_PRESSED) = LEFT_BUTTON_PRESSED And (m_OldInput And LEFT_BUTTON_PRESSED) = LEFT_BUTTON_PRESSED Then
            LeftHeld = True
        End If
        If (NewInput And RIGHT_BUTTON_PRESSED) = RIGHT_BUTTON_PRESSED And (m_OldInput And RIGHT_BUTTON_PRESSED) = RIGHT_BUTTON_PRESSED Then
            RightHeld = True
        End If
        ' XOR leaves a 1 for each button whose bit differs; old 1 (left) and new 3 (left and
        ' center) give 2, marking only center as changed.
        Dim ChangedButtons = NewInput Xor m_OldInput
        If ChangedButtons And LEFT_BUTTON_PRESSED Then LeftButtonChanged = True
        If ChangedButtons And CENTER_BUTTON_PRESSED Then CenterButtonChanged = True
        If ChangedButtons And RIGHT_BUTTON_PRESSED Then RightButtonChanged = True

        ' While left or right stays held, only a center release is raised, and only then does the
        ' baseline move. Other changes made during the hold are measured again against the older
        ' state on the next report.
        If LeftHeld OrElse RightHeld Then
            If CenterButtonChanged And Not NewInput And CENTER_BUTTON_PRESSED Then
                RaiseEvent OnCenterButton(ButtonStatus.ButtonUp)
                m_OldInput = NewInput
            End If
        Else
            ' Downs are raised before ups, each in left, center, right order, and then the new
            ' byte becomes the baseline.
            If LeftButtonChanged And NewInput And LEFT_BUTTON_PRESSED Then RaiseEvent OnLeftButton(ButtonStatus.ButtonDown)
            If CenterButtonChanged And NewInput And CENTER_BUTTON_PRESSED Then RaiseEvent OnCenterButton(ButtonStatus.ButtonDown)
            If RightButtonChanged And NewInput And RIGHT_BUTTON_PRESSED Then RaiseEvent OnRightButton(ButtonStatus.ButtonDown)

            If LeftButtonChanged And Not NewInput And LEFT_BUTTON_PRESSED Then RaiseEvent OnLeftButton(ButtonStatus.ButtonUp)
            If CenterButtonChanged And Not NewInput And CENTER_BUTTON_PRESSED Then RaiseEvent OnCenterButton(ButtonStatus.ButtonUp)
            If RightButtonChanged And Not NewInput And RIGHT_BUTTON_PRESSED Then RaiseEvent OnRightButton(ButtonStatus.ButtonUp)
            m_OldInput = NewInput
        End If

    End Sub

	''' <summary>
	''' Reconnection is handled inside HIDDevice, which restarts monitoring itself when the device
	''' returns.
	''' </summary>
	Private Sub m_HIDDevice_DeviceDisconnected() Handles m_HIDDevice.DeviceDisconnected
		RaiseEvent OnStop()

	End Sub

	Private Sub m_HIDDevice_ErrorOccurred(ByVal ErrorCode As Integer, ByVal ErrorMessage As String) Handles m_HIDDevice.ErrorOccurred
		RaiseEvent OnError(ErrorCode, ErrorMessage)
	End Sub

End Class
