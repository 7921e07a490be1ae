''' <summary>
''' What the editor host does with each part, one module a part, picked by the first argument.
''' </summary>
Module Program
    Function Main(ByVal args() As String) As Integer
        ' Dropping the part name lets each module read its own arguments from index zero;
        ' "HostExamples FootPedal COM3" passes {"COM3"}.
        Dim rest() As String = args.Skip(1).ToArray()
        ' Lowercasing makes the part name case-insensitive, and no arguments at all gives "",
        ' which falls to the usage text.
        Select Case If(args.Length > 0, args(0).ToLowerInvariant(), "")
            Case "selrenix"
                SelreNixHost.Run(rest)
            Case "footpedal"
                FootPedalHost.Run(rest)
            Case "mtinstruction"
                MTInstructionHost.Run(rest)
            Case "ownerlist"
                OwnerListHost.Run(rest)
            Case "qareview"
                QAReviewHost.Run(rest)
            Case "qagrid"
                QAGridHost.Run(rest)
            Case "mtreview"
                MTReviewHost.Run(rest)
            Case Else
                Console.Error.WriteLine("usage: HostExamples selrenix FOLDER REALM INSTITUTION URL" & vbLf &
                                        "       HostExamples footpedal USB|COM1..COM6" & vbLf &
                                        "       HostExamples mtinstruction APPFOLDER UTTERANCEID" & vbLf &
                                        "       HostExamples ownerlist OWNERSFILE" & vbLf &
                                        "       HostExamples qareview CRITERIAFILE LISTSFILE [TRANSCRIPTIONISTLOGIN]" & vbLf &
                                        "       HostExamples qagrid CRITERIAFILE GRADESFILE [DESCRIPTION...]" & vbLf &
                                        "       HostExamples mtreview CRITERIAFILE REVIEWFILE CODE ORIGINAL CORRECTED [COMMENT]")
                ' Exit code 2 tells a script that no part ran.
                Return 2
        End Select
        ' Zero is returned only when Run returns normally, because exceptions from a module are
        ' not caught here.
        Return 0
    End Function
End Module
