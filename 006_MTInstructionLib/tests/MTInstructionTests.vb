Imports System.IO

Public Class MTInstructionTests

    ''' <summary>
    ''' Runs once before the first test here. It points APPDATA and NetLog's log folder at a
    ''' temporary folder made for this run.
    ''' </summary>
    Shared Sub New()
        Dim root As String = Path.Combine(Path.GetTempPath(), "mtinstruction-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(root)
        Environment.SetEnvironmentVariable("APPDATA", root)
        DotNetTraceLibrary.NetLog.Init(root, "tests")
    End Sub

    ''' <summary>
    ''' Recent is one day old and Old is thirty days old, in the yyyy-MM-dd form of updatedDate.
    ''' Only Recent counts as new.
    ''' </summary>
    Private Shared ReadOnly Recent As String = Date.Today.AddDays(-1).ToString("yyyy-MM-dd")
    Private Shared ReadOnly Old As String = Date.Today.AddDays(-30).ToString("yyyy-MM-dd")

    ''' <summary>Instruction 1 is for a work type, 2 (new, two lines) for a speaker, 3 for a
    ''' speaker and a business entity.</summary>
    Private Shared Function Dictation() As String
        ' As the expected headings show, field type 20 supplies the speaker value, 30 the workType
        ' value and 70 the businessEntity value. Instruction 2's line break is written as
        ' &#13;&#10;.
        Return "<InfoResponse>" &
            "<mtInstructionRow><instructionID>1</instructionID><instructionDbradatro>Spell out units.</instructionDbradatro><updatedDate>" & Old & "</updatedDate></mtInstructionRow>" &
            "<mtInstructionRow><instructionID>2</instructionID><instructionDbradatro>Use the long form.&#13;&#10;Never abbreviate.</instructionDbradatro><updatedDate>" & Recent & "</updatedDate></mtInstructionRow>" &
            "<mtInstructionRow><instructionID>3</instructionID><instructionDbradatro>Header first.</instructionDbradatro><updatedDate>" & Old & "</updatedDate></mtInstructionRow>" &
            "<criteriaRow><instructionID>1</instructionID><criteria>workType</criteria></criteriaRow>" &
            "<criteriaRow><instructionID>2</instructionID><criteria>speaker</criteria></criteriaRow>" &
            "<criteriaRow><instructionID>3</instructionID><criteria>speaker</criteria></criteriaRow>" &
            "<criteriaRow><instructionID>3</instructionID><criteria>businessEntity</criteria></criteriaRow>" &
            "<fieldValuePair><fieldTypeID>20</fieldTypeID><value>Dr. Smith</value></fieldValuePair>" &
            "<fieldValuePair><fieldTypeID>30</fieldTypeID><value>Discharge</value></fieldValuePair>" &
            "<fieldValuePair><fieldTypeID>70</fieldTypeID><value>General</value></fieldValuePair>" &
            "</InfoResponse>"
    End Function

    ''' <summary>
    ''' Each instruction gets its own temporary AppPath with a Downloads folder, and the file is
    ''' local_&lt;utteranceId&gt;.hd3 there. Passing Nothing writes no file.
    ''' </summary>
    Private Shared Function NewInstruction(ByVal utteranceId As Integer, ByVal content As String) As MTInstruction
        Dim dir As String = Path.Combine(Path.GetTempPath(), "mtinstruction-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "Downloads"))
        Dim instruction As New MTInstruction()
        instruction.AppPath = dir
        If content IsNot Nothing Then File.WriteAllText(instruction.DownloadsPath & "local_" & utteranceId & ".hd3", content)
        Return instruction
    End Function

    ''' <summary>
    ''' Builds the suffix that ends each instruction, using the current culture's short date, so the
    ''' Old day gives " Updated: (&lt;short date of Old&gt;)".
    ''' </summary>
    Private Shared Function Updated(ByVal day As String) As String
        Return " Updated: (" & CDate(day).ToShortDateString() & ")"
    End Function

    <Fact>
    Public Sub BuildInstructionsGroupsTheInstructionsByWeight()
        Dim instruction As MTInstruction = NewInstruction(42, Dictation())
        Assert.EndsWith("\", instruction.AppPath)
        Assert.Equal(instruction.AppPath & "Downloads\", instruction.DownloadsPath)
        instruction.BuildInstructions(42)
        Assert.True(instruction.HasInstructions)
        Assert.True(instruction.HasNewInstructions)
        ' Lines are separated by a carriage return alone, so the split yields a trailing empty
        ' entry.
        Dim lines() As String = instruction.Instruction.Split(ControlChars.Cr)
        ' Expected order: the speaker group, then workType, then the two-criteria group, with each
        ' group ending in an empty line. The new instruction's second line is indented 24 spaces,
        ' and only its last line carries the Updated suffix.
        Assert.Equal({
            "* Instructions for speaker : Dr. Smith ",
            vbTab & "1.        NEW ! Use the long form.",
            New String(" "c, 24) & "Never abbreviate." & Updated(Recent),
            "",
            "* Instructions for workType : Discharge ",
            vbTab & "1. Spell out units." & Updated(Old),
            "",
            "* Instructions for speaker : Dr. Smith businessEntity : General ",
            vbTab & "1. Header first." & Updated(Old),
            "",
            ""}, lines)
    End Sub

    <Fact>
    Public Sub ABuildOnTheSameInstanceUsesOnlyItsOwnFile()
        Dim instruction As MTInstruction = NewInstruction(42, Dictation())
        instruction.BuildInstructions(42)
        Dim first As String = instruction.Instruction
        File.WriteAllText(instruction.DownloadsPath & "local_43.hd3", "<InfoResponse><mtInstructionRow><instructionID>9</instructionID><instructionDbradatro>Only this.</instructionDbradatro><updatedDate>" & Old & "</updatedDate></mtInstructionRow>" &
                          "<criteriaRow><instructionID>9</instructionID><criteria>workType</criteria></criteriaRow><fieldValuePair><fieldTypeID>30</fieldTypeID><value>Clinic</value></fieldValuePair></InfoResponse>")
        ' Only local_43.hd3 is read for this build. Instruction text from the 42 file appears only
        ' through what the first build left in the property.
        instruction.BuildInstructions(43)
        ' The text is appended to what the property held.
        Assert.Equal(first & "* Instructions for workType : Clinic " & vbCr & vbTab & "1. Only this." & Updated(Old) & vbCr & vbCr, instruction.Instruction)
        ' This reflects only the latest build, whose single instruction is Old.
        Assert.False(instruction.HasNewInstructions)
    End Sub

    <Fact>
    Public Sub AnInstructionWithoutCriteriaIsListedFirst()
        ' Instruction 2 has no criteria row, so its group has an empty heading and is listed
        ' before the workType group.
        Dim instruction As MTInstruction = NewInstruction(5, "<InfoResponse>" &
            "<mtInstructionRow><instructionID>1</instructionID><instructionDbradatro>Spell out units.</instructionDbradatro><updatedDate>" & Old & "</updatedDate></mtInstructionRow>" &
            "<mtInstructionRow><instructionID>2</instructionID><instructionDbradatro>Always.</instructionDbradatro><updatedDate>" & Old & "</updatedDate></mtInstructionRow>" &
            "<criteriaRow><instructionID>1</instructionID><criteria>workType</criteria></criteriaRow>" &
            "<fieldValuePair><fieldTypeID>30</fieldTypeID><value>Discharge</value></fieldValuePair></InfoResponse>")
        instruction.BuildInstructions(5)
        Assert.True(instruction.HasInstructions)
        Assert.Equal("* Instructions for " & vbCr & vbTab & "1. Always." & Updated(Old) & vbCr & vbCr &
                     "* Instructions for workType : Discharge " & vbCr & vbTab & "1. Spell out units." & Updated(Old) & vbCr & vbCr, instruction.Instruction)
    End Sub

    <Fact>
    Public Sub OnlyRecentInstructionsAreNew()
        ' Replacing Recent with Old ages instruction 2, so no instruction passes the cut-off for
        ' new.
        Dim instruction As MTInstruction = NewInstruction(7, Dictation().Replace(Recent, Old))
        instruction.BuildInstructions(7)
        Assert.True(instruction.HasInstructions)
        Assert.False(instruction.HasNewInstructions)
        Assert.DoesNotContain("NEW !", instruction.Instruction)
    End Sub

    <Fact>
    Public Sub AFileWithoutInstructionsOrNoFileGivesNoInstructions()
        Dim instruction As MTInstruction = NewInstruction(7, "<InfoResponse><fieldValuePair><fieldTypeID>20</fieldTypeID><value>x</value></fieldValuePair></InfoResponse>")
        ' Set beforehand to show what a build changes: a file without instruction rows clears it,
        ' while a missing file leaves it as it was.
        instruction.HasInstructions = True
        instruction.BuildInstructions(7)
        Assert.False(instruction.HasInstructions)
        Assert.Equal("", instruction.Instruction)

        Dim missing As MTInstruction = NewInstruction(8, Nothing)
        missing.HasInstructions = True
        missing.BuildInstructions(8)
        Assert.True(missing.HasInstructions)
        Assert.Equal("", missing.Instruction)
    End Sub

    <Fact>
    Public Sub ReBuildInstructionsReplacesTheInstructionsOfTheCachedFile()
        Dim instruction As MTInstruction = NewInstruction(42, Dictation())
        instruction.BuildInstructions(42)
        ' The new instruction and criteria rows replace those in local_42.hd3, and its three field
        ' value pairs stay, as the read-back shows.
        instruction.ReBuildInstructions(42, "<InfoResponse><mtInstructionRow><instructionID>9</instructionID><instructionDbradatro>Only this.</instructionDbradatro><updatedDate>" & Old & "</updatedDate></mtInstructionRow>" &
                                            "<criteriaRow><instructionID>9</instructionID><criteria>workType</criteria></criteriaRow></InfoResponse>")
        Dim saved As New DataSet()
        saved.ReadXml(instruction.DownloadsPath & "local_42.hd3")
        Assert.Equal({"9"}, saved.Tables("mtInstructionRow").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("instructionID"))).ToArray())
        Assert.Single(saved.Tables("criteriaRow").Rows)
        Assert.Equal(3, saved.Tables("fieldValuePair").Rows.Count)

        Dim rebuilt As MTInstruction = NewInstruction(1, Nothing)
        ' Given without its trailing backslash, AppPath gets one back, so DownloadsPath still
        ' points at the same folder.
        rebuilt.AppPath = instruction.AppPath.TrimEnd("\"c)
        rebuilt.BuildInstructions(42)
        ' The rebuilt instruction 9 is grouped under the kept workType value Discharge.
        Assert.Equal("* Instructions for workType : Discharge " & vbCr & vbTab & "1. Only this." & Updated(Old) & vbCr & vbCr, rebuilt.Instruction)
    End Sub

    <Fact>
    Public Sub ABlankOrMalformedStringLeavesTheFileUntouched()
        Dim instruction As MTInstruction = NewInstruction(42, Dictation())
        Dim file As String = instruction.DownloadsPath & "local_42.hd3"
        instruction.ReBuildInstructions(42, "   ")
        instruction.ReBuildInstructions(42, "<InfoResponse><mtInstructionRow>")
        ' Whitespace and unclosed XML are both refused, and the file text is unchanged character
        ' for character.
        Assert.Equal(Dictation(), IO.File.ReadAllText(file))
    End Sub
End Class
