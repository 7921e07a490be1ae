Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.IO

''' <summary>
''' Finds the HID device by vendor and product ID and reads its input reports on a worker thread. It
''' reopens the device when Windows announces an arrival after the pedal was removed.
''' </summary>
Friend Class HIDDevice
	Declare Sub OutputDebugString Lib "kernel32" Alias "OutputDebugStringA" (ByVal lpOutputString As String)
	Declare Function SetEvent Lib "kernel32" (ByVal hEvent As Integer) As Integer
	Declare Function WaitForMultipleObjects Lib "kernel32" (ByVal nCount As Integer, ByRef lpHandles As Integer, ByVal bWaitAll As Integer, ByVal dwMilliseconds As Integer) As Integer
	Private m_HIDGuid As Guid
    ''' <summary>
    ''' This stays True until Initialize checks the flag file, so the constructor's debug message is
    ''' always sent.
    ''' </summary>
    Private m_DoLogging As Boolean = True
	Private m_VendorID As Int16
	Private m_ProductID As Int16
	Private m_ExitEvent As Integer = 0
	Private m_Handle As Integer
	Private m_ReadHandle As Integer
	Private m_DevicePathname As String
	Private m_FirstInitialization As Boolean = False
	Private m_Attributes As HIDAPIDeclarations.HIDD_ATTRIBUTES
	Private m_Capabilities As HIDAPIDeclarations.HIDP_CAPS
	Private WithEvents m_WndProcForm As frmHIDWndProc
	Private m_DeviceNotificationHandle As IntPtr
	Private m_Monitoring As Boolean = False
	Private m_DeviceDisconnected As Boolean = False
	Public Event InputReceived(ByVal Input() As Byte)
	Public Event ErrorOccurred(ByVal ErrorCode As Integer, ByVal ErrorMessage As String)
	Public Event DeviceDisconnected()
	Public ReadOnly Property Attributes() As HIDAPIDeclarations.HIDD_ATTRIBUTES
		Get
			Return m_Attributes
		End Get
	End Property

	Public ReadOnly Property Handle() As Integer
		Get
			Return m_Handle
		End Get
	End Property

	Public ReadOnly Property ReadHandle() As Integer
		Get
			Return m_ReadHandle
		End Get
	End Property

	Public ReadOnly Property Capabilities() As HIDAPIDeclarations.HIDP_CAPS
		Get
			Return m_Capabilities
		End Get
	End Property

	Public Sub New(ByVal VendorID As Int16, ByVal ProductID As Int16)
		ODS("USBFootPedalLibrary.HIDDevice.New", "Entering constructor")
		m_VendorID = VendorID
		m_ProductID = ProductID
	End Sub

	Public Function Initialize(ByVal FirstInitialization As Boolean) As Boolean
		m_FirstInitialization = FirstInitialization
		Dim SecurityAttributes As IOAPIDeclarations.SECURITY_ATTRIBUTES

        m_DoLogging = DoLogging()

		If InitializeHIDDevice() = False Then
			Return False
		End If
		If GetCapabilities() = False Then
			Return False
		End If

		If RegisterForDeviceNotifications() = False Then Return False
		' The event is manual-reset (any nonzero value) and starts clear. MonitorThread opens the
		' same object by this name, so SetEvent here wakes its wait.
		m_ExitEvent = IOAPIDeclarations.CreateEvent(SecurityAttributes, -1, 0, "USBFootPedalExitEvent")
		Return True
	End Function

	Public Sub StartMonitoring()
		Dim WorkerThread As Thread

		Try
			m_Monitoring = True
			ODS("USBFootPedalLibrary.HIDDevice.StartMonitoring", "Entering sub")
			m_DeviceDisconnected = False
			' The event stays signaled after StopMonitoring. Without this reset, a restarted
			' thread's wait would return at once.
			ResetEvent(m_ExitEvent)
			WorkerThread = New Thread(New ThreadStart(AddressOf MonitorThread))
			WorkerThread.Start()
		Catch ex As Exception
			MsgBox(ex.Message)
		End Try
	End Sub

	Public Sub StopMonitoring()
		' The flag is cleared before the event is set, so the woken thread finds it false and
		' leaves its loop.
		m_Monitoring = False
		ODS("USBFootPedalLibrary.HIDDevice.StopMonitoring", "Setting Exit Event")
		SetEvent(m_ExitEvent)

		UnregisterDeviceNotifications()
	End Sub

	Private Function InitializeHIDDevice(Optional ByVal AttemptingReconnect As Boolean = False) As Boolean
		Dim DevicePathNames(127) As String
		Dim DeviceIndex As Integer = 0
		Dim DeviceFound As Boolean = False
		Dim SecurityAttributes As IOAPIDeclarations.SECURITY_ATTRIBUTES
		Dim VersionMessage$

		HIDAPIDeclarations.HidD_GetHidGuid(m_HIDGuid)
		If Not DeviceManagement.FindDevicesFromGUID(m_HIDGuid, DevicePathNames) Then
			RaiseEvent ErrorOccurred(301, "There are no HID devices attached to this system")
			Return False
		End If
		'---------------------------------------------------------------------------------
		'		Find out if the pedal is one of the attached devices.
		'---------------------------------------------------------------------------------
		Do
			' Access 0 only queries the device. Reading uses the separate overlapped handle opened
			' once the pedal matches.
			m_Handle = IOAPIDeclarations.CreateFile(DevicePathNames(DeviceIndex), 0, IOAPIDeclarations.FILE_SHARE_READ Or IOAPIDeclarations.FILE_SHARE_WRITE, SecurityAttributes, IOAPIDeclarations.OPEN_EXISTING, 0, 0)
			If m_Handle <> IOAPIDeclarations.INVALID_HANDLE_VALUE Then
				' HidD_GetAttributes requires Size to hold the structure size before the call.
				m_Attributes.Size = Marshal.SizeOf(m_Attributes)
				If HIDAPIDeclarations.HidD_GetAttributes(m_Handle, m_Attributes) Then
					If (m_Attributes.VendorID = m_VendorID) And _
					(m_Attributes.ProductID = m_ProductID) Then
						ODS("USBFootPedalLibrary.HIDDevice.InitializeHIDDevice", "Version: " & m_Attributes.VersionNumber)
						' The warning is raised only on the first initialization, so reconnects do
						' not repeat it. The device is still accepted.
						If (m_Attributes.VersionNumber = 272) And (m_FirstInitialization = True) Then
							VersionMessage = vbCrLf & "EditScript MT has " & _
							"detected that you are working with Version 11 of the " & _
							"Infinity USB Footpedal.  This version sporadically " & _
							"exhibits the following behavior:" & _
							vbCrLf & vbCrLf & "1. ""Stuttering"" audio" & _
							vbCrLf & vbCrLf & "2. Imprecise rewinds and fastforwards" & _
							vbCrLf & vbCrLf & _
							"We strongly recommend that you contact your vendor " & _
							"and request that they send you ""Version 14"" of the " & _
							"Infinity USB Footpedal, which corrects these problems. " & _
							" You can verify that you indeed have received a version " & _
							"14 footpedal by checking the bottom of the footpedal for " & _
							"a small label displaying ""Ver. 14"".  If the vendor " & _
							"does not have version 14 of the footpedal, please contact " & _
							"your IT Support Representative."
							RaiseEvent ErrorOccurred(-1, VersionMessage)
						End If
						' Lets the HID driver queue up to 128 input reports between reads.
						HIDAPIDeclarations.HidD_SetNumInputBuffers(m_Handle, 128)
						m_DevicePathname = DevicePathNames(DeviceIndex)
						' The overlapped flag is required because MonitorThread waits on the event in
						' its OVERLAPPED structure. m_Handle stays open for GetCapabilities.
						m_ReadHandle = IOAPIDeclarations.CreateFile(m_DevicePathname, IOAPIDeclarations.GENERIC_READ, IOAPIDeclarations.FILE_SHARE_READ Or IOAPIDeclarations.FILE_SHARE_WRITE, SecurityAttributes, IOAPIDeclarations.OPEN_EXISTING, IOAPIDeclarations.FILE_FLAG_OVERLAPPED, 0)
						Return True
					End If
					' Another HID device: its query handle is closed.
					CloseHandle(m_Handle)
				Else
					CloseHandle(m_Handle)
				End If
			Else
				CloseHandle(m_Handle)
			End If
			DeviceIndex = DeviceIndex + 1
		Loop Until DeviceFound Or DeviceIndex >= UBound(DevicePathNames) + 1
		' During a reconnect any HID arrival triggers this search, so a miss is not reported.
		If Not AttemptingReconnect Then RaiseEvent ErrorOccurred(302, "The specified device was not found connected to the system")
		Return False
	End Function

	''' <summary>
	''' Uses m_Handle, so InitializeHIDDevice must have succeeded first. InputReportByteLength from
	''' here sizes the read buffer in MonitorThread.
	''' </summary>
	Private Function GetCapabilities(Optional ByVal AttemptingReconnect As Boolean = False) As Boolean
		Dim Capabilities As HIDAPIDeclarations.HIDP_CAPS
		Dim PreparsedData As IntPtr

		Capabilities = New HIDAPIDeclarations.HIDP_CAPS

		'*********************************************************************************
		'	Preparsed data is allocated within the HidLib DLL.
		'	It is freed once the capabilities have been read from it.
		'*********************************************************************************
		If HIDAPIDeclarations.HidD_GetPreparsedData(m_Handle, PreparsedData) Then
			If HIDAPIDeclarations.HidP_GetCaps(PreparsedData, Capabilities) <> 0 Then
				m_Capabilities = Capabilities
				HIDAPIDeclarations.HidD_FreePreparsedData(PreparsedData)
				Return True
			Else
				HIDAPIDeclarations.HidD_FreePreparsedData(PreparsedData)
				If Not AttemptingReconnect Then RaiseEvent ErrorOccurred(303, "Unable to get the capabilities of the device")
				Return False
			End If
		Else
			If Not AttemptingReconnect Then RaiseEvent ErrorOccurred(304, "Unable to get the preparsed data for the device")
			Return False
		End If
	End Function

	Private Function RegisterForDeviceNotifications() As Boolean
		Dim DeviceBroadcastHeader As New DMAPIDeclarations.DEV_BROADCAST_DEVICEINTERFACE
		Dim DeviceBroadcastHeaderPointer As IntPtr
		Dim DeviceNotificationHandle As IntPtr
		Dim Size As Integer

		' The form exists only for its window handle, which receives WM_DEVICECHANGE. Its messages
		' arrive through the message loop of the thread that calls Initialize, so that thread must
		' pump messages.
		m_WndProcForm = New frmHIDWndProc
		Size = Marshal.SizeOf(DeviceBroadcastHeader)
		DeviceBroadcastHeader.dbcc_size = Size
		DeviceBroadcastHeader.dbcc_devicetype = DMAPIDeclarations.DBT_DEVTYP_DEVICEINTERFACE
		DeviceBroadcastHeader.dbcc_reserved = 0
		DeviceBroadcastHeader.dbcc_classguid = m_HIDGuid
		DeviceBroadcastHeaderPointer = Marshal.AllocHGlobal(Size)
		Marshal.StructureToPtr(DeviceBroadcastHeader, DeviceBroadcastHeaderPointer, True)
		'---------------------------------------------------------------------------------
		'		Register for receiving device notifications from Windows.
		'---------------------------------------------------------------------------------
		DeviceNotificationHandle = DMAPIDeclarations.RegisterDeviceNotification(m_WndProcForm.Handle, DeviceBroadcastHeaderPointer, DMAPIDeclarations.DEVICE_NOTIFY_WINDOW_HANDLE)
		Marshal.PtrToStructure(DeviceBroadcastHeaderPointer, DeviceBroadcastHeader)
		Marshal.FreeHGlobal(DeviceBroadcastHeaderPointer)
		If DeviceNotificationHandle = IntPtr.Zero Then
			RaiseEvent ErrorOccurred(300, "An unspecified error occurred while registering for device notifications")
			Return False
		End If
		m_DeviceNotificationHandle = DeviceNotificationHandle
		Return True
	End Function

	Private Sub UnregisterDeviceNotifications()
		DMAPIDeclarations.UnregisterDeviceNotification(m_DeviceNotificationHandle)
	End Sub

	Private Sub m_WndProcForm_DeviceChanged(ByRef m As System.Windows.Forms.Message) Handles m_WndProcForm.DeviceChanged
		If m.WParam.ToInt32 = DMAPIDeclarations.DBT_DEVICEARRIVAL Then
			' Any device arrival is handled only after the pedal was removed. The search then
			' decides whether the pedal is back.
			If m_DeviceDisconnected Then
				If InitializeHIDDevice(True) Then
					If GetCapabilities(True) Then
						StartMonitoring()
					End If
				End If
			End If
		ElseIf m.WParam.ToInt32 = DMAPIDeclarations.DBT_DEVICEREMOVECOMPLETE Then
			' A removal counts only when the removed path matches the opened pedal.
			If DeviceManagement.CompareDevicePathNames(m, m_DevicePathname) = True Then
				' The worker loop sees this flag only between waits, so the exit event wakes it.
				m_Monitoring = False
				m_DeviceDisconnected = True
				SetEvent(m_ExitEvent)
				' The removed device's handles are closed; a reconnect opens new ones.
				CloseHandle(m_ReadHandle)
				CloseHandle(m_Handle)
				RaiseEvent DeviceDisconnected()
			End If
		End If
	End Sub

	''' <summary>
	''' Issues one overlapped read per pass, unless one is still pending. It raises InputReceived
	''' on this worker thread with the same buffer every time, so handlers that keep the bytes
	''' must copy them.
	''' </summary>
	Private Sub MonitorThread()
		Dim BytesRead As Integer
		' Capabilities must already be filled by GetCapabilities. A zero length gives an empty
		' buffer.
		Dim ReadBuffer(Capabilities.InputReportByteLength - 1) As Byte
		Dim ReadEvent As Integer
		Dim OverlappedStructure As IOAPIDeclarations.OVERLAPPED
		Dim Result As Long
		Dim ReadCounter As Long = 0
		Dim USBSecurityAttributes As IOAPIDeclarations.SECURITY_ATTRIBUTES
		Dim EventHandles(1) As Integer
		Dim ExitEvent As Integer
		Dim UsingOldCode As Boolean
		Dim ReadPending As Boolean = False
		Dim BufferHandle As GCHandle

		UsingOldCode = UseOldCode()
		'---------------------------------------------------------------------------------
		'Initialize security attributes structure
		USBSecurityAttributes.lpSecurityDescriptor = Nothing
		USBSecurityAttributes.bInheritHandle = True
		USBSecurityAttributes.nLength = Len(USBSecurityAttributes)
		'---------------------------------------------------------------------------------
		ODS("USBFootPedalLibrary.HIDDevice.MonitorThread", "Entering sub")

		'********************************************************************************
		'   Get handle for event to be used for overlapped structure
		ReadEvent = IOAPIDeclarations.CreateEvent(USBSecurityAttributes, True, False, "")
		' Opens the named event created in Initialize. For an existing name, the attributes and
		' initial state given here are ignored.
		ExitEvent = IOAPIDeclarations.CreateEvent(USBSecurityAttributes, True, False, "USBFootPedalExitEvent")
		EventHandles(0) = ReadEvent
		EventHandles(1) = ExitEvent

		'********************************************************************************
		'   Initialize overlapped structure
		OverlappedStructure.Offset = 0
		OverlappedStructure.OffsetHigh = 0
		'**********************************************************************************
		'   	Set the event handle in the Overlapped structure to indicate an asynchronous 
		'   read on this thread, especially important if using this structure for multiple 
		'   	simultaneous async operations from the same thread.
		OverlappedStructure.hEvent = ReadEvent
		' The driver fills the buffer after ReadFile has returned, so the buffer stays pinned until
		' the last read has ended.
		BufferHandle = GCHandle.Alloc(ReadBuffer, GCHandleType.Pinned)

		Do While m_Monitoring = True
			ReadCounter = ReadCounter + 1
			If ReadCounter Mod 10000 = 0 Then
				ReadCounter = 0
				ODS("USBFootPedalLibrary.HIDDevice.MonitorThread", "10000 reads")
			End If
			' A read still pending from the last pass is not issued again. A read that fails at once,
			' as on a removed device, sets no event, so the loop ends.
			If Not ReadPending AndAlso IOAPIDeclarations.ReadFile(m_ReadHandle, ReadBuffer(0), ReadBuffer.Length, BytesRead, OverlappedStructure) = 0 _
				AndAlso Marshal.GetLastWin32Error() <> IOAPIDeclarations.ERROR_IO_PENDING Then Exit Do
			'***********************************************************************************
			'   If using old code, check for the successful completion of the read operation.
			'   If using new code, call Wait for multiple objects and set the hEvents parameter
			'   to an array of two event handles: the read event and the exit event.
			If UsingOldCode Then
				' This path polls every 20 ms and does not watch the exit event. It leaves only
				' when m_Monitoring is cleared.
				Result = IOAPIDeclarations.WaitForSingleObject(ReadEvent, 20)
				ReadPending = (Result = IOAPIDeclarations.WAIT_TIMEOUT)
				Select Case Result
					Case IOAPIDeclarations.WAIT_OBJECT_0
						' A read that ended with an error, as when the device is removed, brings no input.
						If IOAPIDeclarations.GetOverlappedResult(m_ReadHandle, OverlappedStructure, BytesRead, 0) <> 0 Then
							ODS("USBFootPedalLibrary.HIDDevice.MonitorThread", "Old code received input: " & SignalArray(ReadBuffer))
							RaiseEvent InputReceived(ReadBuffer)
						End If
					Case IOAPIDeclarations.WAIT_TIMEOUT '(258)
						'The read stays pending and is waited on again.
				End Select
			Else
				' With bWaitAll False, the wait returns when either event is set, and the result
				' index follows the order in EventHandles. -1 waits without a timeout.
				Result = WaitForMultipleObjects(2, EventHandles(0), False, -1)
				Select Case Result
					Case IOAPIDeclarations.WAIT_OBJECT_0
						If IOAPIDeclarations.GetOverlappedResult(m_ReadHandle, OverlappedStructure, BytesRead, 0) <> 0 Then
							ODS("USBFootPedalLibrary.HIDDevice.MonitorThread", "New code received input: " & SignalArray(ReadBuffer))
							RaiseEvent InputReceived(ReadBuffer)
						End If
					' No action is needed here. StopMonitoring cleared m_Monitoring before setting
					' this event, so the loop ends.
					Case IOAPIDeclarations.WAIT_OBJECT_0 + 1
						ODS("USBFootPedalLibrary.HIDDevice.MonitorThread", "Exiting Thread")
				End Select
			End If
		Loop
		' A read still pending is cancelled and waited for before its buffer is released.
		IOAPIDeclarations.CancelIo(m_ReadHandle)
		IOAPIDeclarations.GetOverlappedResult(m_ReadHandle, OverlappedStructure, BytesRead, 1)
		BufferHandle.Free()
		CloseHandle(ExitEvent)
		CloseHandle(ReadEvent)
	End Sub

    Private Function DoLogging() As Boolean
        ' Logging is on only when this flag file exists in AppPath.
        Return File.Exists(AppPath() & "\FootpedalLog.flg")
    End Function

	Private Function UseOldCode() As Boolean
		Return File.Exists(AppPath() & "\UseOldUSB.flg")
	End Function

	Private Function AppPath() As String
		Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\bradaTro\EditScriptMT"
	End Function

	Private Function SignalArray(ByVal inArray As Byte()) As String
		Dim ReturnString As String

		ReturnString = ""
		For i = 0 To inArray.Length - 1
			If i = 0 Then
				ReturnString = inArray(0)
			Else
				' Produces the bytes as comma-separated decimals; for example {0,1,0} gives 0,1,0.
				ReturnString = ReturnString & "," & inArray(i)
			End If
		Next
		Return ReturnString
	End Function

	Private Sub ODS(ByVal proc As String, ByVal msg As String)
		If m_DoLogging Then
			OutputDebugString(proc & vbTab & msg)
		End If
	End Sub

	''' <summary>
	''' This form is never shown. It only supplies a window to receive device change messages.
	''' </summary>
	Private Class frmHIDWndProc
		Inherits Windows.Forms.Form

		Friend Event DeviceChanged(ByRef m As Windows.Forms.Message)

		Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

			Const WM_DEVICECHANGE As Integer = 537

			If m.Msg = WM_DEVICECHANGE Then
				' WM_DEVICECHANGE is a Windows message that Windows passes to this application
				' when the status of a device has changed.
				RaiseEvent DeviceChanged(m)
			End If
			MyBase.WndProc(m)

		End Sub

	End Class

End Class
