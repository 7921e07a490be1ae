' Builds the paths of several settings files under a per-user folder below APPDATA, and reads XML
' files from there into a DataSet to list their table names or the distinct values of one column.
' Every path property joins m_AppPath with a fixed file name, so setting AppPath moves them all.
' Realm checks read the distinct "name" values of the "option" table in the realm file and cache
' them in m_RealmList. The parameterless RealmList returns that cache only after
' RealmList(fileName) or IsValidRealm has run. Most failures are logged through
' NetLog.GlobalErrorsLog and swallowed, leaving the caller Nothing, an empty string or False.
Imports DotNetTraceLibrary
Imports DotNetTraceLibrary.NetLog
Imports System.IO

Public Enum Realm
    ProdURL
    devURL
    PlayURL

End Enum

''' <summary>
''' ComClass exposes the class to COM under these fixed GUIDs and ProgId, and registered clients
''' depend on them staying the same.
''' </summary>
<ComClass(FilePathCls.ClassId, FilePathCls.InterfaceId, FilePathCls.EventsId), System.Runtime.InteropServices.ProgId("SelreNix.FilePathCls.10")> _
Public Class FilePathCls

#Region "COM GUIDs"
    Public Const ClassId As String = "984819C8-6BE6-4564-B5A6-9B20D491E0AB"
    Public Const InterfaceId As String = "894C1181-C8E1-4F34-B2AD-A630A745DE82"
    Public Const EventsId As String = "196B60CB-6A7C-4B5D-8C76-3AE7B9A78A1F"
