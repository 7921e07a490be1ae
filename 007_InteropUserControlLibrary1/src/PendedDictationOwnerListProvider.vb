' Loads a saved XML response, unwraps its dictationOwner element into a DataSet through the base
' class, and hands a list control the dictationOwnerRow table, showing ownerName and using ownerID
' as the value. LoadData must run before GetTableSource. A failed load is only logged and leaves
' the field unchanged, so with no earlier success GetTableSource throws.
Imports System.Xml
Imports DotNetTraceLibrary.NetLog

<System.Runtime.InteropServices.ProgId("InteropUserControlLibrary.PendedDictationOwnerListProvider.10")> _
<ComClass(PendedDictationOwnerListProvider.ClassId, PendedDictationOwnerListProvider.InterfaceId, PendedDictationOwnerListProvider.EventsId)> _
            Public Class PendedDictationOwnerListProvider
    Inherits AbstractDataSetProvider
    Implements ListControlDataProvider

    ''' <summary>
    ''' These GUIDs are the fixed COM identities of the class and its interfaces; changing them
    ''' breaks clients registered against the old ones.
    ''' </summary>
    Public Const ClassId As String = "49EEB8AA-5A85-49E8-8D22-E941C12DD4D4"
    Public Const InterfaceId As String = "164B5A43-5A63-4512-BB34-F81AC7C6BAE4"
    Public Const EventsId As String = "54A57ECA-B425-4D86-B404-E29C43112EFC"

    Private m_DataSet As DataSet

    Public Sub LoadData(fileName As String)
        Try
            Dim responseXmlDoc As XmlDocument
            Dim dictationOwnerXmlDoc As XmlDocument

            responseXmlDoc = New XmlDocument
            ' With no resolver, external DTDs or entities referenced by the file are not fetched
            ' while loading.
            responseXmlDoc.XmlResolver = Nothing
            responseXmlDoc.Load(fileName)

            'the response from the file will have an enclosing infoResponse dictationOwner,
            ' we need to remove that so that the schema file gets applied to a dictationOwner root element
            dictationOwnerXmlDoc = New XmlDocument
            ' If the path matches nothing, SelectSingleNode returns Nothing, so reading OuterXml
            ' throws and control goes to the Catch.
            dictationOwnerXmlDoc.LoadXml(responseXmlDoc.SelectSingleNode("InfoResponse/dictationOwner").OuterXml)
            Me.m_DataSet = MyBase.GetDataSetFromXMLDoc(dictationOwnerXmlDoc, "PendedDictationOwners")
        Catch ex As Exception
            GlobalErrorsLog("InteropUserControlLibrary1.PendedDictationOwnerListProvider.LoadData", ex, ERROR_SEVERITY_TYPE.WARNING_MSG, False)
        End Try
    End Sub

    Private Function GetBlankRow(ownerTable As DataTable) As DataRow

        Dim row As DataRow
        ' NewRow only gives a row with the table's columns; it is not added to the table, so the
        ' caller must add it.
        row = ownerTable.NewRow
        row("ownerID") = ""
        row("ownerName") = ""
        row("ownerNameLong") = ""
        row("ownerGroupID") = ""
        row("ownerGroupName") = ""

        Return row


    End Function


    Public Function GetDisplayMember() As String Implements ListControlDataProvider.GetDisplayMember
        Return "ownerName"
    End Function

    Public Function GetTableSource() As DataTable Implements ListControlDataProvider.GetTableSource

        If Me.m_DataSet IsNot Nothing Then
            ' Indexing by a name that is not in the DataSet returns Nothing rather than throwing.
            Return Me.m_DataSet.Tables("dictationOwnerRow")
        Else
            Throw New Exception("Combobox dataset was not initialized, be sure to call the LoadData method.")
        End If

    End Function

    Public Function GetValueMember() As String Implements ListControlDataProvider.GetValueMember
        Return "ownerID"
    End Function

End Class
