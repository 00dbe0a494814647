''' <summary>
''' The program's name and trademark from its assembly information, and its per-user data folder
''' (application data\trademark\name), which is created when missing.
''' </summary>
Public Class ProgramInformation
    Friend ReadOnly Property Name As String
    Friend ReadOnly Property Trademark As String
    Friend ReadOnly Property DataFolder As String

    Public Sub New()
        Dim info As New ApplicationServices.AssemblyInfo(GetType(ProgramInformation).Assembly)
        Name = info.Title
        Trademark = info.Trademark
        DataFolder = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Trademark, Name)
        IO.Directory.CreateDirectory(DataFolder)
    End Sub
End Class
