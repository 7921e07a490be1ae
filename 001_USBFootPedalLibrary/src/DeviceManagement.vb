Imports System.Runtime.InteropServices

''' <summary>
''' Finds the attached devices of an interface class through setupapi.dll, and recognises the
''' opened device in a WM_DEVICECHANGE message.
''' </summary>
Friend Module DeviceManagement

	''' <summary>
	''' DIGCF_PRESENT limits the set to devices attached now, and DIGCF_DEVICEINTERFACE makes
	''' ClassGuid an interface class, which SetupDiEnumDeviceInterfaces needs below.
	''' </summary>
	Private Const DIGCF_PRESENT As Integer = &H2
	Private Const DIGCF_DEVICEINTERFACE As Integer = &H10

	''' <summary>
	''' Reserved is pointer-sized, so Marshal.SizeOf gives 28 in a 32-bit process and 32 in a 64-bit
	''' one (4 bytes of padding before Reserved).
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Private Structure SP_DEVICE_INTERFACE_DATA
		Dim cbSize As Integer
		Dim InterfaceClassGuid As Guid
		Dim Flags As Integer
		Dim Reserved As IntPtr
	End Structure

	''' <summary>
	''' The ANSI entry point fills the detail buffer with a single-byte path, which is why it is
	''' read back with PtrToStringAnsi.
	''' </summary>
	<DllImport("setupapi.dll", CharSet:=CharSet.Ansi, EntryPoint:="SetupDiGetClassDevsA")> _
	Private Function SetupDiGetClassDevs(ByRef ClassGuid As Guid, ByVal Enumerator As IntPtr, ByVal hwndParent As IntPtr, ByVal Flags As Integer) As IntPtr
	End Function

	<DllImport("setupapi.dll")> _
	Private Function SetupDiEnumDeviceInterfaces(ByVal DeviceInfoSet As IntPtr, ByVal DeviceInfoData As IntPtr, ByRef InterfaceClassGuid As Guid, ByVal MemberIndex As Integer, ByRef DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA) As Boolean
	End Function

	<DllImport("setupapi.dll", CharSet:=CharSet.Ansi, EntryPoint:="SetupDiGetDeviceInterfaceDetailA")> _
	Private Function SetupDiGetDeviceInterfaceDetail(ByVal DeviceInfoSet As IntPtr, ByRef DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA, ByVal DeviceInterfaceDetailData As IntPtr, ByVal DeviceInterfaceDetailDataSize As Integer, ByRef RequiredSize As Integer, ByVal DeviceInfoData As IntPtr) As Boolean
	End Function

	<DllImport("setupapi.dll")> _
	Private Function SetupDiDestroyDeviceInfoList(ByVal DeviceInfoSet As IntPtr) As Boolean
	End Function

	''' <summary>
	''' Fills PathNames from index 0 with the device paths of the attached devices of the class.
	''' </summary>
	Public Function FindDevicesFromGUID(ByVal ClassGuid As Guid, ByRef PathNames() As String) As Boolean
		Dim DeviceInfoSet As IntPtr
		Dim InterfaceData As New SP_DEVICE_INTERFACE_DATA
		Dim Detail As IntPtr
		Dim RequiredSize As Integer
		Dim MemberIndex As Integer = 0

		DeviceInfoSet = SetupDiGetClassDevs(ClassGuid, IntPtr.Zero, IntPtr.Zero, DIGCF_PRESENT Or DIGCF_DEVICEINTERFACE)
		' Windows rejects the enumeration unless cbSize holds the structure's own size, so it is
		' set once before the loop.
		InterfaceData.cbSize = Marshal.SizeOf(InterfaceData)
		' The loop ends at the first index Windows rejects or once PathNames is full, so at most
		' UBound(PathNames) + 1 paths are stored and further devices are not reported.
		Do While MemberIndex <= UBound(PathNames) AndAlso SetupDiEnumDeviceInterfaces(DeviceInfoSet, IntPtr.Zero, ClassGuid, MemberIndex, InterfaceData)
			' With no buffer and size 0, this call only reports in RequiredSize how many bytes the
			' detail needs; its False result is expected and ignored.
			SetupDiGetDeviceInterfaceDetail(DeviceInfoSet, InterfaceData, IntPtr.Zero, 0, RequiredSize, IntPtr.Zero)
			Detail = Marshal.AllocHGlobal(RequiredSize)
			' cbSize of SP_DEVICE_INTERFACE_DETAIL_DATA_A: 8 in a 64-bit process, 5 in a 32-bit one.
			Marshal.WriteInt32(Detail, If(IntPtr.Size = 8, 8, 5))
			' If this call fails, the slot keeps its earlier value, yet MemberIndex still advances
			' and counts toward the result.
			If SetupDiGetDeviceInterfaceDetail(DeviceInfoSet, InterfaceData, Detail, RequiredSize, RequiredSize, IntPtr.Zero) Then
				' The path begins right after the 4-byte cbSize field.
				PathNames(MemberIndex) = Marshal.PtrToStringAnsi(New IntPtr(Detail.ToInt64 + 4))
			End If
			Marshal.FreeHGlobal(Detail)
			MemberIndex = MemberIndex + 1
		Loop
		' The information set is released whether or not any interface was found.
		SetupDiDestroyDeviceInfoList(DeviceInfoSet)
		' True once any interface was enumerated, even if reading its detail failed. For example,
		' two devices and bounds 0 to 4 give True with slots 0 and 1 set.
		Return MemberIndex > 0
	End Function

	''' <summary>
	''' Whether the device interface that a WM_DEVICECHANGE message names is the one at DevicePath.
	''' </summary>
	Public Function CompareDevicePathNames(ByVal m As Windows.Forms.Message, ByVal DevicePath As String) As Boolean
		' The structure is a class, so PtrToStructure fills this instance in place.
		Dim Broadcast As New DMAPIDeclarations.DEV_BROADCAST_DEVICEINTERFACE
		Dim DeviceName As String

		If m.LParam = IntPtr.Zero Then Return False
		Marshal.PtrToStructure(m.LParam, Broadcast)
		' Only device-interface broadcasts carry a name, so other types return before any name is
		' read.
		If Broadcast.dbcc_devicetype <> DMAPIDeclarations.DBT_DEVTYP_DEVICEINTERFACE Then Return False
		' The name is read from unmanaged memory at dbcc_name's offset, not from the filled
		' object.
		DeviceName = Marshal.PtrToStringUni(New IntPtr(m.LParam.ToInt64 + Marshal.OffsetOf(GetType(DMAPIDeclarations.DEV_BROADCAST_DEVICEINTERFACE), "dbcc_name").ToInt64))
		' The comparison ignores case, so paths that differ only in letter case still match.
		Return String.Compare(DeviceName, DevicePath, True) = 0
	End Function

End Module
