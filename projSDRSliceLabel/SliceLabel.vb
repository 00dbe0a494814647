''' <summary>
''' A panel showing the slice letter in a white 20 by 20 box at the left and the text in a 120-wide
''' box beside it. Both boxes are built once in the constructor, which falls back to gray and black
''' when no colors are given. The child labels copy the values, so changing Text or the colors later
''' does not update them.
''' </summary>
Public Class SliceLabel     '200120C
    Inherits Panel
    Property SliceLetter As Char = "?"c
    Overrides Property Text As String = "???"
    Overrides Property BackColor As Color = Color.Gray
    Overrides Property ForeColor As Color = Color.Black
    ''' <summary>
    ''' The initializer runs before the constructor body, so it yields "Slice?" until the
    ''' constructor overwrites the backing field _Name.
    ''' </summary>
    ReadOnly Property Name As String = "Slice" & SliceLetter
    Public Sub New(Optional ByVal ltr As Char = "?"c, Optional ByVal txt As String = "???", Optional ByVal bckclr As Color = Nothing, Optional ByVal txtclr As Color = Nothing)
        MyBase.New()
        SliceLetter = ltr
        _Name = "Slice" & SliceLetter
        Text = txt
        ' Passing Nothing for a Color gives Color.Empty, which is how the optional color arguments
        ' fall back to the defaults.
        If bckclr.IsEmpty Then
            BackColor = Color.Gray
        Else
            BackColor = bckclr
        End If
        If txtclr.IsEmpty Then
            ForeColor = Color.Black
        Else
            ForeColor = txtclr
        End If
        Dim lbl As New Label()
        lbl.Name = "lblLetter"
        lbl.AutoSize = False
        lbl.TextAlign = ContentAlignment.MiddleCenter
        lbl.Size = New Size(20, 20)
        lbl.Location = New Point(0, 0)
        lbl.Text = SliceLetter
        lbl.BackColor = Color.White
        lbl.ForeColor = Color.Black
        Me.Controls.Add(lbl)
        lbl = New Label()
        lbl.Name = "lblText"
        lbl.AutoSize = False
        lbl.TextAlign = ContentAlignment.MiddleCenter
        lbl.Size = New Size(120, 20)
        lbl.Location = New Point(20, 0)
        lbl.Text = Text
        lbl.BackColor = BackColor
        lbl.ForeColor = ForeColor
        Me.Controls.Add(lbl)

    End Sub
End Class
