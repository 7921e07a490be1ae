' Keeps a cached database URL for each realm and institution, with its real-time path, template
' chooser, institution ID, directory name, location ID and URL stem. These live in a DataSet table
' that is saved to and reloaded from an XML file at the path held by m_FilePaths. GetURLFromCache
' is the read path: it loads the table on first use through GetCachedRows and InitializeCache,
' filters on realm and institution, and copies the first matching row into the fields the
' properties expose. It then sets RetrievedURL, so repeat calls return CurrentDatabaseURL without
' touching the table. PutURLInCache is the write path: it looks the pair up through
' GetURLFromCache, removes one matching row, appends the new row and rewrites the whole file. Both
' paths share the RetrievedURL flag and the current-value fields, which hold values from the most
' recent row read.
Imports System.Data
Imports DotNetTraceLibrary
Imports DotNetTraceLibrary.NetLog


''' <summary>
''' Exposes the public members to COM under the class, interface and events identifiers declared
''' below, creatable through the ProgId on the next line.
''' </summary>
<ComClass(CachedUrl.ClassId, CachedUrl.InterfaceId, CachedUrl.EventsId)> _
<System.Runtime.InteropServices.ProgId("SelreNix.CachedUrl.10")> _
Public Class CachedUrl

#Region "COM GUIDs"
    Public Const ClassId As String = "4143601F-E036-4F6B-9F49-BAB5574ADC54"
    Public Const InterfaceId As String = "8F8C94E1-4438-41A5-9996-0D02D4E4D0E3"
    Public Const EventsId As String = "CAD8073E-6846-43E3-AC6A-82ED9C9015F3"
