' Keeps a list of server URLs for each realm in an XML file and hands them out one at a time for a
' chosen realm. GetNextUrl loads the file into m_AllServletDataset when that dataset has no
' tables. It then copies the realm's rows into m_FilteredRealmTable and steps m_CurrentRowIndex
' through them, setting ReachedLastRow when it returns the final row. RefreshListFromXML replaces
' the current realm's rows with those of a server response, keeps every other realm's rows, and
' rewrites the file. It also clears the cached state so the next GetNextUrl reloads.
' TransferIniToXML builds the file from settings-file lines matched by realm name, and most
' members log failures through NetLog and return a default value.
Imports System.IO
Imports System.Collections
Imports System.Runtime.InteropServices
Imports DotNetTraceLibrary
''' <summary>
''' The COM identity comes from ClassId, InterfaceId and EventsId below. COM clients bind to these
''' values, so changing them breaks existing registrations.
''' </summary>
<ProgId("SelreNix.AllServletURL.10"), ComClass(AllServletURL.ClassId, AllServletURL.InterfaceId, AllServletURL.EventsId)> _
Public Class AllServletURL

    Public Const ClassId As String = "7450B731-B02C-48C8-B4B0-5145D32960EB"
    Public Const InterfaceId As String = "8307D08B-2378-40EE-8D86-6E0327B89C43"
    Public Const EventsId As String = "E82306EE-55F6-43D8-A916-8D60342ACA58"

    Private m_DebugConfig As New Debuggingcls
    Public TStruct As TestStruct
    Public Class TestStruct
        Public structVar As String
    End Class
    ''' <summary>
    ''' Copy of the rows for one realm, named after that realm; GetNextUrl rebuilds it when the name
    ''' differs, and RefreshListFromXML sets it to Nothing to force a rebuild.
    ''' </summary>
    Private m_FilteredRealmTable As DataTable
    Private m_CurrentRealm As String
    Private m_currentResponseRow As Integer = 0
    Private m_DebugDS As New DataSet

    Private FilePath As New FilePathCls
    Private m_CurrentAllUrl As String = ""
    ''' <summary>
    ''' The realmName argument is not read; the value describes whichever realm GetNextUrl served
    ''' last.
    ''' </summary>
    Public Property ReachedLastRow(ByVal realmName As String) As Boolean
        Get
            Try
                NetLog.GlobalTrace("SelreNix.AllServletURL.ReachedLastRow", m_ReachedLastRow.ToString, , True)
                Return m_ReachedLastRow
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.AllServletURL.ReachedLastRow", NetLog.ErrorMessage(ex))
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                m_ReachedLastRow = value
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.AllServletURL.ReachedLastRow", NetLog.ErrorMessage(ex))
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Set by GetNextUrl on each call: True when the URL just returned came from the final filtered
    ''' row, or when the filtered table had no rows.
    ''' </summary>
    Private m_ReachedLastRow As Boolean = False
    ''' <summary>
    ''' Position in m_FilteredRealmTable of the row the next GetNextUrl call returns; reset to 0
    ''' whenever the dataset is reloaded, the filtered table is rebuilt, or the list is refreshed.
    ''' </summary>
    Private m_CurrentRowIndex As Integer = 0
    ''' <summary>
    ''' An empty Tables collection here means the URL file has to be read again; GetAllServletURLs
    ''' and RefreshListFromXML both clear it.
    ''' </summary>
    Private m_AllServletDataset As New DataSet("InfoServers")

    Private m_ListRefreshed As Boolean
    Private m_fileName As String
    Private m_Debugging As Boolean = False

    Public Sub ResetCurrentResponseRow()
        Try
            m_currentResponseRow = 0
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.AllServletURL.ResetCurrentResponseRow", NetLog.ErrorMessage(ex))
        End Try
    End Sub

    ''' <summary>
    ''' True only when the debug configuration is in debugging mode and reports that response files
    ''' are in use; in every other case it returns False. UseReponsesfiles gives the same result.
    ''' </summary>
    Public ReadOnly Property UseDebugReponses() As Boolean
        Get
            Try
                NetLog.GlobalTrace("SelreNix.AllServletURL.UseDebugReponses", "before Me.m_DebugConfig.UsingResponseFiles", , True)
                With Me.m_DebugConfig
                    If .Debugging Then
                        Return Me.m_DebugConfig.UsingResponseFiles
                    End If
                End With
                Return False
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.AllServletURL.UseDebugReponses", NetLog.ErrorMessage(ex))
                Return False
            End Try
        End Get
    End Property

    Public ReadOnly Property UseReponsesfiles() As Boolean
        Get
            Try
                With Me.m_DebugConfig
                    If .Debugging Then
                        Return Me.m_DebugConfig.UsingResponseFiles
                    End If
                End With
                Return False
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.AllServletURL.UseReponsesfiles", NetLog.ErrorMessage(ex))
                Return False
            End Try
        End Get
    End Property

    Public Sub logrealms2(ByVal realmrows() As DataRow)
        Try
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.AllServletURL.logrealms2", NetLog.ErrorMessage(ex))
        End Try
    End Sub

    Private Function RemoveRows() As Integer
        Try
            Dim count As Integer = 0
            Dim removeLocationsList() As Integer
            Dim InfoServerTable As DataTable
            InfoServerTable = Me.m_AllServletDataset.Tables(0)
            For i = 0 To InfoServerTable.Rows.Count - 1
                If InfoServerTable.Rows(i).Item("realm") = CurrentRealm Then
                    ReDim removeLocationsList(count)
                    removeLocationsList(count) = i
                    count = count + 1
                End If
            Next

            If removeLocationsList.Length > 0 Then
                For col = 0 To removeLocationsList.Length - 1
                    Me.m_AllServletDataset.Tables(0).Rows.RemoveAt(removeLocationsList(col))
                Next
            End If
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.AllServletURL.RemoveRows", NetLog.ErrorMessage(ex))
        End Try

    End Function
    ''' <summary>
    ''' An empty path falls back to the configured URL file path. A missing file gives a DataSet
    ''' with no tables rather than an error, which RefreshListFromXML checks for. A Nothing path
    ''' fails on Length, and the function then returns Nothing.
    ''' </summary>
    Public Function AllServletDataSetFromFile(ByVal allSErvletfilePath As String) As DataSet
        Try
            If allSErvletfilePath.Length = 0 Then
                allSErvletfilePath = CType(FilePath.AllServletURLPath, String)
            End If
            Dim allDs As New DataSet
            If My.Computer.FileSystem.FileExists(allSErvletfilePath) Then
                allDs.ReadXml(allSErvletfilePath)
            End If
            Return allDs
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.AllServletURL.AllServletDataSetFromFile", NetLog.ErrorMessage(ex))
        End Try

    End Function

    ''' <summary>
    ''' Returns the whole file as text, or "" when the file is missing or cannot be read.
    ''' </summary>
    Public Function GetAllSErvletStringFromFile(ByVal allSErvletfilePath As String) As String
        Try
            Dim xmlfile As String = ""
            If My.Computer.FileSystem.FileExists(allSErvletfilePath) Then
                xmlfile = My.Computer.FileSystem.ReadAllText(allSErvletfilePath)
            End If
            Return xmlfile
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.AllServletURL.GetAllSErvletStringFromFile", NetLog.ErrorMessage(ex))
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Example with three rows for the realm: calls return rows 0, 1 and 2, and the index advances
    ''' to 1 and then 2. The third call sees Count 3 = 2 + 1 and sets ReachedLastRow without
    ''' advancing, so further calls keep returning row 2. Errors caught by the outer handlers return
    ''' Nothing, not "".
    ''' </summary>
    Public Function GetNextUrl(ByVal realmName As Realm) As String
        Try
            Try

                ' RefreshListFromXML stamps and filters rows by this stored realm, so GetNextUrl
                ' has to run before a refresh for the intended realm.
                CurrentRealm = realmName.ToString
                NetLog.GlobalTrace("SelreNix.AllServletURL.GetNextUrl", " realm= " & realmName.ToString, , True)
                NetLog.GlobalTrace("SelreNix.AllServletURL.GetNextUrl", "Check row count in filter table", , True)

                ' Lazy load: this happens on the first call and after RefreshListFromXML or
                ' GetAllServletURLs has cleared the tables. If the file could not be read, the
                ' InfoServer lookup below returns Nothing and the outer handler logs the failure.
                If Me.m_AllServletDataset.Tables.Count = 0 Then
                    NetLog.GlobalTrace("SelreNix.AllServletURL.GetNextUrl", "Me.m_AllServletDataset.Tables.Count = 0", , True)
                    Me.m_CurrentRowIndex = 0
                    GetAllServletURLs()

                End If
                ' Built on the first call, and again for another realm or after a refresh. The
                ' filtered table is named after its realm.
                If Me.m_FilteredRealmTable Is Nothing OrElse Me.m_FilteredRealmTable.TableName <> realmName.ToString Then
                    NetLog.GlobalTrace("SelreNix.AllServletURL.GetNextUrl", " building m_FilteredRealmTable for " & realmName.ToString, , True)
                    Dim objView As DataView
                    objView = Me.m_AllServletDataset.Tables("InfoServer").DefaultView
                    ' Rows are matched on the enum name, which is what AddRows writes into the
                    ' realm column. The filter stays set on the table's shared default view.
                    objView.RowFilter = "realm = '" & realmName.ToString & "'"
                    ' ToTable copies the matching rows into a new table named after the realm, so
                    ' later changes to the dataset do not reach it until it is rebuilt.
                    Me.m_FilteredRealmTable = objView.ToTable(realmName.ToString)
                    Me.m_CurrentRowIndex = 0
                End If

                NetLog.GlobalTrace("SelreNix.AllServletURL.GetNextUrl", "currentIndex " & Me.m_CurrentRowIndex.ToString, , True)

                NetLog.GlobalTrace("SelreNix.AllServletURL.GetNextUrl", "m_FilteredRealmTable.Rows.count= :" & Me.m_FilteredRealmTable.Rows.Count.ToString, , True)
                Try
                    ' Reading a row index past the end of a DataRowCollection throws
                    ' IndexOutOfRangeException, which the handler below turns into ReachedLastRow
                    ' = True and "". This is the path taken when the realm has no rows.
                    Dim nexturl As String = CStr(Me.m_FilteredRealmTable.Rows(m_CurrentRowIndex)("infoServerURL"))
                    NetLog.GlobalTrace("SelreNix.AllServletURL.GetNextUrl", "GetNextUrl " & nexturl & " ---", , True)

                    NetLog.GlobalTrace("SelreNix.AllServletURL.GetNextUrl", "m_FilteredRealmTable.Rows.Count= " & Me.m_FilteredRealmTable.Rows.Count.ToString, , True)
                    NetLog.GlobalTrace("SelreNix.AllServletURL.GetNextUrl", "m_CurrentRowIndex= " & Me.m_CurrentRowIndex.ToString, , True)
                    ' The index advances only when the row just returned was not the last. The
                    ' last row is therefore repeated rather than wrapping back to row 0, and
                    ' callers are expected to watch ReachedLastRow.
                    If Me.m_FilteredRealmTable.Rows.Count = Me.m_CurrentRowIndex + 1 Then
                        Me.m_ReachedLastRow = True
                        NetLog.GlobalTrace("SelreNix.AllServletURL.GetNextUrl", "Me.m_ReachedLastRow = True", , True)
                    Else
                        Me.m_ReachedLastRow = False
                        NetLog.GlobalTrace("SelreNix.AllServletURL.GetNextUrl", "Me.m_ReachedLastRow = False", , True)
                        Me.m_CurrentRowIndex = Me.m_CurrentRowIndex + 1
                    End If
                    Return nexturl
                Catch ioex As System.IndexOutOfRangeException
                    Me.m_ReachedLastRow = True
                    Return ""
                Catch ex As Exception
                    Return ""
                End Try
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.AllServletURL.GetNextUrl", NetLog.ErrorMessage(ex))
            End Try
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.AllServletURL.GetNextUrl", NetLog.ErrorMessage(ex))
        End Try
    End Function


    Public Property CurrentAllURL() As String
        Get
            Try
                Return Me.m_CurrentAllUrl
            Catch ex As Exception
                Return ""
            End Try

        End Get
        Set(ByVal value As String)
            Try
                Me.m_CurrentAllUrl = value
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.AllServletURL.CurrentAllURL", NetLog.ErrorMessage(ex))
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Wraps the string for XmlReader.Create. A Nothing string makes the StringReader constructor
    ''' throw, and the function then returns Nothing.
    ''' </summary>
    Public Function XmlResponseStream(ByVal xmlString As String) As IO.StringReader
        Try
            Return New IO.StringReader(xmlString)
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.AllServletURL.xmlResponseStream", NetLog.ErrorMessage(ex))
        End Try
    End Function

    ''' <summary>
    ''' Tables are cleared first so ReadXml does not merge into stale tables. If the read fails, the
    ''' dataset stays empty and the next GetNextUrl call tries to load it again.
    ''' </summary>
    Public Sub GetAllServletURLs()
        Try
            Me.m_AllServletDataset.Tables.Clear()
            NetLog.GlobalTrace("SelreNix.AllServletURL.GetAllServletURLs", " from File: " & Me.FilePath.AllServletURLPath, , True)
            NetLog.GlobalTrace("SelreNix.AllServletURL.GetAllServletURLs", "Gettting urls from File " & Me.FilePath.AllServletURLPath, , True)
            Me.m_AllServletDataset.ReadXml(FilePath.AllServletURLPath)

        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.AllServletURL.GetAllServletURls", NetLog.ErrorMessage(ex))
        End Try
    End Sub

    ''' <summary>
    ''' Takes the URL column from the first row of the response's Institution table. A response
    ''' without that table, or with no rows in it, leaves url as "".
    ''' </summary>
    Public Sub SetURLNode(ByVal xmlResponse As String)
        Try
            Dim ds As New DataSet
            Dim settings As New Xml.XmlReaderSettings
            ' DTDs are ignored and no resolver is set, so the response parse does not fetch
            ' external resources.
            settings.DtdProcessing = Xml.DtdProcessing.Ignore
            settings.XmlResolver = Nothing
            ds.ReadXml(Xml.XmlReader.Create(Me.XmlResponseStream(Trim(xmlResponse)), settings))
            NetLog.GlobalTrace("SelreNix.AllServletURL.SetURLNode", "xmlresponse: " & xmlResponse, , True)
            Dim tbl As DataTable
            With ds
                For Each tbl In .Tables
                    NetLog.GlobalTrace("SelreNix.AllServletURL.SetURLNode", "table " & tbl.TableName, , True)
                Next
                If .Tables.IndexOf("Institution") >= 0 Then
                    Me.url = CStr(.Tables("Institution").Rows(0).Item("URL"))
                Else
                    Me.url = ""
                End If
            End With
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.AllServletURL.SetURLNode", NetLog.ErrorMessage(ex))
            Me.url = ""
        End Try
    End Sub

    ''' <summary>
    ''' Result example: the file holds ProdURL rows a and b and devURL row c, the current realm is
    ''' devURL, and the response lists d and e. The file is rewritten with d and e stamped devURL,
    ''' followed by a and b. Row c is dropped.
    ''' </summary>
    Public Sub RefreshListFromXML(ByVal xmlResponse As String)
        Try
            NetLog.GlobalTrace("SelreNix.AllServletURL.RefreshListFromXML", "xmlResponse: " & xmlResponse, , True)
            Dim responseDS As New DataSet
            Dim AllServletDS As DataSet

            Dim settings As New Xml.XmlReaderSettings
            settings.DtdProcessing = Xml.DtdProcessing.Ignore
            settings.XmlResolver = Nothing
            ' The response is trimmed before parsing, so leading whitespace does not stop the XML
            ' reader.
            responseDS.ReadXml(Xml.XmlReader.Create(Me.XmlResponseStream(Trim(xmlResponse)), settings))
            Try

                AllServletDS = AllServletDataSetFromFile(CStr(FilePath.AllServletURLPath))

            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.AllServletURL.RefreshListFromXML", ex)
            End Try
            If AllServletDS IsNot Nothing Then NetLog.GlobalTrace("SelreNix.AllServletURL.RefreshListFromXML", "aDs Table count " & AllServletDS.Tables.Count.ToString, , True)
            ' A missing or empty file is replaced by an empty InfoServer table with the standard
            ' columns, so the filter and merge below still have a source table.
            If AllServletDS Is Nothing OrElse AllServletDS.Tables.Count < 1 Then
                NetLog.GlobalTrace("SelreNix.AllServletURL.RefreshListFromXML", "aDs is nothing create it.", , True)
                AllServletDS = CreateInfoResponseDataset()
            End If
            NetLog.GlobalTrace("SelreNix.AllServletURL.RefreshListFromXML", "Before responseds.Tables(FilePath.InfoServerTableName)", , True)
            If (responseDS.Tables.IndexOf(FilePath.InfoServerTableName) >= 0) Then
                NetLog.GlobalTrace("SelreNix.AllServletURL.RefreshListFromXML", "Found " & Me.FilePath.InfoServerTableName, , True)
            Else
                NetLog.GlobalTrace("SelreNix.AllServletURL.RefreshListFromXML", "Did not find " & Me.FilePath.InfoServerTableName, , True)
            End If
            NetLog.GlobalTrace("SelreNix.AllServletURL.RefreshListFromXML", "current REalm " & m_CurrentRealm, , True)

            ' When the response has no table with the configured name, this lookup yields Nothing.
            ' The outer handler then logs the error, and the file and cached state stay unchanged.
            With responseDS.Tables(Me.FilePath.InfoServerTableName)
                ' Response rows carry no realm of their own, so each one is stamped with the realm
                ' from the last GetNextUrl call.
                If .Columns.IndexOf("realm") < 0 Then
                    .Columns.Add("realm")
                    Dim r As DataRow
                    For Each r In .Rows

                        r("realm") = m_CurrentRealm
                    Next
                End If
            End With
            NetLog.GlobalTrace("SelreNix.AllServletURL.RefreshListFromXML", "After responseds.Tables(FilePath.InfoServerTableName)", , True)
            NetLog.GlobalTrace("SelreNix.AllServletURL.RefreshListFromXML", "aDs.Tables(0).name:  " & AllServletDS.Tables(0).TableName, , True)
            Dim tbl As DataTable
            For Each tbl In AllServletDS.Tables
                NetLog.GlobalTrace("SelreNix.AllServletURL.RefreshListFromXML", "TableName " & tbl.TableName, , True)

            Next

            ''''spool through all tables to see ehat gets merged.
            Dim col As DataColumn
            For Each col In AllServletDS.Tables("InfoServer").Columns
                NetLog.GlobalTrace("SelreNix.AllServletURL.RefreshListFromXML", "Columnname " & col.ColumnName, , True)

            Next
            Dim view As New DataView(AllServletDS.Tables("InfoServer"))
            ' Keeps only stored rows of other realms. The current realm's old rows are dropped and
            ' its rows come solely from the response.
            view.RowFilter = "realm <> '" & m_CurrentRealm & "'"
            ' Merge appends the kept rows after the response rows; without a primary key, no row
            ' is matched or replaced.
            responseDS.Tables(Me.FilePath.InfoServerTableName).Merge(view.ToTable)
            Dim row As DataRow
            ' view.Table is the underlying table, so these traces list every stored column and
            ' row, including the ones the filter excluded.
            For Each col In view.Table.Columns
                NetLog.GlobalTrace("SelreNix.AllServletURL.RefreshListFromXML", "column name " & col.ColumnName, , True)
            Next
            For Each row In view.Table.Rows
                ' Item(1) is the second column, which is infoServerURL when the table came from
                ' CreateInfoResponseDataset.
                NetLog.GlobalTrace("SelreNix.AllServletURL.RefreshListFromXML", "row item(1) " & row.Item(1).ToString, , True)

            Next
            NetLog.GlobalTrace("SelreNix.AllServletURL.RefreshListFromXML", "FilePath.AllServletURLPath : " & Me.FilePath.AllServletURLPath, , True)
            ' The merged response dataset becomes the new URL file, and GetNextUrl reads it after
            ' the reset below.
            responseDS.WriteXml(Me.FilePath.AllServletURLPath)
            If My.Computer.FileSystem.FileExists(CStr(Me.FilePath.AllServletURLPath)) Then
                NetLog.GlobalTrace("SelreNix.AllServletURL.RefreshListFromXML", "FilePath.AllServletURLPath " & Me.FilePath.AllServletURLPath, , True)
            Else
                NetLog.GlobalTrace("SelreNix.AllServletURL.RefreshListFromXML", "FilePath.AllServletURLPath does not exist", , True)
            End If
            ' The rotation restarts, and GetNextUrl reads the rewritten file again.
            Me.m_CurrentRowIndex = 0
            Me.m_FilteredRealmTable = Nothing
            Me.m_AllServletDataset.Tables.Clear()
            Me.ListRefreshed = True
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.AllServletURL.RefreshListFromXML", NetLog.ErrorMessage(ex))
        End Try

    End Sub

    ''' <summary>
    ''' Writes the settings file's URLs of each Realm member as InfoServer rows with their realm,
    ''' the list that GetNextUrl and RefreshListFromXML read.
    ''' </summary>
    Public Sub TransferIniToXML()
        Try
            ' Replaces the in-memory list with an empty InfoServer table before rows are added. On
            ' success the file then holds only ProdURL and devURL rows.
            m_AllServletDataset = CreateInfoResponseDataset()
            Me.AddRows(CStr(Realm.ProdURL))
            Me.AddRows(CStr(Realm.devURL))
            m_AllServletDataset.WriteXml(Me.FilePath.AllServletURLPath)
            ' The schema file name is joined directly onto AppPath, so AppPath is expected to end
            ' with a path separator.
            m_AllServletDataset.WriteXmlSchema(Me.FilePath.AppPath & "All_schema.xml")
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.AllServletURL.TransferIniToXML", NetLog.ErrorMessage(ex))
        End Try
    End Sub

    Public Function CreateTable(ByVal newTable As Realm) As DataTable

        Try
            Return New DataTable(newTable.ToString)
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.AllServletURL.CreateTable", NetLog.ErrorMessage(ex))
        End Try
    End Function
    Private Sub AddRows(ByVal serverName As String)
        ' serverName carries the enum's numeric value as text, since CStr of a Realm gives the
        ' number and not the name. It is turned back into a Realm here for the realm column.
        Dim urlArray() As String = Me.GetURLs(CInt(serverName))
        ' GetURLs runs before this Try, so a failure while reading the settings file reaches
        ' TransferIniToXML's handler and no file is written.
        Try
            Dim tableName As String = CType(CInt(serverName), Realm).ToString
            Dim url As String
            Dim urlRow As DataRow
            For Each url In urlArray
                urlRow = Me.m_AllServletDataset.Tables(Me.FilePath.InfoServerTableName).NewRow
                urlRow("infoServerURL") = url
                urlRow("realm") = tableName
                Me.m_AllServletDataset.Tables(Me.FilePath.InfoServerTableName).Rows.Add(urlRow)
            Next url
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.AllServletURL.AddRows", NetLog.ErrorMessage(ex))
        End Try
    End Sub

    ''' <summary>
    ''' The settings file is opened before the Try, so a missing file raises to the caller; once it
    ''' is open, Finally closes it on every path.
    ''' </summary>
    Private Function getUrlList(ByVal serverName As Realm) As ArrayList
        Dim streamReader As New IO.StreamReader(FilePath.EditScriptClientIniPath)
        Dim valuePair() As String
        Dim ULine As String = ""
        Dim line As String = ""
        Dim col As New ArrayList

        ' An invalid realm only shows a message box; the scan still runs with that realm's name.
        If FilePath.IsValidRealm(serverName.ToString) = False Then
            MsgBox(CInt(serverName) & " is not valid realm")
        End If
        Try

            While Not streamReader.EndOfStream

                line = streamReader.ReadLine()
                ULine = UCase(line)
                ' Case-insensitive substring match on the whole line. A line that mentions the
                ' realm name anywhere, in its key or its value, is taken, so devURL matches lines
                ' such as DEVURL2=...
                If ULine.Contains(UCase(serverName.ToString)) Then
                    ''*** it grabs all pairs with url in name, could be problemtaic for droping evironment with extra instances
                    valuePair = line.Split("=")
                    col.Add(valuePair(1))
                End If

            End While
            Return col
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.AllServletURL.getUrlList", NetLog.ErrorMessage(ex))
            Return col
        Finally
            streamReader.Close()
        End Try
    End Function
    ''' <summary>
    ''' Copies the collected URLs into an array. No matches gives ReDim urls(-1), a zero-length
    ''' array, so AddRows adds no rows for that realm.
    ''' </summary>
    Private Function GetURLs(ByVal serverName As Realm) As String()
        Dim count As Integer = 0
        Dim urlCollection As ArrayList = Me.getUrlList(serverName)
        Dim url As String
        Dim urls() As String
        If FilePath.IsValidRealm(serverName.ToString) = False Then
            MsgBox(CInt(serverName) & " is not valid realm")
        End If
        Try


            ReDim urls(urlCollection.Count - 1)
            For Each url In urlCollection
                urls(count) = url
                count = count + 1

            Next
            Return urls
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.AllServletURL.GetURLs", NetLog.ErrorMessage(ex))
            ReDim urls(0)
            urls(0) = ""
            Return urls
        End Try
    End Function

    Public Property ListRefreshed() As Boolean
        Get
            Try

                Return Me.m_ListRefreshed

            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.AllServletURL.ListRefreshed", NetLog.ErrorMessage(ex))
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Me.m_ListRefreshed = value
        End Set
    End Property

    Public Property AppPath() As String
        Get

            Try
                Return Me.FilePath.AppPath

            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.AllServletURL.AppPath", NetLog.ErrorMessage(ex))
                Return ""
            End Try
        End Get
        Set(ByVal value As String)

            Try
                Me.FilePath.AppPath = value
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.AllServletURL.AppPath", NetLog.ErrorMessage(ex))
            End Try
        End Set
    End Property
    Public Property CurrentDatabaseURL() As Integer
        Get

        End Get
        Set(ByVal value As Integer)

        End Set
    End Property
    ''' <summary>
    ''' Passes through the debug configuration's flag; unlike the properties above, this getter has
    ''' no handler.
    ''' </summary>
    Public ReadOnly Property Debugging() As Boolean
        Get
            Return Me.m_DebugConfig.Debugging
        End Get

    End Property

    ''' <summary>
    ''' Set by GetNextUrl and read by RefreshListFromXML to stamp and filter rows; it stays Nothing
    ''' until one of them is set.
    ''' </summary>
    Public Property CurrentRealm() As String
        Get
            Try
                NetLog.GlobalTrace("SelreNix.AllServletURL.CurrentRealm", "The current realm is " & m_CurrentRealm, , True)
                Return m_CurrentRealm
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.AllServletURL.CurrentRealm", NetLog.ErrorMessage(ex))
            End Try
        End Get
        Set(ByVal value As String)
            Try
                m_CurrentRealm = value
                NetLog.GlobalTrace("SelreNix.AllServletURL.CurrentRealm", "setting curretnREalm to " & value, , True)
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.AllServletURL.CurrentRealm", NetLog.ErrorMessage(ex))
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Builds the empty list layout: dataset InfoResponse with table InfoServer and columns id,
    ''' infoServerURL and realm. All three are String columns, the DataColumn default. AddRows fills
    ''' only the URL and realm.
    ''' </summary>
    Public Function CreateInfoResponseDataset() As DataSet
        Try
            NetLog.GlobalTrace("SelreNix.AllServletURL.CreateInfoResponseDataset", "Creating ResponseDataset", , True)
            Dim responseDs As New DataSet("InfoResponse")
            Dim infoServerTable As New DataTable("InfoServer")
            responseDs.Tables.Add(infoServerTable)
            Dim id As New DataColumn("id")
            Dim servletUrl As New DataColumn("infoServerURL")
            Dim realm As New DataColumn("realm")
            responseDs.Tables(infoServerTable.TableName).Columns.Add(id)
            responseDs.Tables(infoServerTable.TableName).Columns.Add(servletUrl)
            responseDs.Tables(infoServerTable.TableName).Columns.Add(realm)
            NetLog.GlobalTrace("SelreNix.AllServletURL.CreateInfoResponseDataset", "responseDs Tables", , True)

            Dim tbl As DataTable
            For Each tbl In responseDs.Tables
                NetLog.GlobalTrace("SelreNix.AllServletURL.CreateInfoResponseDataset", "Table: " & tbl.TableName, , True)

            Next

            Return responseDs
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.AllServletURL.CreateInfoResponseDataset", NetLog.ErrorMessage(ex))

        End Try
    End Function

    Private m_AllServletFileCount As Integer

    Public Property AllServletFileCount() As Integer
        Get

        End Get
        Set(ByVal value As Integer)

        End Set
    End Property

    Public Property CurrentAllServletFileXML() As String

        Get
            Return Me.m_CurrentAllServletFileXML
        End Get
        Set(ByVal value As String)
            Me.m_CurrentAllServletFileXML = value
        End Set
    End Property
    Private m_CurrentAllServletFileXML As String

    ''' <summary>
    ''' Errors come back as text beginning " Error " instead of an exception, so callers cannot tell
    ''' them from a response by type.
    ''' </summary>
    Public Function GetNextDebugResponse() As String
        Try

            Return m_DebugConfig.GetNextresponse
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.AllServletURL.GetNextDebugResponse", NetLog.ErrorMessage(ex))
            Return " Error " & ex.Message
        End Try

    End Function

    ''' <summary>
    ''' The setter also hands the id, as text, to the debug configuration, so it needs to be set
    ''' before debug responses are read.
    ''' </summary>
    Public Property LocationID() As Integer
        Get
            Return Me.m_locationID
        End Get
        Set(ByVal value As Integer)
            Me.m_locationID = value
            m_DebugConfig.LocationId = CStr(value)
        End Set
    End Property
    Private m_locationID As Integer

    Public Property InstitutionID() As Integer
        Get

        End Get
        Set(ByVal value As Integer)

        End Set
    End Property

    Public Property directoryName() As Integer
        Get

        End Get
        Set(ByVal value As Integer)

        End Set
    End Property

    Public Property name() As Integer
        Get

        End Get
        Set(ByVal value As Integer)

        End Set
    End Property

    ''' <summary>
    ''' Written by SetURLNode, which sets "" whenever the response has no usable Institution URL.
    ''' </summary>
    Public Property url() As String
        Get
            Return Me.m_url

        End Get
        Set(ByVal value As String)
            Me.m_url = value
        End Set

    End Property
    Private m_url As String = ""
End Class 'End Class
