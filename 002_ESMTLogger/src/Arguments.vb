''' <summary>
''' Parses the process command line into name/value pairs and exposes three settings, each taken
''' from those pairs or from a built-in default. The constructor skips the first element, the
''' executable, and passes every remaining token to ParseArg. ParseArg stores NAME=value pairs with
''' the name upper-cased and shows a message box for anything else. Each property calls
''' CommandLineArgValue on its first read and caches a non-empty result, so a default such as the
''' timestamped log root is fixed when it is first requested.
''' </summary>
Public Class Arguments
    Private m_CommandLineArgs As New System.Collections.Specialized.StringDictionary()

    Public Sub New()
        Dim exeNameSkipped As Boolean = False
        For Each S As String In System.Environment.GetCommandLineArgs()
            If exeNameSkipped Then
                Me.ParseArg(S)
            Else
                ' Skip the .EXE name
                exeNameSkipped = True
            End If
        Next
    End Sub

    Private Sub ParseArg(ByVal arg As String)
        ' Only exactly one '=' is accepted. 'LogRoot=C:\x' splits into two parts, while 'a=b=c'
        ' gives three and 'flag' gives one, and both of those are rejected. 'a=' is accepted with
        ' an empty value.
        Dim ArgNameVal() As String = Split(arg, "=")
        If ArgNameVal.Length = 2 Then
            OutputDebugString("GlobalTracer.Arguments.ParseArg:" & vbTab & "ArgName: " & ArgNameVal(0) & ". Argval: " & ArgNameVal(1))
            ' Names are upper-cased so they match the upper-case constants used for lookups below;
            ' a repeated name makes StringDictionary.Add throw, and that exception leaves the
            ' constructor.
            m_CommandLineArgs.Add(UCase(ArgNameVal(0)), ArgNameVal(1))
        Else
            MessageBox.Show("Invalid argument format to GlobalTracer: " & arg & vbNewLine & _
                            "Arguments must be specified in the following form: " & vbNewLine & vbNewLine & _
                            "    ArgName=ArgValue" & vbNewLine & vbNewLine & _
                            "With no spaces either before or after the = sign")
        End If
    End Sub

    Private Declare Sub OutputDebugString Lib "kernel32" Alias "OutputDebugStringA" (ByVal lpOutputString As String)

#Region "Command line arguments"
    Private m_LogRoot As String = ""
    Private m_AppPath As String = ""
    Private m_AppName As String = ""

    Public ReadOnly Property LogRoot() As String
        Get
            ' An empty cache triggers the lookup, so an argument given with an empty value is
            ' looked up again on every read.
            If m_LogRoot.Length = 0 Then
                m_LogRoot = CommandLineArgValue("LOGROOT")
            End If
            Return m_LogRoot
        End Get
    End Property

    Public ReadOnly Property AppPath() As String
        Get
            If m_AppPath.Length = 0 Then
                m_AppPath = CommandLineArgValue("APPPATH")
            End If
            Return m_AppPath
        End Get
    End Property

    Public ReadOnly Property AppName() As String
        Get
            If m_AppName.Length = 0 Then
                m_AppName = CommandLineArgValue("APPNAME")
            End If
            Return m_AppName
        End Get
    End Property

    Private Function CommandLineArgValue(ByVal argname As String) As String
        If m_CommandLineArgs.ContainsKey(argname) Then
            Return m_CommandLineArgs(argname)
        Else
            Return DefaultArgValue(argname)
        End If
    End Function

    Private Function DefaultArgValue(ByVal argName As String) As String
        Select Case argName
            Case "LOGROOT"
                ' For example, 14:05 on March 7 gives "Mar07_1405"; the month abbreviation follows
                ' the current culture.
                Return Date.Now.ToString("MMMdd_HHmm")
            Case "APPPATH"
                Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\bradaTro\EditScriptMTV10"
            Case "APPNAME"
                Return "EditScriptMT"
            Case Else
                MessageBox.Show("No default value for argument named: " & argName)
                Return ""
        End Select
    End Function
#End Region
End Class
