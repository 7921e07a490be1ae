' Turns a cached per-utterance XML file of instructions into one grouped text block, which COM
' clients read through Instruction, HasInstructions and HasNewInstructions. BuildInstructions
' loads local_<utteranceId>.hd3 from DownloadsPath into the shared dataset m_InstructionDS.
' GetInstructions then weights each mtInstructionRow row by the criterion types linked to it in
' criteriaRow, GetWeightedInstruction formats it, and GetWeightedView writes the groups into
' Instruction in weight order. ReBuildInstructions replaces the instruction and criteria tables of
' that same file with ones parsed from an XML string and saves the file, without rebuilding the
' text. Criterion types are matched against m_FieldTypeDesc without regard to case, and each match
' gives both a bit for the weight and a fieldTypeID for looking up the displayed value.
Imports System.Text
Imports DotNetTraceLibrary
Imports System.Xml
Imports System.Data
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' The COM identity comes from the constants below. Changing them breaks COM clients that were
''' registered against them.
''' </summary>
<ProgId("MTInstructionLib.MTInstruction.10"), ComClass(MTInstruction.ClassId, MTInstruction.InterfaceId, MTInstruction.EventsId)> Public Class MTInstruction
    Public Const ClassId As String = "9132A4D0-3393-48BA-9CBB-9F2DCAF5140B"
    Public Const InterfaceId As String = "08CF2BA1-ACFF-450D-9F8F-4BD46A9899A3"
    Public Const EventsId As String = "83C43FF2-E499-4060-BDA1-B494E83E14A3"

    ''' <summary>
    ''' Always ends in a path separator; DownloadsPath appends "Downloads\" to it, and the AppPath
    ''' setter keeps the trailing separator by adding one.
    ''' </summary>
    Private m_AppPath As String = My.Application.GetEnvironmentVariable("APPDATA") & "\bradaTro\EditScriptMTV10\"
    Private m_Instruction As String = ""
    ''' <summary>
    ''' Age threshold in whole days: with the default 3, an instruction whose updatedDate is 0, 1 or
    ''' 2 days old is marked NEW and sets HasNewInstructions.
    ''' </summary>
    Private m_NewDays As Integer = 3
    Private m_HasInstructions As Boolean = False
    Private m_HasNewInstructions As Boolean = False
    ''' <summary>
    ''' Shared by BuildInstructions and ReBuildInstructions; holds the tables read from the cached
    ''' file, of which mtInstructionRow, criteriaRow and fieldValuePair are used here.
    ''' </summary>
    Private m_InstructionDS As DataSet = New DataSet
    ''' <summary>
    ''' Position matters: GetBitVal and GetTheFieldTypeID look entries up by index, so index 1 gives
    ''' bit 1 and speaker, index 0 gives bit 2 and workType, and index 2 gives bit 4 and entity;
    ''' reordering the array changes both mappings.
    ''' </summary>
    Private m_FieldTypeDesc() As String = New String() {"workType", "speaker", "businessEntity"}


    ''' <summary>
    ''' Holds the text GetWeightedView produces; groups are appended to whatever it already holds,
    ''' and no method here empties it.
    ''' </summary>
    Public Property Instruction() As String
        Get
            Try
                Return m_Instruction
            Catch ex As Exception
                NetLog.GlobalErrorsLog("MTInstructionLib.MTInstruction.Instruction", ex, NetLog.ERROR_SEVERITY_TYPE.Failure, False)
                Return ""
            End Try
        End Get
        Set(value As String)
            Try
                m_Instruction = value
            Catch ex As Exception
                NetLog.GlobalErrorsLog("MTInstructionLib.MTInstruction.Instruction", ex, NetLog.ERROR_SEVERITY_TYPE.Failure, False)

            End Try
        End Set
    End Property
    Public Property NewDays() As Integer

        Get
            Try
                Return m_NewDays
            Catch ex As Exception
                NetLog.GlobalErrorsLog("MTInstructionLib.MTInstruction.NewDays", ex, NetLog.ERROR_SEVERITY_TYPE.Failure, False)
                Return 0
            End Try
        End Get
        Set(value As Integer)
            Try
                m_NewDays = value
            Catch ex As Exception
                NetLog.GlobalErrorsLog("MTInstructionLib.MTInstruction.NewDays", ex, NetLog.ERROR_SEVERITY_TYPE.Failure, False)

            End Try
        End Set
    End Property
    ''' <summary>
    ''' True after a build in which the file had at least one mtInstructionRow row; GetInstructions
    ''' clears it at the start of each build.
    ''' </summary>
    Public Property HasInstructions As Boolean

        Get
            Try
                Return m_HasInstructions
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(value As Boolean)
            m_HasInstructions = value
        End Set
    End Property
    ''' <summary>
    ''' Set by GetWeightedInstruction when any instruction is younger than NewDays days; cleared at
    ''' the start of each build.
    ''' </summary>
    Public Property HasNewInstructions As Boolean

        Get
            Try

                Return m_HasNewInstructions
            Catch ex As Exception
                NetLog.GlobalErrorsLog("MTInstructionLib.MTInstruction.HasNewInstructions", ex, NetLog.ERROR_SEVERITY_TYPE.Failure, False)

            End Try
        End Get
        Set(value As Boolean)
            m_HasNewInstructions = value
        End Set
    End Property
    ''' <summary>
    ''' Wraps the string in a reader for XmlReader.Create; a null string makes the StringReader
    ''' constructor throw, which is logged, and Nothing is returned.
    ''' </summary>
    Public Function XmlResponseStream(ByVal xmlString As String) As System.IO.StringReader
        Dim xmlSR As System.IO.StringReader = Nothing
        Try
            xmlSR = New System.IO.StringReader(xmlString)
        Catch ex As Exception
            NetLog.GlobalErrorsLog("MTInstructionLib.MTInstruction.XmlResponseStream", ex, NetLog.ERROR_SEVERITY_TYPE.Failure, False)

        End Try
        Return xmlSR
    End Function
    Public Sub BuildInstructions(ByVal utteranceId As Integer)
        ' For utterance 42 this is DownloadsPath & "local_42.hd3", the same file
        ' ReBuildInstructions rewrites.
        Dim instructionFilePath As String = DownloadsPath & "local_" & utteranceId.ToString & ".hd3"
        Try
            ' Rows read for an earlier utterance are dropped first, so they are not built again.
            m_InstructionDS.Clear()
            ' ReadXml fills the existing tables and infers any new ones; if the file is missing or
            ' unreadable the error is logged and GetInstructions is skipped, so Instruction and
            ' both flags keep the values of the previous build.
            m_InstructionDS.ReadXml(instructionFilePath)
            GetInstructions()
        Catch ex As Exception
            NetLog.GlobalErrorsLog("MTInstructionLib.MTInstruction.BuildInstructions", ex, NetLog.ERROR_SEVERITY_TYPE.Failure, False)
        End Try
    End Sub
    ''' <summary>
    ''' Only the file changes here: its mtInstructionRow and criteriaRow rows are replaced, and
    ''' other tables such as fieldValuePair are written back as read. The text and flags reflect the
    ''' change after the next BuildInstructions.
    ''' </summary>
    Public Sub ReBuildInstructions(ByVal utteranceId As Integer, ByVal mtInstructionString As String)
        Dim instructionFilePath As String = DownloadsPath & "local_" & utteranceId.ToString & ".hd3"
        Dim newInstructionDS As DataSet = New DataSet("InfoResponse")
        Try
            ' A blank string leaves the file untouched rather than emptying it; a Nothing string
            ' throws here and is logged.
            If mtInstructionString.Trim.Length < 1 Then
                Exit Sub
            End If

            NetLog.GlobalTrace("MTInstructionLib.MTInstruction.ReBuildInstructions", "InstructionString from EditScript " & mtInstructionString, NetLog.TRACE_LEVEL.Verbose, True, False, NetLog.LOG_ENTRY_TYPE.Information)
            ' With DTD processing prohibited and no resolver set, the editor string cannot pull in
            ' external entities or documents while it is parsed.
            Dim readerSettings As New XmlReaderSettings()
            readerSettings.DtdProcessing = DtdProcessing.Prohibit
            readerSettings.XmlResolver = Nothing
            newInstructionDS.ReadXml(XmlReader.Create(XmlResponseStream(Trim(mtInstructionString)), readerSettings))
            NetLog.GlobalTrace("MTInstructionLib.MTInstruction.ReBuildInstructions", "Loading the Response string into a dataset", NetLog.TRACE_LEVEL.Verbose, True, False, NetLog.LOG_ENTRY_TYPE.Information)
            ' The new data is parsed before the cached file is read, so a malformed editor
            ' string fails here and the file is not changed. Rows read by an earlier call are
            ' dropped first, so the file's other tables are written back once, not doubled.
            m_InstructionDS.Clear()
            m_InstructionDS.ReadXml(instructionFilePath)
            ' When the new data lacks this table, the file's table is left empty, which removes
            ' all its instructions.
            If m_InstructionDS.Tables.Contains("mtInstructionRow") Then
                m_InstructionDS.Tables("mtInstructionRow").Rows.Clear()
                If newInstructionDS.Tables.Contains("mtInstructionRow") Then
                    m_InstructionDS.Tables("mtInstructionRow").Merge(newInstructionDS.Tables("mtInstructionRow"))
                End If

            Else
                ' The file lacks the table, so a copy of the new one is added; if the new data
                ' lacks it too, Copy is called on Nothing, the error is logged and the file is not
                ' written.
                m_InstructionDS.Tables.Add(newInstructionDS.Tables("mtInstructionRow").Copy)
            End If
            ' Same replacement for the criteria that link instructions to field types.
            If m_InstructionDS.Tables.Contains("criteriaRow") Then
                m_InstructionDS.Tables("criteriaRow").Rows.Clear()
                If newInstructionDS.Tables.Contains("criteriaRow") Then
                    m_InstructionDS.Tables("criteriaRow").Merge(newInstructionDS.Tables("criteriaRow"))
                End If

            Else
                m_InstructionDS.Tables.Add(newInstructionDS.Tables("criteriaRow").Copy)
            End If
            ' Marks the merged rows as unchanged before the dataset is saved over the cached file.
            m_InstructionDS.AcceptChanges()
            m_InstructionDS.WriteXml(instructionFilePath)
        Catch ex As Exception
            NetLog.GlobalErrorsLog("MTInstructionLib.MTInstruction.ReBuildInstructions", ex, NetLog.ERROR_SEVERITY_TYPE.Failure, False)
        End Try
    End Sub
    Private Sub GetInstructions()
        ' Each instruction adds one row to this table, and GetWeightedView groups those rows
        ' afterwards.
        Dim weightedtable As DataTable = GetWeightedTable()
        Dim bitVal As Short
        Dim criteriastr As String
        Dim Instructionrow As DataRow
        ' The flags are cleared first, so each ends up True only if this build's rows make it so.
        Me.HasInstructions = False
        Me.HasNewInstructions = False
        Try

            ' Tables() returns Nothing for an absent name, so a file without instructions ends the
            ' build with both flags False and Instruction unchanged.
            If m_InstructionDS.Tables("mtInstructionRow") Is Nothing Then
                NetLog.GlobalTrace("MTInstructionLib.MTInstruction.GetInstructions", "required data table is nothing", NetLog.TRACE_LEVEL.Verbose, True, False, NetLog.LOG_ENTRY_TYPE.Information)
                m_HasInstructions = False
                Exit Sub
            End If
            For Each Instructionrow In m_InstructionDS.Tables("mtInstructionRow").Rows
                bitVal = 0
                ' bitVal starts at 0 for each row and is passed by reference, so it ends as the
                ' sum of this instruction's criterion bits.
                criteriastr = GetCriteria(Instructionrow, bitVal)
                NetLog.GlobalTrace("MTInstructionLib.MTInstruction.GetInstructions", "Criteriastr before GetWeighted Instruction" & criteriastr, NetLog.TRACE_LEVEL.Verbose, True, False, NetLog.LOG_ENTRY_TYPE.Information)

                GetWeightedInstruction(Instructionrow, weightedtable, bitVal, criteriastr)
                ' Set for each row, even when GetWeightedInstruction logged an error and added
                ' nothing for it.
                Me.HasInstructions = True
            Next

            GetWeightedView(weightedtable)
        Catch ex As Exception
            NetLog.GlobalErrorsLog("MTInstructionLib.MTInstruction.GetInstructions", ex, NetLog.ERROR_SEVERITY_TYPE.Failure, False)

        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Appends one block per non-empty weight to Instruction and returns that property. Example:
    ''' two rows of weight 5 append "* Instructions for " plus the criteria string and vbCr, then a
    ''' tab, "1. " and the first instruction, then a tab, "2. " and the second, then a final vbCr.
    ''' </summary>
    Private Function GetWeightedView(ByVal WeightedDT As DataTable) As String
        Dim instructionNo As String = ""
        Dim instructionStr As StringBuilder = New StringBuilder("")
        Dim instructionCount As Int16 = 0
        GetWeightedView = ""
        Dim instructionFormatedStr As String
        Try
            Dim weightDV As DataView = WeightedDT.DefaultView
            weightDV.Sort = "weight"
            Dim i As Int16
            ' Weights 1 to 7 cover every combination of the three bits, and 0 takes instructions
            ' without a known criterion. Groups come out in ascending weight, so those come
            ' first and instructions matching all three types come last.
            For i = 0 To 7

                ' Numbering restarts at 1 and the builder is emptied for each weight, so each
                ' group is numbered separately.
                instructionCount = 1
                instructionStr.Remove(0, instructionStr.Length)
                instructionFormatedStr = ""

                ' ToTable copies the sorted view on each of the eight passes, and every row is
                ' tested against the current weight.
                For Each dr As DataRow In weightDV.ToTable.Rows
                    With dr
                        If .Item("weight") = i Then
                            NetLog.GlobalTrace("MTInstructionLib.MTInstruction.GetWeightedView", "Weight " & .Item("weight") & " criteria " & .Item("criteria") & " instruction " & .Item("instruction"), NetLog.TRACE_LEVEL.Verbose, True, False, NetLog.LOG_ENTRY_TYPE.Information)
                            instructionStr.Append((vbTab & instructionCount.ToString & ". ") + .Item("instruction"))
                            instructionCount = instructionCount + 1
                            ' The group header shows the criteria string of the last row with this
                            ' weight.
                            instructionFormatedStr = .Item("criteria")
                        End If
                    End With

                Next
                ' Weights with no rows add nothing; weights above 7, which only repeated criterion
                ' types can produce, never appear.
                If (instructionStr.Length > 0) Then
                    instructionStr.Insert(0, "* Instructions for " & instructionFormatedStr & vbCr)
                    Instruction = Instruction & instructionStr.ToString & vbCr
                    NetLog.GlobalTrace("MTInstructionLib.MTInstruction.GetWeightedView", "Instruction " & instructionStr.ToString, NetLog.TRACE_LEVEL.Verbose, True, False, NetLog.LOG_ENTRY_TYPE.Information)

                End If

            Next
        Catch ex As Exception
            NetLog.GlobalErrorsLog("MTInstructionLib.MTInstruction.GetWeightedView", ex, NetLog.ERROR_SEVERITY_TYPE.Failure, False)

        End Try
        Return Instruction
    End Function
    ''' <summary>
    ''' Splits on line feeds and keeps the first piece as it is. Each later piece gets a wider
    ''' indent when the instruction is new and a shorter one otherwise, and pieces that are blank or
    ''' one character long after trimming are dropped. Pieces are joined with no separator, so line
    ''' breaks remain only where a piece kept its carriage return. Example: "A" &amp; vbCrLf &amp;
    ''' "Bc" gives "A" &amp; vbCr &amp; indent &amp; "Bc".
    ''' </summary>
    Private Function FormatLongString(ByVal longString As String, ByVal newInstruction As Boolean) As String
        Dim linesStr As String()
        Dim str As StringBuilder = New StringBuilder("")
        Dim i As Integer = 0
        Dim strinstr As String = ""
        Dim tabStr As String = " "
        Try
            If newInstruction Then
                tabStr = tabStr & "                       "
            Else
                tabStr = tabStr & "     "
            End If
            linesStr = longString.Split(vbLf)
            ' With a single piece the text is returned unchanged, even if it is blank.
            If linesStr.Length > 1 Then

                For Each longStr As String In linesStr

                    If i > 0 Then
                        If Trim(longStr).Length > 1 Then
                            str.Append(tabStr & longStr)
                        End If
                    Else
                        str.Append(longStr)
                    End If
                    i = i + 1
                Next
            Else
                str.Append(linesStr(0))
            End If
        Catch ex As Exception
            NetLog.GlobalErrorsLog("MTInstructionLib.MTInstruction.formatLongString", ex, NetLog.ERROR_SEVERITY_TYPE.Failure, False)

        End Try
        Return str.ToString
    End Function

    ''' <summary>
    ''' Creates the empty table GetWeightedInstruction fills: weight holds the criterion bit sum,
    ''' criteria the label from GetCriteria, and instruction the formatted text.
    ''' </summary>
    Private Function GetWeightedTable() As DataTable

        Dim weightedinstructionsDT As DataTable
        GetWeightedTable = Nothing
        weightedinstructionsDT = New DataTable("Instructions")
        Try
            With weightedinstructionsDT
                .Columns.Add("weight", Type.GetType("System.Int16"))
                .Columns.Add("criteria", Type.GetType("System.String"))
                .Columns.Add("instruction", Type.GetType("System.String"))

            End With
            GetWeightedTable = weightedinstructionsDT
        Catch ex As Exception
            NetLog.GlobalErrorsLog("MTInstructionLib.MTInstruction.GetWeightedTable", ex, NetLog.ERROR_SEVERITY_TYPE.Failure, False)

        End Try
    End Function
    ''' <summary>
    ''' Builds "type : value " for each criteriaRow row whose instructionID matches and adds each
    ''' type's bit to bitValue; speaker plus businessEntity gives 1 + 4 = 5. An unknown type adds
    ''' its label with an empty value and no bit, and a repeated type adds its bit again, so two
    ''' speaker rows give 2, the same as one workType.
    ''' </summary>
    Private Function GetCriteria(ByVal instructionRow As DataRow, ByRef bitValue As Int16) As String

        Dim criteriarow As DataRow
        Dim sb As New StringBuilder("")
        Dim FieldDesc As String = ""
        Try
            ' A missing criteriaRow table throws here and is logged; the instruction then gets an
            ' empty criteria string and weight 0.
            If m_InstructionDS.Tables("criteriaRow").Rows.Count < 1 Then
                GetCriteria = sb.ToString
                Exit Function
            End If
            For Each criteriarow In m_InstructionDS.Tables("criteriaRow").Rows
                With criteriarow
                    FieldDesc = .Item("criteria").ToString
                    ' IDs are compared as text, so the two columns need not share a type.
                    If .Item("instructionID").ToString = instructionRow("instructionID").ToString Then
                        sb.Append(FieldDesc & " : ")
                        sb.Append(GetCriteriaVal(FieldDesc) & " ")
                        bitValue = bitValue + GetBitVal(FieldDesc)
                    End If
                End With
            Next
            GetCriteria = sb.ToString
        Catch ex As Exception
            NetLog.GlobalErrorsLog("MTInstructionLib.MTInstruction.GetCriteria", ex, NetLog.ERROR_SEVERITY_TYPE.Failure, False)
            GetCriteria = ""
        End Try

    End Function
    ''' <summary>
    ''' Maps a criterion type, ignoring case, to its FieldTypeEnum number wrapped in single quotes,
    ''' e.g. speaker gives "'20'", ready for use as a literal in GetCriteriaVal's filter; an unknown
    ''' type gives an empty string.
    ''' </summary>
    Private Function GetTheFieldTypeID(ByVal fieldDesc As String) As String
        Try
            Select Case UCase(fieldDesc)
                Case UCase(m_FieldTypeDesc(1))
                    Return "'" & FieldTypeEnum.speaker & "'"
                Case UCase(m_FieldTypeDesc(0))
                    Return "'" & FieldTypeEnum.workType & "'"
                Case UCase(m_FieldTypeDesc(2))
                    Return "'" & FieldTypeEnum.entity & "'"
                Case Else
                    Return ""
            End Select

        Catch ex As Exception
            NetLog.GlobalErrorsLog("MTInstructionLib.MTInstruction.GetTheFieldTypeID", ex, NetLog.ERROR_SEVERITY_TYPE.Failure, False)
            Return ""
        End Try

    End Function
    Private Function GetCriteriaVal(ByVal FieldDesc As String) As String

        Try
            Dim fieldTypeID As String = GetTheFieldTypeID(FieldDesc)
            ' The filter does not involve the instruction, so every instruction with a given
            ' criterion type shows the same value, taken from column 1 of the first matching
            ' fieldValuePair row. An unknown type leaves the filter as "fieldTypeID=", which fails
            ' to parse, and the error is logged with an empty value returned.
            Dim childR() As DataRow = m_InstructionDS.Tables("fieldValuePair").Select("fieldTypeID=" & fieldTypeID)
            Dim criteriaVal As String = ""
            If childR.Length > 0 Then
                criteriaVal = childR(0).Item(1)
            End If
            Return criteriaVal
        Catch ex As Exception
            NetLog.GlobalErrorsLog("MTInstructionLib.MTInstruction.getCriteriaVal", ex, NetLog.ERROR_SEVERITY_TYPE.Failure, False)
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Adds one row for the instruction, holding its weight, its criteria label and its text, with
    ''' NEW in front when recent and " Updated: (date)" plus vbCr after. The row is added last, so
    ''' if updatedDate or instructionDbradatro cannot be read, the error is logged and the
    ''' instruction is left out of the text.
    ''' </summary>
    Private Sub GetWeightedInstruction(ByVal instructionRow As DataRow, ByRef WeightedDt As DataTable, ByVal BitVal As Int16, ByVal criteriaStr As String)


        'assuming that we have one row per instrcution in the table
        Dim updatedDate As DateTime
        Dim newRow As DataRow = WeightedDt.NewRow
        Dim daysOld As Integer
        Try
            With newRow
                .Item("weight") = BitVal
                .Item("Criteria") = criteriaStr
                updatedDate = CDate(instructionRow("updatedDate"))
                ' Days truncates: 2 days 23 hours gives 2, which is new under the default NewDays
                ' of 3, and a future date gives a negative count that also counts as new.
                daysOld = (Now() - updatedDate).Days
                ' The same age test as below chooses the wider indent, so continuation lines of a
                ' NEW instruction are indented further.
                .Item("instruction") = FormatLongString(instructionRow("instructionDbradatro"), daysOld < m_NewDays)
                If daysOld < m_NewDays Then
                    .Item("instruction") = "       NEW ! " + .Item("instruction")
                    Me.HasNewInstructions = True
                End If
                .Item("instruction") += " Updated: (" & updatedDate.ToShortDateString & ")" & vbCr
                WeightedDt.Rows.Add(newRow)
            End With

        Catch ex As Exception
            NetLog.GlobalErrorsLog("MTInstructionLib.MTInstruction.GetWeightedInstruction", ex, NetLog.ERROR_SEVERITY_TYPE.Failure, False)

        End Try
    End Sub
    ''' <summary>
    ''' Gives the bit a criterion type adds to an instruction's weight, ignoring case: speaker 1,
    ''' workType 2, businessEntity 4, and 0 for anything else, so each set of distinct types has its
    ''' own sum from 1 to 7.
    ''' </summary>
    Private Function GetBitVal(ByVal FieldDesc As String) As Int16
        GetBitVal = 0
        Try
            Select Case UCase(FieldDesc)
                Case UCase(m_FieldTypeDesc(1))
                    Return 1
                Case UCase(m_FieldTypeDesc(0))
                    Return 2
                Case UCase(m_FieldTypeDesc(2))
                    Return 4
            End Select
        Catch ex As Exception
            NetLog.GlobalErrorsLog("MTInstructionLib.MTInstruction.getBitVal", ex, NetLog.ERROR_SEVERITY_TYPE.Failure, False)

        End Try
    End Function
    Public Property AppPath() As String
        Get
            Try
                Return m_AppPath
            Catch ex As Exception
                NetLog.GlobalErrorsLog("MTInstructionLib.MTInstruction.AppPath", ex, NetLog.ERROR_SEVERITY_TYPE.Failure, False)
                Return ""
            End Try
        End Get
        Set(value As String)
            Try
                ' A separator is always appended, so pass the folder without one: "C:\Data"
                ' becomes "C:\Data\", and DownloadsPath then gives "C:\Data\Downloads\".
                m_AppPath = value & "\"
            Catch ex As Exception
                NetLog.GlobalErrorsLog("MTInstructionLib.MTInstruction.AppPath", ex, NetLog.ERROR_SEVERITY_TYPE.Failure, False)

            End Try
        End Set
    End Property
    Public ReadOnly Property DownloadsPath() As String
        Get
            Try
                Return m_AppPath & "Downloads\"
            Catch ex As Exception
                NetLog.GlobalErrorsLog("MTInstructionLib.MTInstruction.DownloadsPath", ex, NetLog.ERROR_SEVERITY_TYPE.Failure, False)
                Return ""
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The fieldTypeID values GetTheFieldTypeID looks up in the fieldValuePair table;
    ''' businessEntity criteria use entity.
    ''' </summary>
    Public Enum FieldTypeEnum
        workType = 30
        speaker = 20
        entity = 70
    End Enum

End Class
