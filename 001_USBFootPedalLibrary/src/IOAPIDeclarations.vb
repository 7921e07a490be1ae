' Declares the kernel32 file, event and wait functions, with their structures and constants, that
' the HID device code uses to open the pedal, issue overlapped reads and wait on them. Handles
' pass through these declarations as Integer values. A read's OVERLAPPED carries the event that
' the waits watch, and GetOverlappedResult then reports how that read ended.
Imports System.Runtime.InteropServices

Friend Module IOAPIDeclarations


	Public Structure OVERLAPPED
		Dim Internal As Integer
		Dim InternalHigh As Integer
		Dim Offset As Integer
		Dim OffsetHigh As Integer
		''' <summary>
		''' The system signals this event when the overlapped read finishes; the worker thread
		''' stores its read event here and waits on that same handle.
		''' </summary>
		Dim hEvent As Integer
	End Structure

	''' <summary>
	''' CreateFile and CreateEvent take this structure by reference, so its field order and sizes
	''' must match the native layout.
	''' </summary>
	Public Structure SECURITY_ATTRIBUTES
		Dim nLength As Integer
		Dim lpSecurityDescriptor As Integer
		Dim bInheritHandle As Integer
	End Structure

	Public Const FILE_FLAG_OVERLAPPED As Integer = &H40000000
	Public Const FILE_SHARE_READ As Short = 1
	Public Const FILE_SHARE_WRITE As Short = 2
	Public Const GENERIC_READ As Integer = &H80000000
	Public Const GENERIC_WRITE As Integer = &H40000000
	Public Const INVALID_HANDLE_VALUE As Integer = -1
	Public Const OPEN_EXISTING As Short = 3
	Public Const WAIT_TIMEOUT = 258
	''' <summary>
	''' A wait on a list of handles returns WAIT_OBJECT_0 + n when handle n is signalled, so the
	''' monitor loop reads 1 as its exit event.
	''' </summary>
	Public Const WAIT_OBJECT_0 As Short = 0
	Public Const ERROR_IO_PENDING As Integer = 997

	<DllImport("kernel32.dll")> _
	Public Function CancelIo(ByVal hFile As Integer) As Integer
	End Function

	<DllImport("kernel32.dll")> _
	Public Function CloseHandle(ByVal hObject As Integer) As Boolean
	End Function

	<DllImport("kernel32.dll", CharSet:=CharSet.Auto)> _
	Public Function CreateEvent(ByRef SecurityAttributes As SECURITY_ATTRIBUTES, ByVal bManualReset As Integer, ByVal bInitialState As Integer, ByVal lpName As String) As Integer
	End Function

	<DllImport("kernel32.dll", CharSet:=CharSet.Auto)> _
	Public Function ResetEvent(ByVal hEvent As Integer) As Integer
	End Function

	<DllImport("kernel32.dll", CharSet:=CharSet.Auto)> _
	Public Function CreateFile(ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByRef lpSecurityAttributes As SECURITY_ATTRIBUTES, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer
	End Function

	''' <summary>
	''' SetLastError lets Marshal.GetLastWin32Error tell ERROR_IO_PENDING (read queued) from a real
	''' failure when ReadFile returns 0. lpBuffer passes the first array element by reference, so
	''' the caller keeps the array pinned while a read is outstanding.
	''' </summary>
	<DllImport("kernel32.dll", SetLastError:=True)> _
	Public Function ReadFile(ByVal hFile As Integer, ByRef lpBuffer As Byte, ByVal nNumberOfBytesToRead As Integer, ByRef lpNumberOfBytesRead As Integer, ByRef lpOverlapped As OVERLAPPED) As Integer
	End Function

	''' <summary>
	''' Reports how an overlapped read ended: nonzero for success. With bWait nonzero it first
	''' waits for a read still pending.
	''' </summary>
	<DllImport("kernel32.dll")> _
	Public Function GetOverlappedResult(ByVal hFile As Integer, ByRef lpOverlapped As OVERLAPPED, ByRef lpNumberOfBytesTransferred As Integer, ByVal bWait As Integer) As Integer
	End Function

	<DllImport("kernel32.dll")> _
	Public Function WaitForSingleObject(ByVal hHandle As Integer, ByVal dwMilliseconds As Integer) As Integer
	End Function

	<DllImport("kernel32.dll")> _
	Public Function WriteFile(ByVal hFile As Integer, ByRef lpBuffer As Byte, ByVal nNumberOfBytesToWrite As Integer, ByRef lpNumberOfBytesWritten As Integer, ByVal lpOverlapped As Integer) As Boolean
	End Function


End Module
