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

    ' Form1's COPYDATASTRUCT keeps lpData in 32 bits, so the texts are placed below 4 GB: in one
    ' block asked for at a low hint address (MAP_32BIT exists only on x86-64), each text at its
    ' own offset.
    <DllImport("libc")>
    Private Function mmap(ByVal addr As IntPtr, ByVal length As IntPtr, ByVal prot As Integer, ByVal flags As Integer, ByVal fd As Integer, ByVal offset As IntPtr) As IntPtr
    End Function
    Private Const PROT_READ_WRITE As Integer = 3
    Private Const MAP_PRIVATE_ANONYMOUS As Integer = &H2 Or &H20
    Private Const BLOCK_SIZE As Integer = 65536
    Private ReadOnly m_Block As IntPtr = LowBlock()
    Private m_Used As Integer

    Private Function LowBlock() As IntPtr
        Dim block As IntPtr = mmap(New IntPtr(&H10000000), New IntPtr(BLOCK_SIZE), PROT_READ_WRITE, MAP_PRIVATE_ANONYMOUS, -1, IntPtr.Zero)
        If block.ToInt64() = -1 OrElse block.ToInt64() + BLOCK_SIZE > UInteger.MaxValue Then
            Throw New InvalidOperationException("no memory below 4 GB for the messages' texts")
        End If
        Return block
    End Function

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
        Dim data As IntPtr = m_Block + m_Used
        m_Used += bytes.Length + 1
        Marshal.Copy(bytes, 0, data, bytes.Length)
        ' COPYDATASTRUCT: dwData (pointer size), cbData (32 bits), lpData (32 bits).
        Dim cds As IntPtr = Marshal.AllocHGlobal(IntPtr.Size + 8)
        Marshal.WriteIntPtr(cds, New IntPtr(logType))
        Marshal.WriteInt32(cds, IntPtr.Size, bytes.Length)
        Marshal.WriteInt32(cds, IntPtr.Size + 4, data.ToInt32())
        Deliver(form, Message.Create(form.Handle, WM_COPYDATA, New IntPtr(wParam), cds))
    End Sub

    Private Sub Deliver(ByVal form As Form, ByVal msg As Message)
        Dim wndProc As MethodInfo = form.GetType().GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic)
        wndProc.Invoke(form, New Object() {msg})
    End Sub
End Module
