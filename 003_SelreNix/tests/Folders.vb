Imports System.IO

''' <summary>
''' APPDATA and XDG_CONFIG_HOME point at one temporary folder for the whole run, which holds the
''' editor's folder (where Debuggingcls keeps its files); NetLog writes there too. Each test gets
''' an application folder of its own holding the realm file.
''' </summary>
Friend Module Folders
    Private ReadOnly m_Root As String = Setup()

    Private Function Setup() As String
        Dim root As String = Path.Combine(Path.GetTempPath(), "selrenix-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(root, "bradaTro", "EditScriptMTV10"))
        Environment.SetEnvironmentVariable("APPDATA", root)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", root)
        DotNetTraceLibrary.NetLog.Init(root, "tests")
        Return root
    End Function

    Public ReadOnly Property EditorFolder As String
        Get
            Return Path.Combine(m_Root, "bradaTro", "EditScriptMTV10")
        End Get
    End Property

    Public Function NewAppFolder() As String
        Dim dir As String = Path.Combine(m_Root, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "LoginRealm.xml"),
            "<realms><option><name>ProdURL</name></option><option><name>devURL</name></option>" &
            "<option><name>ProdURL</name></option><option><name>PlayURL</name></option></realms>")
        Return dir
    End Function
End Module
