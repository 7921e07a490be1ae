Imports System.Runtime.InteropServices

''' <summary>
''' The user32.dll device notification functions and structures that HIDDevice calls, as Windows
''' declares them.
''' </summary>
Friend Module DMAPIDeclarations

	Public Const DBT_DEVICEARRIVAL As Integer = &H8000
	Public Const DBT_DEVICEREMOVECOMPLETE As Integer = &H8004
	Public Const DBT_DEVTYP_DEVICEINTERFACE As Integer = 5
	Public Const DEVICE_NOTIFY_WINDOW_HANDLE As Integer = 0

	''' <summary>
	''' A class, so that Marshal.PtrToStructure can fill it. The device name starts at dbcc_name
	''' and runs on past the declared size, as a null-terminated Unicode string.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Class DEV_BROADCAST_DEVICEINTERFACE
		Public dbcc_size As Integer
		Public dbcc_devicetype As Integer
		Public dbcc_reserved As Integer
		Public dbcc_classguid As Guid
		Public dbcc_name As Short
	End Class

	<DllImport("user32.dll", CharSet:=CharSet.Auto)> _
	Public Function RegisterDeviceNotification(ByVal hRecipient As IntPtr, ByVal NotificationFilter As IntPtr, ByVal Flags As Integer) As IntPtr
	End Function

	<DllImport("user32.dll")> _
	Public Function UnregisterDeviceNotification(ByVal Handle As IntPtr) As Boolean
	End Function

End Module
