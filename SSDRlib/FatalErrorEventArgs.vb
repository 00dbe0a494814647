''' <summary>
''' Event arguments holding a single settable string, Message, with nothing added beyond EventArgs.
''' </summary>
Public Class FatalErrorEventArgs
    Inherits EventArgs
    Public Property Message As String
End Class
