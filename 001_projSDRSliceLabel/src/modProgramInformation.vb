Public Module modProgramInformation
    ''' <summary>
    ''' One module-level ProgramInformation, reachable from anywhere in this assembly.
    ''' </summary>
    Friend MyInfo As ProgramInformation

End Module