#End Region

     'Class Members
    Const m_InstitutionUrlFileName As String = "InstitutionUrl.xml"
    Const m_AllServletURLFileName As String = "InfoServersURL.xml"
    Const EditScriptIniFileName As String = "EditScriptClient.ini"

     'TableName for infoserver
    Const m_InfoServerTableName As String = "InfoServer"
    Public m_ALLServletColumns() As String = {"index", "infoServerURL"}

    ''' <summary>
    ''' Set when the object is created and ends in a backslash, so file names can be appended
    ''' directly.
    ''' </summary>
    Private m_AppPath As String = My.Application.GetEnvironmentVariable("APPDATA") & "\bradaTro\EditScriptMTV10\"


     'Properties
    Public ReadOnly Property InfoServerTableName() As String
        Get
            Try
                Return m_InfoServerTableName
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.FilePathCls.InfoServerTableName", ErrorMessage(ex), ERROR_SEVERITY_TYPE.Error, False)
                Return ""
            End Try
        End Get
    End Property

    Public Property AppPath() As String
        Get
            Try
                Return m_AppPath
            Catch ex As Exception
                Return ""
            End Try
        End Get

        Set(ByVal value As String)
            Try
                ' The backslash is added here, so callers pass a folder without one: "C:\data"
                ' becomes "C:\data\", and InstitutionUrlPath then gives
                ' "C:\data\InstitutionUrl.xml".
                m_AppPath = value & "\"
            Catch ex As Exception

            End Try
        End Set
    End Property

    Public ReadOnly Property RealmList() As String()
        Get
            Try
                ' Returns the list cached by the last RealmList(fileName) call, or Nothing if none
                ' has run yet.
                Return m_RealmList
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.FilePathCls.RealmList", ErrorMessage(ex), ERROR_SEVERITY_TYPE.Error, False)
            End Try
        End Get
    End Property

    Private m_RealmFileName As String

     'Returns the Table Names for the xml file

    Private m_RealmList() As String
    Public ReadOnly Property RealmList(ByVal fileName As String) As String()
        Get
            ' Rereads the file on every call instead of using the cache.
            m_RealmList = GetUniqueValuesfromXMLFile(fileName, "name", "option")

            ' Nothing comes back only when the file is missing under AppPath or reading failed. A
            ' missing table or column gives a one-slot array instead, so this fallback is skipped.
            If m_RealmList Is Nothing Then
                m_RealmList = GetTableNamesFromFile(fileName)

            Else
                Return m_RealmList
            End If

            Return m_RealmList
        End Get
    End Property

    Public ReadOnly Property InstitutionUrlPath() As String
        Get
            Return AppPath & m_InstitutionUrlFileName
        End Get
    End Property

    Public Property RealmFileName() As String
        Get
            If m_RealmFileName Is Nothing Then
                ' Default used while no file name has been set.
                Return "LoginRealm.xml"
            Else
                Return m_RealmFileName
            End If

        End Get
        Set(ByVal value As String)
            m_RealmFileName = value
        End Set
    End Property

    Public Function GetTableNamesFromFile(ByVal fileName As String) As String()
        Dim ds As New DataSet
         'Gets table names of XML file
        Dim names() As String
        ' The file is read only when both the given path and the same name under AppPath exist,
        ' and then the given path is the one read. If the given path is absent, the DataSet stays
        ' empty and an empty array is returned. If only the AppPath copy is absent, the result is
        ' Nothing.
        If My.Computer.FileSystem.FileExists(fileName) Then

            If My.Computer.FileSystem.FileExists(AppPath & fileName) Then
                ds.ReadXml(fileName)
            Else
                Exit Function
            End If
        End If
        ' ReDim takes the upper bound, so two tables give two slots and no tables none.
        ReDim names(ds.Tables.Count - 1)

        Dim I As Integer

        For I = 0 To ds.Tables.Count - 1

            names(I) = ds.Tables(I).TableName

        Next I
        Return names
    End Function
    Public Function GetUniqueValuesfromXMLFile(ByVal fileName As String, ByVal columName As String, ByVal tableName As String) As String()
         'Read from particular file  and return all the values 
        Try
            Dim uValues() As String
            Dim ds As New DataSet

            ' Unlike GetTableNamesFromFile, this method resolves the name against AppPath.
            If My.Computer.FileSystem.FileExists(AppPath & fileName) Then
                ds.ReadXml(AppPath & fileName)

            Else
                NetLog.GlobalErrorsLog("SelreNix.FilePathCls.GetUniqueValuesfromXMLFile", "Could not find: " & fileName, ERROR_SEVERITY_TYPE.Error, True)
                ' uValues is still unassigned here, so a missing file yields Nothing and lets
                ' RealmList(fileName) fall back to table names.
                Return uValues

            End If
            uValues = GetUniqueValues(ds, columName, tableName)
            ' If GetUniqueValues failed and returned Nothing, control falls off the end and the
            ' function also returns Nothing.
            If uValues IsNot Nothing Then
                Return uValues
            End If


        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.FilePathCls.GetUniqueValuesfromXMLFile", ErrorMessage(ex), ERROR_SEVERITY_TYPE.Error, False)
        End Try
    End Function

    Public Function GetUniqueValues(ByVal aDataSet As DataSet, ByVal columnName As String, ByVal tableName As String) As String()
        Try
            Dim nameValuesCollections As New ArrayList
            Dim uniqueValues() As String

             'Get table name and returns values of column

            If aDataSet.Tables.IndexOf(tableName) < 0 Then
                ' ReDim with upper bound 0 gives one slot holding Nothing, so callers get a
                ' non-empty array that matches no realm name.
                ReDim uniqueValues(0)
                Return uniqueValues
            End If
             'If Table exist
             'Check if column exist

            If aDataSet.Tables(tableName).Columns.IndexOf(columnName) < 0 Then
                ReDim uniqueValues(0)
                Return uniqueValues
            End If
             'Function Start

            For Each row As DataRow In aDataSet.Tables(tableName).Rows
                ' The linear search keeps the first occurrence of each value in row order, so rows
                ' "A", "B", "A" give {"A", "B"}. The comparison is ordinal and case-sensitive, and
                ' DBNull values become "" through ToString.
                If nameValuesCollections.IndexOf(row(columnName).ToString()) < 0 Then

                    nameValuesCollections.Add(row(columnName).ToString())
                End If
            Next

            uniqueValues = nameValuesCollections.ToArray(GetType(String))
             'Function End
            Return uniqueValues
        Catch ex As Exception
            NetLog.GlobalErrorsLog("SelreNix.FilePathCls.GetUniqueValues", ErrorMessage(ex), ERROR_SEVERITY_TYPE.Error, False)
        End Try
    End Function

    Public ReadOnly Property AllServletURLPath() As Object
        Get
            Try
                Return (AppPath & m_AllServletURLFileName)
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.FilePathCls.AllServletURLPath", ErrorMessage(ex), ERROR_SEVERITY_TYPE.Error, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property EditScriptClientIniPath() As String
        Get
            Try
                Return AppPath & EditScriptIniFileName
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.FilePathCls.EditScriptClientIniPath", ErrorMessage(ex), ERROR_SEVERITY_TYPE.Error, False)
            End Try
        End Get
    End Property


    Public ReadOnly Property IsValidRealm(ByVal realmName As String) As Boolean
        Get
            Try
                Dim index As Integer
                ' Rereads the realm file through RealmList(RealmFileName) on each check. If that
                ' list is Nothing, Array.IndexOf throws; the catch logs the error and the property
                ' returns False, the Boolean default.
                index = Array.IndexOf(RealmList(RealmFileName), realmName)
                If index >= 0 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                NetLog.GlobalErrorsLog("SelreNix.FilePathCls.IsValidRealm", ErrorMessage(ex), ERROR_SEVERITY_TYPE.Error, False)
            End Try
        End Get
    End Property

End Class
