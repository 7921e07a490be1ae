Imports MTInstructionLib

''' <summary>
''' Builds the instruction text of dictation UTTERANCEID from APPFOLDER\Downloads\local_ID.hd3.
''' </summary>
Module MTInstructionHost
    ''' <summary>
    ''' Both arguments must be present; a missing one throws IndexOutOfRangeException before
    ''' anything is built.
    ''' </summary>
    Sub Run(ByVal args() As String)
        Dim instruction As New MTInstruction()
        instruction.AppPath = args(0)
        ' CInt throws on an identifier that is not numeric.
        instruction.BuildInstructions(CInt(args(1)))
        ' Carriage returns become the platform newline so each line prints separately on the
        ' console.
        Console.WriteLine(instruction.Instruction.Replace(vbCr, Environment.NewLine))
        Console.WriteLine("HasInstructions: " & instruction.HasInstructions)
        Console.WriteLine("HasNewInstructions: " & instruction.HasNewInstructions)
    End Sub
End Module
