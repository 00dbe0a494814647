Public Class SliceChangedEventArgs
    Inherits EventArgs
    ''' <summary>
    ''' The slice's letter (A to H), its frequency in MHz, its mode as the radio names it, and
    ''' whether the slice is open.
    ''' </summary>
    Public Property Slice As String
    Public Property Frequency As Double
    Public Property Mode As String
    Public Property Active As Boolean
End Class
