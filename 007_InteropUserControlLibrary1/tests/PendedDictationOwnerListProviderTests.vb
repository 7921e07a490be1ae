Imports System.IO

Public Class PendedDictationOwnerListProviderTests

    ''' <summary>
    ''' Runs once for the class and points NetLog at this folder with root tests, whose error and
    ''' detail logs the failure test reads.
    ''' </summary>
    Private Shared ReadOnly Root As String = Setup()

    Private Shared Function Setup() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "owners-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        DotNetTraceLibrary.NetLog.Init(dir, "tests")
        Return dir
    End Function

    ''' <summary>
    ''' Each call writes a new, uniquely named file, so several loads in one test read distinct
    ''' files.
    ''' </summary>
    Private Shared Function OwnersFile(ByVal content As String) As String
        Dim file As String = Path.Combine(Root, Guid.NewGuid().ToString("N") & ".xml")
        IO.File.WriteAllText(file, content)
        Return file
    End Function

    Private Shared Function Owner(ByVal id As String, ByVal name As String) As String
        Return "<dictationOwnerRow><ownerID>" & id & "</ownerID><ownerName>" & name & "</ownerName><ownerNameLong>" & name & ", MD</ownerNameLong>" &
               "<ownerGroupID>5</ownerGroupID><ownerGroupName>Cardiology</ownerGroupName></dictationOwnerRow>"
    End Function

    ''' <summary>
    ''' The owners are not sorted, so the asserts show that rows keep document order.
    ''' </summary>
    Private Shared ReadOnly ThreeOwners As String =
        "<InfoResponse><dictationOwner>" & Owner("31", "Zeta") & Owner("12", "Alpha") & Owner("7", "Mu") & "</dictationOwner></InfoResponse>"

    <Fact>
    Public Sub LoadDataFeedsAListControl()
        Dim provider As New PendedDictationOwnerListProvider()
        provider.LoadData(OwnersFile(ThreeOwners))
        Dim table As DataTable = provider.GetTableSource()
        Assert.Equal({"31", "12", "7"}, table.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ownerID"))).ToArray())
        Assert.Equal("Alpha, MD", table.Rows(1)("ownerNameLong"))
        Assert.Equal("Cardiology", table.Rows(2)("ownerGroupName"))

        ' Adding the combo box to a shown form gives it a binding context, so DataSource fills
        ' Items. GetItemText follows DisplayMember, and SelectedValue follows ValueMember.
        Using form As New Form(), combo As New ComboBox()
            form.Controls.Add(combo)
            form.Show()
            combo.DisplayMember = provider.GetDisplayMember()
            combo.ValueMember = provider.GetValueMember()
            combo.DataSource = table
            Assert.Equal({"Zeta", "Alpha", "Mu"}, combo.Items.Cast(Of Object).Select(Function(item) combo.GetItemText(item)).ToArray())
            combo.SelectedIndex = 1
            Assert.Equal("12", combo.SelectedValue)
        End Using
    End Sub

    <Fact>
    Public Sub AFileThatFailsIsLoggedAsAWarningAndTheLoadedDataIsKept()
        Dim provider As New PendedDictationOwnerListProvider()
        provider.LoadData(OwnersFile(ThreeOwners))
        ' A file without owner rows and a file that is not XML both fail. Each writes one severity
        ' 3 record and traces under the provider's full LoadData name, while the three rows from
        ' the first load stay.
        provider.LoadData(OwnersFile("<InfoResponse><other/></InfoResponse>"))
        provider.LoadData(OwnersFile("not xml"))
        Assert.Equal(3, provider.GetTableSource().Rows.Count)
        Dim records As String = File.ReadAllText(Path.Combine(Root, "Errors", "testsError.log"))
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(records, "<severity>3</severity>").Count)
        Assert.Contains(ControlChars.Tab & "InteropUserControlLibrary1.PendedDictationOwnerListProvider.LoadData" & ControlChars.Tab,
                        File.ReadAllText(Path.Combine(Root, "Logs", "tests.log")))
    End Sub

    <Fact>
    Public Sub TheTableIsRefusedBeforeLoadData()
        Dim provider As New PendedDictationOwnerListProvider()
        ' Asking for the table before any LoadData throws, and the message tells the caller to
        ' call LoadData.
        Dim refused As Exception = Assert.ThrowsAny(Of Exception)(Function() provider.GetTableSource())
        Assert.Contains("call the LoadData method", refused.Message)
    End Sub
End Class
