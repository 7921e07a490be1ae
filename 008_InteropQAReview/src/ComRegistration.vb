Imports Microsoft.Win32
Imports System.Runtime.InteropServices

''' <summary>
''' The registry entries that make a COM-registered class an ActiveX control that hosts can place:
''' under HKEY_CLASSES_ROOT\CLSID\{class GUID}.
''' </summary>
Friend Module ComRegistration

    ''' <summary>
    ''' Key name under HKEY_CLASSES_ROOT, with the class GUID in braces and upper case, as in
    ''' CLSID\{GUID}.
    ''' </summary>
    Private Function ClassKeyName(ByVal t As Type) As String
        Return "CLSID\" & t.GUID.ToString("B").ToUpperInvariant()
    End Function

    Public Sub RegisterControl(ByVal t As Type)
        ' CreateSubKey opens the key if it already exists, so registering twice overwrites the
        ' values.
        Using classKey As RegistryKey = Registry.ClassesRoot.CreateSubKey(ClassKeyName(t))
            ' An empty Control subkey marks the class as an ActiveX control, and it is closed at
            ' once.
            classKey.CreateSubKey("Control").Close()
            Using miscStatus As RegistryKey = classKey.CreateSubKey("MiscStatus")
                ' OLEMISC_RECOMPOSEONRESIZE, CANTLINKINSIDE, INSIDEOUT, ACTIVATEWHENVISIBLE, SETCLIENTSITEFIRST
                miscStatus.SetValue("", "131457")
            End Using
            Using typeLib As RegistryKey = classKey.CreateSubKey("TypeLib")
                ' The type library GUID is the one derived from the class's assembly.
                typeLib.SetValue("", Marshal.GetTypeLibGuidForAssembly(t.Assembly).ToString("B").ToUpperInvariant())
            End Using
            Using version As RegistryKey = classKey.CreateSubKey("Version")
                Dim assemblyVersion As Version = t.Assembly.GetName().Version
                ' Only the major and minor parts are written, joined by a dot.
                version.SetValue("", assemblyVersion.Major & "." & assemblyVersion.Minor)
            End Using
        End Using
    End Sub

    Public Sub UnregisterControl(ByVal t As Type)
        ' False makes a missing key no error, so unregistering a class that is not registered does
        ' nothing.
        Registry.ClassesRoot.DeleteSubKeyTree(ClassKeyName(t), False)
    End Sub

End Module
