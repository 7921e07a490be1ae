Imports DotNetTraceLibrary
''' <summary>
''' Keeps debug settings and a default institution in 3HFDebugging.xml under AppPath, and writes and
''' hands out the numbered Response files. Every setting is read from the cached DataSet, so edits
''' made to the XML file after the first read are not seen by this instance.
''' </summary>
Public Class Debuggingcls
    Dim DebugDS As DataSet
    Dim rootNode As String = "InfoResponse"

    Dim DebugFileName As String = "3HFDebugging.xml"
    Dim AllResponseFileName As String = "Response"

    ''' <summary>
    ''' The order must match ETableNames, because getTableName indexes this array by the enum's
    ''' position.
    ''' </summary>
    Dim tableNames() As String = {"Institution", "Debugging", "InfoServer"}
    Dim m_InstitutionIndex As Int16 = 2
    Dim m_InfoServerFields() As String = {"infoServerid", "infoServerURL"}

    ''' <summary>
    ''' The order must match EDebugFields, because GetDebugValue indexes this array by the enum's
    ''' position. Each default in m_debuggingDefaultValues is paired with the field at the same
    ''' position.
    ''' </summary>
    Dim m_debuggingFields() As String = {"DEBUG", "UseResponseFiles", _
                                         "InfoServerCnt", "InstitutionIndex", _
                                         "ResponseFileName", "InstitutionResponseIndex", _
                                         "UseCachedURLS"}
    ''' <summary>
    ''' With these defaults DEBUG is "N", so Debugging is False and GetNextresponse returns an empty
    ''' string until the file is edited.
    ''' </summary>
    Dim m_debuggingDefaultValues() As String = {"N", "N", "3", "2", "Response", "2", "Y"}
    ''' <summary>
    ''' The order must match EInstitutionFields, because GetInstitutionValue and the property
    ''' setters index by that enum. createinfoServerTable also reads the url entry.
    ''' </summary>
    Dim institutionFields() As String = {"locationID", "institutionID", "directoryName", _
                                         "name", "url"}
    Public institutionDefaultValues() As String = {"26", "26", "DEMO", "Demo Regional Hospital", _
                                                   "https://playpen.example/DEMO/servlet/ScribeServlet"}
    Dim InforServerURL() As String = {"https://", "playpen", ".example/DEMO/servlet/ScribeServlet"}

    ''' <summary>
    ''' The path ends in a backslash because every file name is appended to it directly.
    ''' </summary>
    Dim m_AppPath As String = My.Application.GetEnvironmentVariable("APPDATA") + "\bradaTro\EditScriptMTV10\"
    Dim m_ResponseFileIndex As Int32 = 0
    Dim m_Debugging As Boolean = False
    Dim m_UsingResponseFiles As Boolean
    ''' <summary>
    ''' Create the default 3HFDebugging.xml file
    ''' </summary>
    ''' <remarks></remarks>

    Private Function createDebugconfigFile()
        Try
            ' Writes only the Debugging and Institution tables, under the root element
            ' "InfoResponse".
            Dim ds As New DataSet(rootNode)
            ds.Tables.Add(CreateSingleRowTable(tableNames(ETableNames.Debugging), m_debuggingFields, m_debuggingDefaultValues))
            ds.Tables.Add(CreateSingleRowTable(tableNames(ETableNames.Institution), institutionFields, institutionDefaultValues))
            ds.WriteXml(AppPath & DebugFileName)
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.createDebugconfigFile", NetLog.ErrorMessage(ex))
        End Try
    End Function
    ''' <summary>
    ''' Return value
    ''' </summary>
    ''' <param name="tableName"></param>
    ''' <param name="FieldName"></param>
    ''' <param name="FilterString"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetValue(ByVal tableName As DataTable, ByVal FieldName As String, Optional ByVal FilterString As String = "") As Object
        Try
            ' With no filter, the first row of the table is returned.
            If FilterString.Length = 0 Then
                Return tableName.Rows(0)(FieldName)
            End If
            Dim dv As DataView = tableName.DefaultView
            ' This filter stays set on the table's DefaultView after the call returns.
            dv.RowFilter = FilterString
            Return dv.ToTable.Rows(0)(FieldName)
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.GetValue", NetLog.ErrorMessage(ex))
        End Try
    End Function
    ''' <summary>
    ''' Creates a table containing the standard infoServer.file names: Response1..3.xml
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getInfoServerFileNamesTable() As DataTable
        Try
            Dim dt As New DataTable("InfoServerFile")
            dt.Columns.Add("FileName")
            Dim fileNames(InfoServerCnt) As String
            Dim dr As DataRow
            For i As Integer = 0 To InfoServerCnt - 1
                dr = dt.NewRow
                ' Files are numbered from 1, so with InfoServerCnt = 3 the names are
                ' Response1.xml, Response2.xml and Response3.xml. These names must match the ones
                ' written by CreateInfoServerFiles and checked by CreateResponseFiles.
                dr("FileName") = AppPath & AllResponseFileName & (i + 1).ToString & ".xml"
                dt.Rows.Add(dr)
            Next
            Return dt
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.getInfoServerFileNamesTable", NetLog.ErrorMessage(ex))
        End Try
    End Function
    ''' <summary>
    ''' Creates 3 separate versions of the respons.
    ''' Each version suppose to report that 1 of the InfoServers is down.
    ''' the down informationserver curl should have an invalid URL reference
    ''' </summary>
    ''' <remarks></remarks>
    Private Function CreateInfoServerFiles()
        Try
            Dim ds As New DataSet(rootNode)
            For curInfoServer As Int16 = 0 To InfoServerCnt - 1
                ' Clearing the tables keeps each file limited to its own tables, so the
                ' Institution table does not carry over into later files.
                ds.Tables.Clear()
                ' The loop counter is 0-based but InstitutionIndex is 1-based. With the default
                ' "2", only Response2.xml gets the Institution table.
                If InstitutionIndex = curInfoServer + 1 Then
                    '1. create the institutionASP file if the institutionIndex == current curl
                    ds.Tables.Add(CreateSingleRowTable(tableNames(ETableNames.Institution), institutionFields, institutionDefaultValues))
                    NetLog.GlobalTrace("SelreNix.Debuggingcls.CreateInfoServerFiles", "Writing response with institution")
                End If
                NetLog.GlobalTrace("SelreNix.Debuggingcls.CreateInfoServerFiles", "writing response file")
                ' Every file gets the same InfoServer table, holding one row per info server.
                ds.Tables.Add(createinfoServerTable(tableNames(ETableNames.InfoServer), m_InfoServerFields))
                ds.WriteXml(AppPath & AllResponseFileName & (curInfoServer + 1).ToString & ".xml")

            Next
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.CreateInfoServerFiles", NetLog.ErrorMessage(ex))
        End Try
    End Function
    ''' <summary>
    ''' Contains the index (0 <> InfoServerCnt-1) of the last used response file
    ''' that was used as a response.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ResponseFileIndex() As Int32
        Get
            Try
                ResponseFileIndex = m_ResponseFileIndex
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.ResponseFileIndex", NetLog.ErrorMessage(ex))
            End Try
        End Get
        Set(ByVal value As Int32)
            m_ResponseFileIndex = value
        End Set
    End Property
    ''' <summary>
    ''' Cycles thru the list of responses
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetNextResponseFile() As String
        Try
            NetLog.GlobalTrace("SelreNix.Debuggingcls.GetNextResponseFile", "Init")
            Dim responseFile As String = ""
            If Debugging And UsingResponseFiles Then
                Dim dt As DataTable = getInfoServerFileNamesTable()
                ' Wraps the index so the files are handed out in a cycle. With a count of 3, the
                ' index goes 0, 1, 2, 0, and the files go Response1, Response2, Response3,
                ' Response1.
                If ResponseFileIndex >= InfoServerCnt Then
                    ResponseFileIndex = 0
                End If
                responseFile = dt.Rows(ResponseFileIndex)(0)
                NetLog.GlobalTrace("SelreNix.Debuggingcls.GetNextResponseFile", "responseFile " & responseFile)
                ' After each call, the index points at the next file to hand out. It can equal
                ' InfoServerCnt until the next call wraps it back to 0.
                ResponseFileIndex += 1
            End If
            ' Returns an empty string when debugging or response files are switched off.
            Return responseFile
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.GetNextResponseFile", NetLog.ErrorMessage(ex))
        End Try
    End Function
    ''' <summary>
    ''' Returns the contents of the next response file in the cycle
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNextresponse() As String
        Try
            Dim responseFile As String = ""
            If Debugging And UsingResponseFiles Then
                ' Makes sure the response files exist before one is read.
                CreateResponseFiles()
                responseFile = My.Computer.FileSystem.ReadAllText(GetNextResponseFile)
            End If
            Return responseFile
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.GetNextresponse", NetLog.ErrorMessage(ex))
        End Try
    End Function
    ''' <summary>
    ''' Builds the table name and its corresponding fields
    ''' </summary>
    ''' <param name="tablename"></param>
    ''' <param name="tablecolumns"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetTableAndColumns(ByVal tablename As String, ByVal tablecolumns() As String) As DataTable
        Try
            Dim dt As New DataTable(tablename)
            For Each colName As String In tablecolumns
                dt.Columns.Add(colName)
            Next
            Return dt
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.GetTableAndColumns", NetLog.ErrorMessage(ex))
        End Try
    End Function
    ''' <summary>
    ''' Create 1 row in the table using the passed default values for each column and placed that
    ''' row in the passed table
    ''' </summary>
    ''' <param name="t"></param>
    ''' <param name="tableFields"></param>
    ''' <param name="defaultValues"></param>
    ''' <remarks></remarks>
    Private Sub GetDefaultValues(ByRef t As DataTable, ByVal tableFields() As String, ByVal defaultValues() As String)
        Try
            Dim dr As DataRow = t.NewRow
            For index As Int16 = 0 To tableFields.Length - 1
                ' Values are paired with fields by position. defaultValues needs at least as many
                ' entries as tableFields.
                dr(tableFields(index)) = defaultValues(index)
            Next
            t.Rows.Add(dr)
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.GetDefaultValues", NetLog.ErrorMessage(ex))
        End Try
    End Sub
    ''' <summary>
    ''' Create a 1 row table 
    ''' </summary>
    ''' <param name="TableName"></param>
    ''' <param name="tableFields"></param>
    ''' <param name="defaultValues"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateSingleRowTable(ByVal TableName As String, ByVal tableFields() As String, ByVal defaultValues() As String) As DataTable
        Try
            Dim t As DataTable = GetTableAndColumns(TableName, tableFields)
            GetDefaultValues(t, tableFields, defaultValues)
            Return t
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.CreateSingleRowTable", NetLog.ErrorMessage(ex))
        End Try
    End Function
    ''' <summary>
    ''' Create Debugging table and default values if file doesn't exist
    ''' </summary>
    ''' <remarks></remarks>
    Private Function CreateDebuggingTable() As DataTable
        Try
            Dim t As New DataTable("Institution")
            For Each colName As String In m_debuggingFields
                t.Columns.Add(colName)
            Next

            Dim dr As DataRow
            dr = t.NewRow
            For index As Int16 = 0 To m_debuggingFields.Length - 1
                dr(m_debuggingFields(index)) = m_debuggingDefaultValues(index)
            Next
            Return t
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.CreateDebuggingTable", NetLog.ErrorMessage(ex))
        End Try
    End Function
    ''' <summary>
    ''' Create the institution table based on the enumeration EInstitutionFields
    ''' Adds this table to the dataset.
    ''' Note if the table's enumeration is changed then you must change the default values
    ''' to match this enumeration
    ''' </summary>
    ''' <remarks></remarks>
    Private Function createEnumCols() As DataTable
        Try
            Dim t As New DataTable("Institution")
            For Each colName As String In System.Enum.GetNames(GetType(EInstitutionFields))
                t.Columns.Add(colName)
            Next

            Dim dr As DataRow
            dr = t.NewRow
            For index As Int32 = 0 To System.Enum.GetNames(GetType(EInstitutionFields)).Length - 1
                dr.Item(System.Enum.GetNames(GetType(EInstitutionFields)).GetValue(index)) = institutionDefaultValues(index)
            Next
            t.Rows.Add(dr)
            Return t
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.createEnumCols", NetLog.ErrorMessage(ex))
        End Try
    End Function
    ''' <summary>
    ''' Create infoServer table around the passed loc
    ''' </summary>
    ''' <remarks></remarks>
    Private Function createinfoServerTable(ByVal tableNAme As String, ByVal tableFields() As String) As DataTable
        Try
            Dim t As DataTable = GetTableAndColumns(tableNAme, tableFields)

            Dim dr As DataRow
            For index As Int32 = 0 To InfoServerCnt - 1
                dr = t.NewRow
                ' Ids run from "1" to InfoServerCnt as strings. Every row gets the same URL, taken
                ' from the url entry of institutionDefaultValues.
                dr("infoServerid") = (index + 1).ToString
                dr("infoServerURL") = institutionDefaultValues(EInstitutionFields.url)
                t.Rows.Add(dr)
            Next
            Return t
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.createinfoServerTable", NetLog.ErrorMessage(ex))
        End Try
    End Function

    Private Function GetDebugDataset() As DataSet
        Try
            ' The file is read only once per instance. If the file is missing, it is first written
            ' with the default values.
            If DebugDS Is Nothing Then
                If My.Computer.FileSystem.FileExists(AppPath & DebugFileName) = False Then
                    createDebugconfigFile()
                End If
                'dataSet used to contain the debug values in the xml file
                DebugDS = New DataSet
                DebugDS.ReadXml(AppPath & DebugFileName)
            End If
            Return DebugDS
        Catch ex As Exception
            ' A file that could not be read is read again on the next use.
            DebugDS = Nothing
            NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.GetDebugDataset", NetLog.ErrorMessage(ex))
        End Try
    End Function
    Public Enum EDebugFields
        DEBUG
        UseResponseFiles
        InfoServerCnt
        InstitutionIndex
        ResponseFileName
        InstitutionResponseIndex
        UseCachedURls
    End Enum

    Public Enum ETableNames
        Institution
        Debugging
        InfoServer
    End Enum
    Private Function GetDebugValue(ByVal tableval As ETableNames, ByVal fieldVal As EDebugFields, ByVal ds As DataSet) As String
        Try
            ' Returns the first row only. The fieldVal enum is mapped to a column name through
            ' m_debuggingFields.
            Return getTable(getTableName(tableval), ds).Rows(0)(m_debuggingFields(fieldVal))
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.GetDebugValue", NetLog.ErrorMessage(ex))
        End Try
    End Function
    Private Function GetInstitutionValue(ByVal tableval As ETableNames, ByVal fieldVal As EInstitutionFields, ByVal ds As DataSet) As String
        Try
            Return getTable(getTableName(tableval), ds).Rows(0)(institutionFields(fieldVal))
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.GetInstitutionValue", NetLog.ErrorMessage(ex))
        End Try
    End Function
    Public ReadOnly Property Debugging() As Boolean
        Get
            Try
                GetDebugDataset()
                ' VB's And evaluates both operands, so callers that test Debugging And
                ' UsingResponseFiles always read both settings.
                Return IsBoolean(GetDebugValue(ETableNames.Debugging, EDebugFields.DEBUG, DebugDS))
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.Debugging", NetLog.ErrorMessage(ex))
            End Try

        End Get
    End Property
    Public Function IsBoolean(ByVal s As String) As Boolean
        Try
            ' Only the first character is examined, so "Yes" and "True" give True, and "No" and
            ' "False" give False. Any other first letter also returns False. An empty string makes
            ' IndexOf throw, which is logged, and the result is False.
            If UCase(s).IndexOf("Y", 0, 1) >= 0 Or UCase(s).IndexOf("T", 0, 1) >= 0 Then
                Return True
            End If
            If UCase(s).IndexOf("N", 0, 1) >= 0 Or UCase(s).IndexOf("F", 0, 1) >= 0 Then
                Return False
            End If
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.IsBoolean", NetLog.ErrorMessage(ex))
        End Try
    End Function
    Public Property UsingResponseFiles() As Boolean
        Get
            Try
                GetDebugDataset()
                Return IsBoolean(GetDebugValue(ETableNames.Debugging, EDebugFields.UseResponseFiles, DebugDS))
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.UsingResponseFiles", NetLog.ErrorMessage(ex))
            End Try
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    Public Property UseCachedURLS() As Boolean
        Get
            Try
                GetDebugDataset()
                Return IsBoolean(GetDebugValue(ETableNames.Debugging, EDebugFields.UseCachedURls, DebugDS))
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.UseCachedURLS", NetLog.ErrorMessage(ex))
            End Try
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    Private Function getTableName(ByVal tableIndex As ETableNames) As String
        Try
            Return tableNames(tableIndex)
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.getTableName", NetLog.ErrorMessage(ex))
        End Try
    End Function
    Private Function getTable(ByVal tableName As String, ByVal ds As DataSet) As DataTable
        Try
            ' Returns Nothing when the DataSet has no table of that name.
            If ds.Tables.IndexOf(tableName) >= 0 Then
                Return ds.Tables(tableName)
            End If
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.getTable", NetLog.ErrorMessage(ex))
        End Try
    End Function
    Public Property InfoServerCnt() As Integer
        Get
            Try
                GetDebugDataset()
                ' The stored string is converted to Integer here. A value that does not convert is
                ' logged and the property returns 0, and then the loops over response files do not
                ' run.
                Return GetDebugValue(ETableNames.Debugging, EDebugFields.InfoServerCnt, DebugDS)
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.InfoServerCnt", NetLog.ErrorMessage(ex))
            End Try
        End Get
        Set(ByVal value As Integer)
            ' As with the institution setters, this sets the default written to a new file.
            Me.m_debuggingDefaultValues(EDebugFields.InfoServerCnt) = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the # of the InfoServer curl used by the scribeServLet. This is a zero(0) based # 
    ''' so if the 1st InfoServer being used then the Displayed value will be 0 but really it is 1
    ''' If this value gets set to be zero or less then it will result in all debug response files
    ''' being created if they haven't been created befor.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property InstitutionIndex() As String
        Get
            Try
                GetDebugDataset()
                ' Reads the InstitutionResponseIndex field of the Debugging table.
                m_InstitutionIndex = CInt(GetDebugValue(ETableNames.Debugging, EDebugFields.InstitutionResponseIndex, DebugDS))
                InstitutionIndex = CStr(m_InstitutionIndex)
            Catch ex As Exception
                'incase: no file exists or an incorrect file exists
                'set this to zero
                m_InstitutionIndex = 0
                NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.InstitutionIndex", ex)
            End Try
        End Get
        Set(ByVal value As String)
            m_InstitutionIndex = CShort(value)
        End Set
    End Property
    Public Property Name() As String
        Get
            Try
                GetDebugDataset()
                Return GetInstitutionValue(ETableNames.Institution, EInstitutionFields.name, DebugDS)
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.Name", NetLog.ErrorMessage(ex))
            End Try
        End Get
        Set(ByVal value As String)
            ' This setter changes only the defaults used when files are next written. The getter
            ' keeps returning the value from the cached DataSet. The same holds for the other
            ' institution setters.
            Me.institutionDefaultValues(EInstitutionFields.name) = value
        End Set
    End Property
    Public Property Url() As String
        Get
            Try
                GetDebugDataset()
                Return GetInstitutionValue(ETableNames.Institution, EInstitutionFields.url, DebugDS)
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.Url", NetLog.ErrorMessage(ex))
            End Try
        End Get
        Set(ByVal value As String)
            Me.institutionDefaultValues(EInstitutionFields.url) = value
        End Set
    End Property
    Public Property directoryName() As String
        Get
            Try
                Try
                    GetDebugDataset()
                    Return GetInstitutionValue(ETableNames.Institution, EInstitutionFields.directoryName, DebugDS)
                Catch ex As Exception
                    NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.directoryName", NetLog.ErrorMessage(ex))
                End Try
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.directoryName", NetLog.ErrorMessage(ex))
            End Try
        End Get
        Set(ByVal value As String)
            Me.institutionDefaultValues(EInstitutionFields.directoryName) = value
        End Set
    End Property

    Public Property InstitutionID() As String
        Get
            Try
                GetDebugDataset()
                Return GetInstitutionValue(ETableNames.Institution, EInstitutionFields.institutionID, DebugDS)
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.InstitutionID", NetLog.ErrorMessage(ex))
            End Try
        End Get
        Set(ByVal value As String)
            Me.institutionDefaultValues(EInstitutionFields.institutionID) = value
        End Set
    End Property
    ''' <summary>
    ''' Will be depricated
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LocationId() As String
        Get
            Try
                GetDebugDataset()
                Return GetInstitutionValue(ETableNames.Institution, EInstitutionFields.locationID, DebugDS)
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.LocationId", NetLog.ErrorMessage(ex))
            End Try
        End Get
        Set(ByVal value As String)
            Me.institutionDefaultValues(EInstitutionFields.locationID) = value
        End Set
    End Property
    Public Property AppPath() As String
        Get
            Try
                AppPath = m_AppPath
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.AppPath", NetLog.ErrorMessage(ex))
            End Try
        End Get
        Set(ByVal value As String)
            m_AppPath = value
        End Set
    End Property
    ''' <summary>
    ''' First check if the debugging response files exist. if they do then return 
    ''' else create the files.
    ''' 
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub CreateResponseFiles(Optional ByVal b_Refresh As Boolean = False)
        Dim found As Boolean
        Dim I As Int16
        Try
            ' Each of these property reads goes back to the cached DataSet.
            If Debugging And UsingResponseFiles Then
                NetLog.GlobalTrace("SelreNix.Debuggingcls.CreateResponseFiles", "InfoServerCnt " & InfoServerCnt.ToString)
                '1st make sure the file exists if it does exist then it means 
                'we either have already created the files (due to debugging)
                'or we are trying to refresh the debug files
                '2nd if it doesn't exist then create the file
                found = True
                ' Checks every numbered file. If any one of them is missing, all of them are
                ' rewritten.
                For I = 1 To InfoServerCnt
                    NetLog.GlobalTrace("SelreNix.Debuggingcls.CreateResponseFiles", "file found? " & AppPath & AllResponseFileName & (I).ToString & ".xml")
                    If My.Computer.FileSystem.FileExists(AppPath & AllResponseFileName & (I).ToString & ".xml") = False Then
                        NetLog.GlobalTrace("SelreNix.Debuggingcls.CreateResponseFiles", "Not found " & AppPath & AllResponseFileName & I.ToString & ".xml")
                        found = False
                    End If
                Next
                If found Then
                    NetLog.GlobalTrace("SelreNix.Debuggingcls.CreateResponseFiles", "Found = True")
                End If
                ' b_Refresh forces a rewrite even when every file already exists.
                If b_Refresh Then
                    NetLog.GlobalTrace("SelreNix.Debuggingcls.CreateResponseFiles", "B-refresh = true")
                    CreateInfoServerFiles()
                ElseIf Not found Then
                    'if no response files
                    NetLog.GlobalTrace("SelreNix.Debuggingcls.CreateResponseFiles", "Not Found")
                    CreateInfoServerFiles()
                End If
            End If
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.Debuggingcls.CreateResponseFiles", NetLog.ErrorMessage(ex))
        End Try
    End Sub

End Class
