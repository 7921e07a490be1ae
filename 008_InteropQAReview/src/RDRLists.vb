' Two COM-visible classes fill a SmartCombobox from an XML response, one from reviewer nodes and
' one from transcriptionist nodes, and map each display line back to a login. Init must run before
' anything else. It parses the XML, builds one description per node, records description-to-login
' pairs, adds an "All" entry, sorts, hands the list to the combo and sets the starting selection.
' SelectedLogin later turns the combo's selected text back into a login through the same
' dictionary. The combo's CloseMe event is passed on as SelectionChange so a COM client knows when
' to read SelectedLogin again, and failures are logged through NetLog instead of being thrown.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Xml
Imports DotNetTraceLibrary

''' <summary>
''' This class will supply a list of reviewers.
''' </summary>
<ComClass(RDRReviewerList.ClassId, RDRReviewerList.InterfaceId, RDRReviewerList.EventsId), _
 ProgId("InteropQAReview.RDRReviewerList.10")> _
Public Class RDRReviewerList

#Region " COM GUIDs "

    ''' <summary>
    ''' These three GUIDs fix the COM identity of the class, its interface and its event source;
    ''' changing any of them makes COM clients see a different type.
    ''' </summary>
    Public Const ClassId As String = "60B8002C-C1F4-45BB-97AB-20DEB407E0F5"
    Public Const InterfaceId As String = "E1BCD887-6013-4233-A17E-2EF1F4F00D4A"
    Public Const EventsId As String = "239117EA-9F83-4AAF-8813-A91690C3A1B6"

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Creates the dictionary and document that Init and SelectedLogin use; the combo and the item
    ''' list are only set later by Init.
    ''' </summary>
    Public Sub New()
        Try
            m_LoginList = New Dictionary(Of String, String)
            m_XMLDoc = New XmlDocument
        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.RDRReviewerList.New", ex, NetLog.ERROR_SEVERITY_TYPE.NOT_SPECIFIED, False)
        End Try
    End Sub

#End Region

#Region " Private variables "

    Private m_XMLDoc As XmlDocument
    ''' <summary>
    ''' Maps each description shown in the combo to its login; it is filled by Init and read by
    ''' SelectedLogin.
    ''' </summary>
    Private m_LoginList As Dictionary(Of String, String)
    Private m_ComboItems As List(Of String)

#End Region

#Region " Properties "

    ''' <summary>
    ''' Declared WithEvents so that the Handles clause below follows whichever combo Init assigns
    ''' here.
    ''' </summary>
    Private WithEvents m_ComboBox As SmartCombobox

#End Region

#Region " Events "

    Public Event SelectionChange()

    ''' <summary>
    ''' Passes on the combo's close notification without its text; listeners are expected to read
    ''' SelectedLogin.
    ''' </summary>
    Private Sub m_ComboBox_CloseMe(ByVal comboTxt As String) Handles m_ComboBox.CloseMe
        RaiseEvent SelectionChange()
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Loads reviewer data into the given combo and selects "All"; any exception is logged, and the
    ''' combo may then stay empty or partly set.
    ''' </summary>
    Public Sub Init(ByVal listXML As String, ByVal mtCombobox As SmartCombobox)
        Try
            NetLog.GlobalTrace("InteropQAReview.RDRReviewerList.Init", _
                               "Entering sub", NetLog.TRACE_LEVEL.DETAILED, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)
            m_ComboBox = mtCombobox

            m_XMLDoc.LoadXml(listXML)

            ' Matches only reviewer elements directly under an InfoResponse root; with none, the
            ' combo gets just "All".
            Dim reviewerList As XmlNodeList = m_XMLDoc.SelectNodes("InfoResponse/reviewer")
            Dim login As String
            m_ComboItems = New List(Of String)
            ' "All" is a sentinel with no dictionary entry; SelectedLogin returns an empty login
            ' for it.
            m_ComboItems.Add("All")
            For Each reviewerNode As XmlNode In reviewerList
                Dim description As String = ReviewerDescription(reviewerNode)
                login = NodeText(reviewerNode.SelectSingleNode("login"))
                NetLog.GlobalTrace("InteropQAReview.RDRReviewerList.Init", "Adding key: " & description & ". Login: " & login, NetLog.TRACE_LEVEL.DETAILED, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)
                ' Dictionary.Add throws on a repeated description, which ends the loop, so the
                ' combo is not filled; the dictionary also keeps entries from any earlier Init
                ' call.
                m_LoginList.Add(description, login)
                m_ComboItems.Add(description)
            Next
            ' Descriptions start with the last name, so the default string sort orders people by
            ' surname, and "All" lands wherever it sorts among them.
            m_ComboItems.Sort()

            m_ComboBox.setcombodata(m_ComboItems)
            ' Because sorting moves "All", its position is searched for rather than assumed to be
            ' zero.
            m_ComboBox.ComboBox1.SelectedIndex = m_ComboItems.IndexOf("All")

        Catch ex As Exception
            ' Logs every pair added before the failure, which helps find the repeated description.
            Dim keyValuePairList As New Text.StringBuilder()
            For Each kvp As KeyValuePair(Of String, String) In Me.m_LoginList
                keyValuePairList.Append("RDRReviewerList.Init" & vbTab & kvp.Key & ": " & kvp.Value)
            Next
            NetLog.GlobalTrace("InteropQAReview.RDRReviewerList.Init", _
                               "Error occurred." & vbCrLf & "KeyValuePairs:" & vbCrLf & keyValuePairList.ToString(), NetLog.TRACE_LEVEL.DETAILED, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)
            NetLog.GlobalErrorsLog("InteropQAReview.RDRReviewerList.Init", ex, NetLog.ERROR_SEVERITY_TYPE.NOT_SPECIFIED, False)
        End Try
    End Sub

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Returns the login for the selected description, or an empty string when "All" is selected,
    ''' the text is not a known description, or an error occurs.
    ''' </summary>
    Public ReadOnly Property SelectedLogin() As String
        Get
            Dim login As String = ""
            Try
                Dim selectedDescription As String = m_ComboBox.ComboSelectionText
                ' The comparison ignores case, so "all" and "ALL" also count as no selection.
                If selectedDescription.ToUpper <> "ALL" Then
                    ' Text that is not a key throws KeyNotFoundException; it is logged and the
                    ' empty default is returned.
                    login = m_LoginList(selectedDescription)
                End If
            Catch ex As Exception
                NetLog.GlobalErrorsLog("InteropQAReview.RDRReviewerList.SelectedLogin", ex, NetLog.ERROR_SEVERITY_TYPE.NOT_SPECIFIED, False)
            Finally
                If IsNothing(login) Then
                    login = ""
                End If
            End Try
            Return login
        End Get
    End Property

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Builds the display key, for example lastName Smith, firstName Ann, login asmith and
    ''' billingGroupDescription Day give "Smith, Ann (Login: asmith, Day)"; a missing child gives an
    ''' empty part.
    ''' </summary>
    Private Function ReviewerDescription(ByVal reviewerNode As XmlNode) As String
        Return NodeText(reviewerNode.SelectSingleNode("lastName")) & _
            ", " & NodeText(reviewerNode.SelectSingleNode("firstName")) & _
            " (Login: " & NodeText(reviewerNode.SelectSingleNode("login")) & _
            ", " & NodeText(reviewerNode.SelectSingleNode("billingGroupDescription")) & ")"
    End Function

    ''' <summary>
    ''' Returns a node's InnerText, or an empty string for a missing node or a failed read, so the
    ''' concatenations above never get Nothing.
    ''' </summary>
    Private Function NodeText(ByVal node As XmlNode) As String
        Dim text As String = ""
        Try
            If Not IsNothing(node) Then
                text = node.InnerText
            End If
        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.RDRReviewerList.NodeText", ex, NetLog.ERROR_SEVERITY_TYPE.NOT_SPECIFIED, False)
        Finally
            If IsNothing(text) Then text = ""
        End Try
        Return text
    End Function

