''' <summary>
''' Event arguments pairing two settable strings, Slice and Band, both stored as plain text.
''' </summary>
Public Class TransmitSliceBandChangedEventArgs
    Inherits EventArgs
    Public Property Slice As String
    Public Property Band As String
End Class
