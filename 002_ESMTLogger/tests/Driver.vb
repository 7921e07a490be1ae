Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices

''' <summary>
''' Started by the tests as "LOGROOT=.. APPPATH=.. APPNAME=..": it makes ESMTLogger's Form1 and
''' delivers messages to it as Windows does, through its WndProc with a COPYDATASTRUCT in
''' unmanaged memory, then closes it.
''' </summary>
Public Module Driver
    Private Const WM_COPYDATA As Integer = &H4A
    Private Const ESMT_NOTIFYPROCMON As Integer = 1024 + 1

    ' COPYDATASTRUCT as Windows lays it out: lpData is pointer-sized, so in a 64-bit process it
    ' starts at offset 16 and the text may lie above 4 GB.
    <StructLayout(LayoutKind.Sequential)>
    Private Structure CopyData
        Public dwData As IntPtr
        Public cbData As Integer
        Public lpData As IntPtr
    End Structure

    Public Sub Main(ByVal args() As String)
        Dim form As New ESMTLogger.Form1()
        form.Show()
        Console.WriteLine("caption=" & form.Text)
        Dim detailLog As String = Path.Combine(Argument(args, "APPPATH"), "Logs", Argument(args, "LOGROOT") & ".log")
        Send(form, 1, "detail one", 0)
        Send(form, 2, "summary one", 0)
        Send(form, 3, "error one", 0)
        Send(form, 1, "text<?xml version=""1.0""?><a><b>x</b></a>", 1)
        Send(form, 1, "bad<?xml version=""1.0""?><a><b>x</a>", 1)
        Console.WriteLine("written before a flush=" & File.Exists(detailLog))
        Dim until As Date = Date.Now.AddSeconds(2.5)
        Do While Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        Console.WriteLine("written after a flush=" & File.Exists(detailLog))
        Send(form, 1, "detail two", 0)
        Deliver(form, Message.Create(form.Handle, ESMT_NOTIFYPROCMON, IntPtr.Zero, IntPtr.Zero))
        form.Close()
    End Sub

    Private Function Argument(ByVal args() As String, ByVal name As String) As String
        Return args.First(Function(a) a.StartsWith(name & "=")).Substring(name.Length + 1)
    End Function

    Private Sub Send(ByVal form As Form, ByVal logType As Integer, ByVal text As String, ByVal wParam As Integer)
        Dim bytes() As Byte = System.Text.Encoding.Default.GetBytes(text)
        Dim data As New CopyData With {.dwData = New IntPtr(logType), .cbData = bytes.Length, .lpData = Marshal.AllocHGlobal(bytes.Length)}
        Marshal.Copy(bytes, 0, data.lpData, bytes.Length)
        Dim cds As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(data))
        Marshal.StructureToPtr(data, cds, False)
        Deliver(form, Message.Create(form.Handle, WM_COPYDATA, New IntPtr(wParam), cds))
    End Sub

    Private Sub Deliver(ByVal form As Form, ByVal msg As Message)
        Dim wndProc As MethodInfo = form.GetType().GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic)
        wndProc.Invoke(form, New Object() {msg})
    End Sub
End Module