#End Region

End Class


''' <summary>
''' This class will supply a list of transcriptionists.
''' </summary>
<ComClass(RDRTranscriptionistList.ClassId, RDRTranscriptionistList.InterfaceId, RDRTranscriptionistList.EventsId), _
 ProgId("InteropQAReview.RDRTranscriptionistList.10")> _
Public Class RDRTranscriptionistList

#Region " COM GUIDs "

    Public Const ClassId As String = "1B724268-BD20-4DDC-A274-D3EDB3ED2719"
    Public Const InterfaceId As String = "87C25E52-5363-40F7-81D1-CDE91C568913"
    Public Const EventsId As String = "A68642B1-9E00-4A2F-8684-1A29C9CBDC8F"

#End Region

#Region " Constructor "

    Public Sub New()
        Try
            m_LoginList = New Dictionary(Of String, String)
            m_XMLDoc = New XmlDocument
        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.RDRTranscriptionistList.New", ex, NetLog.ERROR_SEVERITY_TYPE.NOT_SPECIFIED, False)
        End Try
    End Sub

#End Region

#Region " Private variables "

    Private m_XMLDoc As XmlDocument
    Private m_LoginList As Dictionary(Of String, String)
    Private m_ComboItems As List(Of String)

#End Region

#Region " Properties "

    Private WithEvents m_ComboBox As SmartCombobox

#End Region

#Region " Events "

    Public Event SelectionChange()

    Private Sub m_ComboBox_CloseMe(ByVal comboTxt As String) Handles m_ComboBox.CloseMe
        RaiseEvent SelectionChange()
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Same as the reviewer Init, but reads transcriptionist elements and preselects the entry
    ''' whose description holds sLogin instead of "All".
    ''' </summary>
    Public Sub Init(ByVal listXML As String, ByVal mtCombobox As SmartCombobox, ByVal sLogin As String)
        Try
            NetLog.GlobalTrace("InteropQAReview.RDRTranscriptionistList.Init", _
                               "Entering sub", NetLog.TRACE_LEVEL.DETAILED, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)

            m_ComboBox = mtCombobox

            m_XMLDoc.LoadXml(listXML)

            Dim transcriptionistList As XmlNodeList = m_XMLDoc.SelectNodes("InfoResponse/transcriptionist")
            Dim login As String
            m_ComboItems = New List(Of String)
            m_ComboItems.Add("All")
            For Each transcriptionistNode As XmlNode In transcriptionistList
                Dim description As String = TranscriptionistDescription(transcriptionistNode)
                login = NodeText(transcriptionistNode.SelectSingleNode("login"))
                NetLog.GlobalTrace("InteropQAReview.RDRTranscriptionistList.Init", "Adding key: " & description & ". Login: " & login, NetLog.TRACE_LEVEL.DETAILED, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)
                m_LoginList.Add(description, login)
                m_ComboItems.Add(description)
            Next
            m_ComboItems.Sort()

            m_ComboBox.setcombodata(m_ComboItems)

            ' Selection relies on the "(Login: x, ...)" format built by
            ' TranscriptionistDescription; changing that format breaks the match.
            m_ComboBox.ComboBox1.SelectedIndex = getIndexOfLogin(m_ComboItems, sLogin)


        Catch ex As Exception
            Dim keyValuePairList As New Text.StringBuilder()
            For Each kvp As KeyValuePair(Of String, String) In Me.m_LoginList
                keyValuePairList.Append("RDRTranscriptionistList.Init" & vbTab & kvp.Key & ": " & kvp.Value)
            Next
            NetLog.GlobalTrace("InteropQAReview.RDRTranscriptionistList.Init", _
                               "Error occurred." & vbCrLf & "KeyValuePairs:" & vbCrLf & keyValuePairList.ToString(), NetLog.TRACE_LEVEL.DETAILED, True, False, NetLog.LOG_ENTRY_TYPE.INFORMATION)
            NetLog.GlobalErrorsLog("InteropQAReview.RDRTranscriptionistList.Init", ex, NetLog.ERROR_SEVERITY_TYPE.NOT_SPECIFIED, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the index of the first item containing "Login: " followed by sLogin and a comma, or
    ''' -1 when no item matches.
    ''' </summary>
    Private Function getIndexOfLogin(ByVal List As List(Of String), ByVal sLogin As String) As Integer
        For Each foundItem As String In List
            ' The trailing comma prevents prefix matches: for sLogin "jdoe", an item with "Login:
            ' jdoe2," does not match, but "Login: jdoe," does.
            If foundItem.Contains("Login: " & sLogin & ",") Then
                Return List.IndexOf(foundItem)
            End If
        Next

        Return -1
    End Function

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Works like the reviewer SelectedLogin, turning the selected text back into a login or
    ''' returning an empty string.
    ''' </summary>
    Public ReadOnly Property SelectedLogin() As String
        Get
            Dim login As String = ""
            Try
                Dim selectedDescription As String = m_ComboBox.ComboSelectionText
                If selectedDescription.ToUpper <> "ALL" Then
                    login = m_LoginList(selectedDescription)
                End If
            Catch ex As Exception
                NetLog.GlobalErrorsLog("InteropQAReview.RDRTranscriptionistList.SelectedLogin", ex, NetLog.ERROR_SEVERITY_TYPE.NOT_SPECIFIED, False)
            Finally
                If IsNothing(login) Then
                    login = ""
                End If
            End Try
            Return login
        End Get
    End Property

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Must produce the same "Login: x," fragment that getIndexOfLogin searches for.
    ''' </summary>
    Private Function TranscriptionistDescription(ByVal transcriptionistNode As XmlNode) As String
        Return NodeText(transcriptionistNode.SelectSingleNode("lastName")) & _
            ", " & NodeText(transcriptionistNode.SelectSingleNode("firstName")) & _
            " (Login: " & NodeText(transcriptionistNode.SelectSingleNode("login")) & _
            ", " & NodeText(transcriptionistNode.SelectSingleNode("billingGroupDescription")) & ")"
    End Function

    Private Function NodeText(ByVal node As XmlNode) As String
        Dim text As String = ""
        Try
            If Not IsNothing(node) Then
                text = node.InnerText
            End If
        Catch ex As Exception
            NetLog.GlobalErrorsLog("InteropQAReview.RDRTranscriptionistList.NodeText", ex, NetLog.ERROR_SEVERITY_TYPE.NOT_SPECIFIED, False)
        Finally
            If IsNothing(text) Then text = ""
        End Try
        Return text
    End Function

#End Region

End Class
