Imports System.Runtime.InteropServices

''' <summary>
''' The hid.dll functions and structures that HIDDevice calls, as Windows declares them.
''' </summary>
Friend Module HIDAPIDeclarations

	''' <summary>
	''' Windows expects Size to hold the structure's marshalled size before HidD_GetAttributes fills
	''' it. The IDs are unsigned 16-bit there, so values above 32767 arrive negative in these
	''' Shorts.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure HIDD_ATTRIBUTES
		Dim Size As Integer
		Dim VendorID As Short
		Dim ProductID As Short
		Dim VersionNumber As Short
	End Structure

	''' <summary>
	''' The whole Windows layout (64 bytes), since HidP_GetCaps fills all of it.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Public Structure HIDP_CAPS
		Dim Usage As Short
		Dim UsagePage As Short
		Dim InputReportByteLength As Short
		Dim OutputReportByteLength As Short
		Dim FeatureReportByteLength As Short
		''' <summary>
		''' The 17 reserved Shorts (34 bytes) place the counts that follow at the Windows offsets:
		''' 10 + 34 + 20 = 64 bytes in all.
		''' </summary>
		<MarshalAs(UnmanagedType.ByValArray, SizeConst:=17)> Dim Reserved() As Short
		Dim NumberLinkCollectionNodes As Short
		Dim NumberInputButtonCaps As Short
		Dim NumberInputValueCaps As Short
		Dim NumberInputDataIndices As Short
		Dim NumberOutputButtonCaps As Short
		Dim NumberOutputValueCaps As Short
		Dim NumberOutputDataIndices As Short
		Dim NumberFeatureButtonCaps As Short
		Dim NumberFeatureValueCaps As Short
		Dim NumberFeatureDataIndices As Short
	End Structure

	<DllImport("hid.dll")> _
	Public Sub HidD_GetHidGuid(ByRef HidGuid As Guid)
	End Sub

	<DllImport("hid.dll")> _
	Public Function HidD_GetAttributes(ByVal HidDeviceObject As Integer, ByRef Attributes As HIDD_ATTRIBUTES) As Boolean
	End Function

	''' <summary>
	''' Sets how many input reports the HID driver buffers for this handle.
	''' </summary>
	<DllImport("hid.dll")> _
	Public Function HidD_SetNumInputBuffers(ByVal HidDeviceObject As Integer, ByVal NumberBuffers As Integer) As Boolean
	End Function

	''' <summary>
	''' The pointer returned here must be passed to HidD_FreePreparsedData after HidP_GetCaps has
	''' used it.
	''' </summary>
	<DllImport("hid.dll")> _
	Public Function HidD_GetPreparsedData(ByVal HidDeviceObject As Integer, ByRef PreparsedData As IntPtr) As Boolean
	End Function

	<DllImport("hid.dll")> _
	Public Function HidD_FreePreparsedData(ByVal PreparsedData As IntPtr) As Boolean
	End Function

	''' <summary>
	''' The result is a status code, not a Boolean, and its success value is not zero.
	''' </summary>
	<DllImport("hid.dll")> _
	Public Function HidP_GetCaps(ByVal PreparsedData As IntPtr, ByRef Capabilities As HIDP_CAPS) As Integer
	End Function

End Module
