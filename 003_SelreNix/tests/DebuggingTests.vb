Imports System.IO

''' <summary>
''' Debuggingcls keeps its files in the editor's folder under APPDATA, shared by the whole run, so
''' each test removes what it wrote.
''' </summary>
Public Class DebuggingTests

    ''' <summary>
    ''' Settings file that both AllServletURL and CachedUrl read. Each test deletes it first, so the
    ''' next construction starts from the defaults.
    ''' </summary>
    Private Shared ReadOnly Property DebugFile As String
        Get
            Return Path.Combine(EditorFolder, "3HFDebugging.xml")
        End Get
    End Property

    <Fact>
    Public Sub TheFirstUseWritesTheDefaultsWithDebuggingOff()
        ' Deleting it first makes the constructor below the first use, and that use must create
        ' the file. File.Delete does nothing when the file is absent.
        File.Delete(DebugFile)
        Try
            Dim servlets As New AllServletURL()
            Assert.False(servlets.UseDebugReponses)
            Assert.True(File.Exists(DebugFile))
            Assert.Contains("<DEBUG>N</DEBUG>", File.ReadAllText(DebugFile))
            ' With debugging off, no response file is read, and the next response is the empty
            ' string.
            Assert.Equal("", servlets.GetNextDebugResponse())
            Assert.True(CBool(New CachedUrl().UseCachedURLS))
        Finally
            File.Delete(DebugFile)
        End Try
    End Sub

    <Fact>
    Public Sub DebugResponsesAreWrittenAndHandedOutInTurn()
        File.Delete(DebugFile)
        Try
            Dim servlets As New AllServletURL()
            Assert.False(servlets.UseDebugReponses)
            ' Flips the three switches in the defaults just written. Each Replace matches the
            ' exact default element, so a change to how the defaults are written would leave the
            ' file unchanged and fail the asserts below.
            File.WriteAllText(DebugFile, File.ReadAllText(DebugFile).Replace("<DEBUG>N</DEBUG>", "<DEBUG>Y</DEBUG>").
                              Replace("<UseResponseFiles>N</UseResponseFiles>", "<UseResponseFiles>Y</UseResponseFiles>").
                              Replace("<UseCachedURLS>Y</UseCachedURLS>", "<UseCachedURLS>N</UseCachedURLS>"))
            ' The edited settings are read through a fresh instance.
            servlets = New AllServletURL()
            Assert.True(servlets.UseDebugReponses)
            Assert.False(CBool(New CachedUrl().UseCachedURLS))
            Dim responses As New List(Of String)
            ' Four calls over three response files, so the fourth wraps round to the first, as the
            ' check on responses(3) shows.
            For i As Integer = 1 To 4
                responses.Add(servlets.GetNextDebugResponse())
            Next
            For i As Integer = 1 To 3
                Assert.Equal(File.ReadAllText(Path.Combine(EditorFolder, "Response" & i & ".xml")), responses(i - 1))
            Next
            Assert.Equal(responses(0), responses(3))
            ' Only the file that InstitutionResponseIndex (2) names holds the Institution table.
            Assert.DoesNotContain("<Institution>", responses(0))
            Assert.Contains("<Institution>", responses(1))
            Assert.DoesNotContain("<Institution>", responses(2))
            Assert.Contains("<infoServerURL>", responses(0))
        Finally
            ' Turning on response files writes Response1 to Response3 into the shared editor
            ' folder, so every XML file there is removed, the settings file included.
            For Each leftOver As String In Directory.GetFiles(EditorFolder, "*.xml")
                File.Delete(leftOver)
            Next
        End Try
    End Sub
End Class
