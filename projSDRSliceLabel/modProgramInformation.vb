''' <summary>
''' Gives the program's name and trademark text, both read from the shared MyInfo object, which must
''' be set before either property is read.
''' </summary>
Public Module modProgramInformation
    Friend MyInfo As ProgramInformation

    Friend ReadOnly Property MyName As String
        Get
            Return MyInfo.Name
        End Get
    End Property

    Friend ReadOnly Property MyTrademark As String
        Get
            Return MyInfo.Trademark
        End Get
    End Property

End Module