#End Region

    ''' <summary>
    ''' Consulted only by UseCachedURLS, and only when debugging is on.
    ''' </summary>
    Private m_DebugConfig As New Debuggingcls
    Private m_connectionInfo As Object = New ConnectionInfo
    Private m_FilePaths As New FilePathCls
    ''' <summary>
    ''' Holds the whole cache; its DataSet name becomes the root element when WriteXml saves it.
    ''' </summary>
    Private m_UrlCacheDS As New DataSet("CachedURLs")
    ''' <summary>
    ''' Set only by GetURLFromCache: True when a matching row was found, False when none matched or
    ''' the table was not found.
    ''' </summary>
    Private m_CachedURLExists As Boolean
    ''' <summary>
    ''' Shared by RetrievedURL and AttemptedRetrieval; once True, GetURLFromCache returns
    ''' CurrentDatabaseURL without reading the table.
    ''' </summary>
    Private m_RetrievedInstitutionURL As Boolean = False
    Private m_CurrentDatabaseURL As String = ""
    Private m_CurrentUrlStem As String = ""
    ''' <summary>
    ''' Column names for a newly built table, in the same order as CachedFields; PutURLInCache
    ''' writes the last five fields by position, so the two lists must keep matching order.
    ''' </summary>
    Private m_UrlCacheFields() As String = {"realm", "institution", "databaseURL", "RealTimePath", "RealTimeTemplateChooser", "institutionID", "directoryName", "locationID", "urlStem"}
    Private m_ServletURL As New AllServletURL
    ''' <summary>
    ''' Name of the one table every lookup and write addresses; a DataSet without a table of this
    ''' name is treated as not yet loaded.
    ''' </summary>
    Private m_URLTableName As String = "DatabaseURLs"
    Private m_currentIndex As Integer
    Private m_AllServletListRefreshed As Boolean
    Private m_CurrentLocationId As String = ""
    Private m_InstitutionDirectory As String = ""
    Private m_InstitutionID As String = ""
    Private m_RealTimePath As String
    Private m_RealTimeTemplateChooser As String
    Private m_numRetries As Integer


    ''' <summary>
    ''' Each member's name is a column name and its value (realm = 0 through urlStem = 8) is that
    ''' column's position. For example, CachedFields.locationID.ToString gives "locationID", while
    ''' CachedFields.locationID passed bare selects column 7.
    ''' </summary>
    Enum CachedFields
        realm
        institution
        databaseURL
        RealTimePath
        RealTimeTemplateChooser
        institutionID
        directoryName
        locationID
        urlStem
    End Enum

    ''' <summary>
    ''' Replacing the DataSet replaces the cache every lookup reads; if the new one has no
    ''' DatabaseURLs table, the next GetCachedRows call loads the file into it.
    ''' </summary>
    Public Property UrlCacheDataset() As DataSet
        Get
            Try
                Return m_UrlCacheDS
            Catch ex As Exception
                GlobalErrorsLog("SelreNix.CachedUrl.UrlCacheDataset", ErrorMessage(ex))
            End Try
        End Get
        Set(value As DataSet)
            Try
                m_UrlCacheDS = value
            Catch ex As Exception
                GlobalErrorsLog("SelreNix.CachedUrl.UrlCacheDataset", ErrorMessage(ex))
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Returns True outside debugging; with debugging on, the debug configuration decides. Declared
    ''' without a type, so callers receive an Object.
    ''' </summary>
    Public ReadOnly Property UseCachedURLS()
        Get
            Try
                If m_DebugConfig.Debugging Then
                    Return m_DebugConfig.UseCachedURLS
                Else
                    Return True
                End If
            Catch ex As Exception
                GlobalErrorsLog("SelreNix.CachedUrl.UseCachedURLS", ErrorMessage(ex))
            End Try
        End Get

    End Property

    ''' <summary>
    ''' Same flag as RetrievedURL; setting either to False makes the next GetURLFromCache search the
    ''' table again.
    ''' </summary>
    Public Property AttemptedRetrieval() As Boolean
        Set(value As Boolean)
            Try
                m_RetrievedInstitutionURL = value
            Catch ex As Exception
                GlobalErrorsLog("SelreNix.CachedUrl.AttemptedRetrieval", ErrorMessage(ex))
            End Try
        End Set
        Get
            Try
                Return m_RetrievedInstitutionURL
            Catch ex As Exception
                GlobalErrorsLog("SelreNix.CachedUrl.AttemptedRetrieval", ErrorMessage(ex))
            End Try

        End Get
    End Property
    ''' <summary>
    ''' Reports the outcome of the last table read in GetURLFromCache; the setter discards its
    ''' value.
    ''' </summary>
    Public Property URLCacheExists() As Boolean
        Get
            Try
                Return m_CachedURLExists
            Catch ex As Exception
                GlobalErrorsLog("SelreNix.CachedUrl.URLCacheExists", ErrorMessage(ex))
                Return False
            End Try
        End Get
        Set(value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Passes through to m_FilePaths, which also supplies the cache file path.
    ''' </summary>
    Public Property AppPath() As String
        Get
            Try

                Return m_FilePaths.AppPath
            Catch ex As Exception
                GlobalErrorsLog("SelreNix.CachedUrl.AppPath", ErrorMessage(ex))
                Return ""
            End Try
        End Get
        Set(value As String)
            Try
                m_FilePaths.AppPath = value
            Catch ex As Exception
                GlobalErrorsLog("SelreNix.CachedUrl.AppPath", ErrorMessage(ex))
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Returns the rows for realmName and institution, loading the cache from file first when the
    ''' DatabaseURLs table is absent. An invalid realm only raises a message box and the lookup
    ''' still goes on; a failed Select is logged and Nothing is returned.
    ''' </summary>
    Private Function GetCachedRows(ByVal realmName As String, ByVal institution As String) As DataRow()
        Dim cachedRows As DataRow()
        Dim DBURLSelectForInstitutionSql As String
        If Not m_FilePaths.IsValidRealm(realmName) Then
            MsgBox(realmName & " is not valid realm")
        End If

        If Not CachedDataSetExists() Then
            InitializeCache()
        End If

        ' Single quotes are doubled because DataTable.Select parses a filter expression with
        ' quoted literals; institution St John's becomes institution= 'St John''s'.
        DBURLSelectForInstitutionSql = "realm= '" & realmName.ToString.Replace("'", "''") & "' and institution= '" & Replace(institution, "'", "''") & "'"
        Try
            cachedRows = UrlCacheDataset.Tables(m_URLTableName).Select(DBURLSelectForInstitutionSql)
        Catch ex As NullReferenceException
            GlobalErrorsLog("SelreNix.CachedUrl.GetCachedRows", ex)

        Catch ex As Exception
            GlobalErrorsLog("SelreNix.CachedUrl.GetCachedRows", ex)
        End Try

        Return cachedRows
    End Function

    ''' <summary>
    ''' Returns the cached database URL for the pair, or "" when none is cached or the table lookup
    ''' fails; an error outside the inner handlers is logged and leaves the result Nothing.
    ''' </summary>
    Public Function GetURLFromCache(realmName As String, institution As String) As String
        Dim cachedRows As DataRow()
        Dim DBURLSelectForInstitutionSql As String
        Try

            GlobalTrace("SelreNix.CachedUrl.GetURLFromCache", "Before initialize cache" & realmName & " < realmname ")

            ' Once a URL has been taken from a row, later calls return the stored value whatever
            ' realm and institution they pass.
            If RetrievedURL Then
                GlobalTrace("SelreNix.CachedUrl.GetURLFromCache", " already retrieved URL exiting")
                Return CurrentDatabaseURL
            End If

            ' GetCachedRows checks the realm and loads the cache.
            cachedRows = GetCachedRows(realmName, institution)

            GlobalTrace("SelreNix.CachedUrl.GetURLFromCache", "filtering on REalm " & realmName & " institution " & institution & " < ")

            ' Same filter as GetCachedRows builds; the Select runs again, so the rows returned
            ' above are replaced by this result.
            DBURLSelectForInstitutionSql = "realm= '" & realmName.ToString.Replace("'", "''") & "' and institution= '" & Replace(institution, "'", "''") & "'"


            Try
                cachedRows = UrlCacheDataset.Tables(m_URLTableName).Select(DBURLSelectForInstitutionSql)
                ' No match leaves RetrievedURL False, so the next call searches again.
                If cachedRows.Length = 0 Then
                    GlobalTrace("SelreNix.CachedUrl.GetURLFromCache", "No rows returned")
                    m_CachedURLExists = False
                    Return ""
                Else
                    GlobalTrace("SelreNix.CachedUrl.GetURLFromCache", cachedRows.Length.ToString & " Rows returned")
                    m_CachedURLExists = True
                    ' Only the first matching row is used. Converting DBNull to String throws, so
                    ' a row missing any of these three values ends in the general handler below
                    ' and yields "".
                    m_RealTimePath = cachedRows(0).Item("RealTimePath")
                    m_RealTimeTemplateChooser = cachedRows(0).Item("RealTimeTemplateChooser")
                    m_CurrentDatabaseURL = cachedRows(0).Item("databaseURL")
                    'You must set this or you will get into a loop.. call Response.Redirect(ss) doesn't clear vriables and so you will
                    'forever get into a loop resolving the tempate. It is set once the row's cells have been read, so a row that
                    'fails to read leaves later lookups reading the cache.
                    RetrievedURL = True
                    ' Each of the four optional cells has its own handler, so a missing column or
                    ' DBNull is traced and the member keeps its earlier value instead of failing
                    ' the lookup; only urlStem is reset to "", and only on a
                    ' NullReferenceException.
                    Try
                        m_CurrentLocationId = cachedRows(0).Item("locationID")
                    Catch ex As Exception
                        GlobalTrace("SelreNix.CachedUrl.GetURLFromCache", " cachedRows(0).Item(locationID) " & ex.Message)

                    End Try
                    Try
                        m_CurrentUrlStem = cachedRows(0).Item("urlStem")
                    Catch ex As NullReferenceException
                        m_CurrentUrlStem = ""
                    Catch ex As Exception
                        GlobalTrace("SelreNix.CachedUrl.GetURLFromCache", " cachedRows(0).Item(urlStem) " & ex.Message)
                    End Try

                    Try
                        m_InstitutionDirectory = cachedRows(0).Item("directoryName")
                    Catch ex As Exception
                        GlobalTrace("SelreNix.CachedUrl.GetURLFromCache", "directoryName " & ex.Message)

                    End Try
                    Try
                        m_InstitutionID = cachedRows(0).Item("institutionID")
                    Catch ex As Exception
                        GlobalTrace("SelreNix.CachedUrl.GetURLFromCache", "cachedRows(0).Item(institutionID)" & ex.Message)

                    End Try

                    ' Same value as was just stored in m_CurrentDatabaseURL.
                    Return cachedRows(0).Item("databaseURL")

                End If

            Catch ex As NullReferenceException
                ' Reached when Tables(m_URLTableName) returns Nothing, for instance when the file
                ' loaded a table under another name; the pair is then reported as uncached.
                m_CachedURLExists = False
                Return ""
            Catch ex As Exception
                GlobalErrorsLog("SelreNix.CachedUrl.GetURLFromCache", ex)
            End Try

            ' Reached after a logged error from the Select or from reading a required cell.
            Return ""
        Catch ex As Exception
            GlobalErrorsLog("SelreNix.CachedUrl.GetURLFromCache", ErrorMessage(ex))
        End Try
    End Function

    Private Function CachedDataSetExists() As Boolean
        Try
            ' IndexOf returns -1 when no table has this name.
            Return UrlCacheDataset.Tables.IndexOf(m_URLTableName) >= 0
        Catch ex As Exception
            GlobalErrorsLog("SelreNix.CachedUrl.CachedDataSetExists", ErrorMessage(ex))
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Loads the cache from the XML file, or builds an empty DatabaseURLs table when there is no
    ''' file.
    ''' </summary>
    Private Sub InitializeCache()
        Try
            If My.Computer.FileSystem.FileExists(m_FilePaths.InstitutionUrlPath) Then
                ' Clear empties the rows of every table but keeps their columns, so ReadXml fills
                ' them afresh rather than adding to old rows.
                UrlCacheDataset.Clear()


                UrlCacheDataset.ReadXml(m_FilePaths.InstitutionUrlPath)
                GlobalTrace("SelreNix.CachedUrl.InitializeCache", "InstitutionUrlPath exists " & m_FilePaths.InstitutionUrlPath)

            Else
                GlobalTrace("SelreNix.CachedUrl.InitializeCache", "InstitutionUrlPath Does not exist " & m_FilePaths.InstitutionUrlPath)
                CreateURLCacheDS()

            End If
            ' Covers a file that loads no tables at all; a DataSet that already holds some other
            ' table gets no DatabaseURLs table here.
            If UrlCacheDataset.Tables.Count = 0 Then
                UrlCacheDataset.Tables.Add(CreateURLCacheTable)
            End If

        Catch ex As Exception
            GlobalErrorsLog("SelreNix.CachedUrl.InitializeCache", ErrorMessage(ex))
        End Try
    End Sub


    ''' <summary>
    ''' Replaces the row for realm and institution with the given values and saves the whole cache
    ''' to the XML file. A blank realm or institution returns at once, and errors are logged, not
    ''' rethrown. Because it starts with GetURLFromCache, a call also loads the cache and, when a
    ''' row exists, sets RetrievedURL and the current fields from the old row.
    ''' </summary>
    Public Sub PutURLInCache(ByVal realmName As String, ByVal institution As String, ByVal url As String, ByVal realTimeTemplateChooser As String,
                             ByVal realTimePath As String, ByVal institutionID As String, ByVal directoryName As String, ByVal locationID As String, ByVal urlStem As String)
        Dim aDataRow As DataRow
        Dim colDR As DataRow
        Dim dc As DataColumn
        Dim index As Short
        Dim removelist As Integer()


        NetLog.GlobalTrace("SelreNix.CachedUrl.PutURLInCache", "Gothere 0")


        NetLog.GlobalTrace("SelreNix.CachedUrl.PutURLInCache", " Inititalizing")

        Try

            If Trim(realmName).Length = 0 Or Trim(institution).Length = 0 Then Exit Sub
            ' -1 until a row of this realm and institution is found.
            removelist = New Integer(0) {-1}
            index = 0
            GlobalTrace("SelreNix.CachedUrl.PutURLInCache", "Changed ?--? ")
            ' Removal runs only when the lookup returns a URL; with RetrievedURL already True that
            ' is the stored CurrentDatabaseURL, not a fresh search.
            If GetURLFromCache(realmName, institution).Length > 0 Then
                GlobalTrace("SelreNix.CachedUrl.PutURLInCache", " GetURLFromCache(realmName, institution).Length > 0 ")
                For Each colDR In UrlCacheDataset.Tables(m_URLTableName).Rows
                    If colDR.Item(CachedFields.realm.ToString) = realmName.ToString And colDR.Item(CachedFields.institution.ToString) = institution Then
                        GlobalTrace("SelreNix.CachedUrl.PutURLInCache", "Match ")
                        ' index never moves from 0 and ReDim without Preserve recreates the array,
                        ' so after the loop removelist(0) holds the position of the last matching
                        ' row. With matches at positions 2 and 5 it holds 5, and only that row is
                        ' removed.
                        ReDim removelist(index)
                        removelist(index) = UrlCacheDataset.Tables(m_URLTableName).Rows.IndexOf(colDR)
                        GlobalTrace("SelreNix.CachedUrl.PutURLInCache", "indexof row " & removelist(index).ToString & " dr(CachedFields.realm.ToString) " & colDR.Item(CachedFields.realm.ToString).ToString &
                                                                                               " dr.Item(CachedFields.institution.ToString) " & colDR.Item(CachedFields.institution.ToString).ToString)
                    End If
                Next
                GlobalTrace("SelreNix.CachedUrl.PutURLInCache", "removelist length " & removelist.Length.ToString)
                GlobalTrace("SelreNix.CachedUrl.PutURLInCache", "UrlCacheDataset.Tables(m_URLTableName).Rows.count " & UrlCacheDataset.Tables(m_URLTableName).Rows.Count.ToString)
                Try
                    ' A -1 left from the setup means no row matched, so nothing is removed.
                    If UrlCacheDataset.Tables(m_URLTableName).Rows.Count > 0 And removelist(0) >= 0 Then
                        UrlCacheDataset.Tables(m_URLTableName).Rows.RemoveAt(removelist(0))
                    End If
                Catch ex As Exception
                    GlobalTrace("SelreNix.CachedUrl.PutURLInCache", ex.Message)
                End Try
            End If


            GlobalTrace("SelreNix.CachedUrl.PutURLInCache", "Gothere 1")
            GlobalTrace("SelreNix.CachedUrl.PutURLInCache", "UrlCacheDataset.Tables(m_URLTableName).Rows.count " & UrlCacheDataset.Tables(m_URLTableName).Rows.Count.ToString)
            GlobalTrace("SelreNix.CachedUrl.PutURLInCache", "url " & url)
            GlobalTrace("SelreNix.CachedUrl.PutURLInCache", "Before adding new Row")

            GlobalTrace("SelreNix.CachedUrl.PutURLInCache", "Gothere 2")
            Try
                ' Only traces the column names; the table is not changed here.
                For Each dc In UrlCacheDataset.Tables(m_URLTableName).Columns

                    GlobalTrace("SelreNix.CachedUrl.PutURLInCache", "ColumnName " & dc.ColumnName)
                Next
            Catch ex As Exception
                GlobalTrace("SelreNix.CachedUrl.PutURLInCache", ex.Message)
            End Try

            Try
                ' A cache file whose rows lack these two columns loads without them. Appending
                ' them puts them at positions 7 and 8 when the other seven columns are present,
                ' which matches the positional writes below.
                If UrlCacheDataset.Tables(m_URLTableName).Columns.IndexOf("locationID") < 0 Then
                    UrlCacheDataset.Tables(m_URLTableName).Columns.Add("locationID")
                End If
            Catch ex As Exception
                GlobalTrace("SelreNix.CachedUrl.PutURLInCache", ex.Message)
            End Try

            Try
                If UrlCacheDataset.Tables(m_URLTableName).Columns.IndexOf("urlStem") < 0 Then
                    UrlCacheDataset.Tables(m_URLTableName).Columns.Add("urlStem")
                End If
            Catch ex As Exception
                GlobalTrace("SelreNix.CachedUrl.PutURLInCache", ex.Message)
            End Try

            ' NewRow takes the table's current columns, including any just added, but the row
            ' joins the table only at Rows.Add.
            aDataRow = UrlCacheDataset.Tables(m_URLTableName).NewRow
            GlobalTrace("SelreNix.CachedUrl.PutURLInCache", "Before listing fields")
            With aDataRow
                .Item(CachedFields.realm.ToString) = realmName.ToString
                .Item(CachedFields.institution.ToString) = institution
                .Item(CachedFields.databaseURL.ToString) = url
                .Item(CachedFields.RealTimePath.ToString) = realTimePath
                ' From here the enum is passed bare, which selects the column by position; a table
                ' whose columns came from the file in a different order would receive these values
                ' in other columns.
                .Item(CachedFields.RealTimeTemplateChooser) = realTimeTemplateChooser
                .Item(CachedFields.institutionID) = institutionID
                .Item(CachedFields.directoryName) = directoryName
                .Item(CachedFields.locationID) = locationID
                .Item(CachedFields.urlStem) = urlStem

            End With

            UrlCacheDataset.Tables(m_URLTableName).Rows.Add(aDataRow)

            GlobalTrace("SelreNix.CachedUrl.PutURLInCache", "UrlCacheDataset.Tables(m_URLTableName).Rows.count " & UrlCacheDataset.Tables(m_URLTableName).Rows.Count.ToString)
            GlobalTrace("SelreNix.CachedUrl.PutURLInCache", "m_FilePaths.InstitutionUrlPath " & m_FilePaths.InstitutionUrlPath)

            ' WriteXml saves every table in the DataSet without a schema, so the next
            ' InitializeCache infers all columns from the file as strings.
            If My.Computer.FileSystem.FileExists(m_FilePaths.InstitutionUrlPath) Then
                My.Computer.FileSystem.DeleteFile(m_FilePaths.InstitutionUrlPath)
            End If
            UrlCacheDataset.WriteXml(m_FilePaths.InstitutionUrlPath)
        Catch ex As Exception
            GlobalErrorsLog("SelreNix.CachedUrl.PutURLInCache", ex)
        End Try

    End Sub


    ''' <summary>
    ''' Returns the parameter names of the first public CachedUrl method named MethodName. The array
    ''' is one longer than the parameter count, so its last slot stays Nothing: nine parameters give
    ''' ten entries. An unknown name gives a one-element array holding Nothing, and private methods
    ''' are not found because GetMethods lists only public ones.
    ''' </summary>
    Private Function GetParameters(ByVal MethodName As String) As String()

        Dim method As Reflection.MethodInfo
        Dim methods As Reflection.MethodInfo()

        methods = GetType(CachedUrl).GetMethods()
        Dim parameter As Reflection.ParameterInfo
        Dim parameterNames(-1) As String
        Dim index As Integer
        Dim methodParameters As Reflection.ParameterInfo()
        For Each method In methods
            If method.Name = MethodName Then
                methodParameters = method.GetParameters
                ReDim parameterNames(methodParameters.Length)
                index = 0
                For Each parameter In methodParameters
                    With parameter
                        parameterNames(index) = .Name
                        index = index + 1
                    End With
                Next
                Return parameterNames
            End If
        Next
        ReDim parameterNames(0)
        Return parameterNames


    End Function


    ''' <summary>
    ''' Adds one String column per name in m_UrlCacheFields, in that order, which fixes the
    ''' positions CachedFields relies on.
    ''' </summary>
    Private Sub CreateURLCacheColumns(ByRef dt As DataTable)

        Try
            Dim column As String

            For Each column In m_UrlCacheFields
                dt.Columns.Add(column)
            Next

        Catch ex As Exception
            GlobalErrorsLog("SelreNix.CachedUrl.CreateURLCacheColumns", ErrorMessage(ex))
        End Try


    End Sub

    ''' <summary>
    ''' Builds an empty DatabaseURLs table with the nine cache columns; on error it logs and returns
    ''' Nothing.
    ''' </summary>
    Private Function CreateURLCacheTable() As DataTable
        Try
            Dim dt As New DataTable(m_URLTableName)

            CreateURLCacheColumns(dt)
            Return dt


        Catch ex As Exception
            GlobalErrorsLog("SelreNix.CachedUrl.CreateURLCacheTable", ErrorMessage(ex))

        End Try
    End Function

    ''' <summary>
    ''' Adds the table only to a DataSet with no tables, so an existing table is never duplicated.
    ''' </summary>
    Private Sub CreateURLCacheDS()
        Try
            If UrlCacheDataset.Tables.Count = 0 Then
                UrlCacheDataset.Tables.Add(CreateURLCacheTable)
            End If
        Catch ex As Exception
            GlobalErrorsLog("SelreNix.CachedUrl.CreateURLCacheDS", ErrorMessage(ex))
        End Try
    End Sub

    ''' <summary>
    ''' Filled from the matched row by GetURLFromCache and returned by it while RetrievedURL is
    ''' True.
    ''' </summary>
    Public Property CurrentDatabaseURL() As String
        Get
            Return m_CurrentDatabaseURL
        End Get
        Set(value As String)
            m_CurrentDatabaseURL = value
        End Set
    End Property

    ''' <summary>
    ''' Location ID from the last row read; every read of the property is traced.
    ''' </summary>
    Public Property CurrentLocationID() As String
        Get
            Try
                NetLog.GlobalTrace("SelreNix.CachedUrl.CurrentLocationID", "  m_CurrentLocationId= " & m_CurrentLocationId)
                Return m_CurrentLocationId
            Catch ex As Exception
                GlobalErrorsLog("SelreNix.CachedUrl.CurrentLocationID", NetLog.ErrorMessage(ex))
                Return ""

            End Try

        End Get
        Set(value As String)
            Try
                m_CurrentLocationId = value
            Catch ex As Exception
                GlobalErrorsLog("SelreNix.CachedUrl.CurrentLocationID", ErrorMessage(ex))
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Directory name from the last row read; a failed read keeps the earlier value.
    ''' </summary>
    Public Property InstitutionDirectory() As String
        Get
            Try
                Return m_InstitutionDirectory
            Catch ex As Exception
                GlobalErrorsLog("SelreNix.CachedUrl.InstitutionDirectory", ErrorMessage(ex))
                Return ""
            End Try


        End Get
        Set(value As String)
            Try
                m_InstitutionDirectory = value
            Catch ex As Exception
                GlobalErrorsLog("SelreNix.CachedUrl.InstitutionDirectory", ErrorMessage(ex))
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Institution ID from the last row read; a failed read keeps the earlier value.
    ''' </summary>
    Public Property InstitutionID() As String
        Get
            Try
                Return m_InstitutionID
            Catch ex As Exception
                GlobalErrorsLog("SelreNix.CachedUrl.InstitutionID", ErrorMessage(ex))
                Return ""
            End Try


        End Get
        Set(value As String)
            Try
                m_InstitutionID = value
            Catch ex As Exception
                GlobalErrorsLog("SelreNix.CachedUrl.InstitutionID", ErrorMessage(ex))
            End Try


        End Set
    End Property

    ''' <summary>
    ''' Holds Nothing until a row is read or a value is set, since the field has no initializer.
    ''' </summary>
    Public Property RealTimePath() As String
        Get
            Return m_RealTimePath

        End Get
        Set(value As String)
            m_RealTimePath = value

        End Set
    End Property

    ''' <summary>
    ''' Holds Nothing until a row is read or a value is set, since the field has no initializer.
    ''' </summary>
    Public Property RealTimeTemplateChooser() As String
        Get
            Return m_RealTimeTemplateChooser

        End Get
        Set(value As String)
            m_RealTimeTemplateChooser = value


        End Set
    End Property

    ''' <summary>
    ''' GetURLFromCache sets this after reading a row; setting it to False makes the next lookup
    ''' search the table again.
    ''' </summary>
    Public Property RetrievedURL() As Boolean
        Get
            Try
                Return m_RetrievedInstitutionURL
            Catch ex As Exception
                GlobalErrorsLog("SelreNix.CachedUrl.RetrievedURL", ErrorMessage(ex))
            End Try
        End Get
        Set(value As Boolean)
            m_RetrievedInstitutionURL = value
        End Set
    End Property

    ''' <summary>
    ''' URL stem from the last row read; "" when reading the row's value raised a
    ''' NullReferenceException.
    ''' </summary>
    Public Property CurrentUrlStem() As String
        Get
            Try
                NetLog.GlobalTrace("SelreNix.CachedUrl.CurrentUrlStem", "  m_CurrentUrlStem= " & m_CurrentUrlStem)
                Return m_CurrentUrlStem
            Catch ex As Exception
                GlobalErrorsLog("SelreNix.CachedUrl.CurrentUrlStem", NetLog.ErrorMessage(ex))
                Return ""

            End Try

        End Get
        Set(value As String)
            Try
                m_CurrentUrlStem = value
            Catch ex As Exception
                GlobalErrorsLog("SelreNix.CachedUrl.CurrentUrlStem", ErrorMessage(ex))
            End Try
        End Set
    End Property
End Class
