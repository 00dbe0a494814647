''' <summary>
''' Lists the named colours (system colours left out) with a swatch each. SelectedColor is
''' preselected when the dialog opens; OK stores the chosen colour there and closes with
''' DialogResult.OK.
''' </summary>
Public Class ColorPicker
    Inherits Form

    ''' <summary>
    ''' The caller sets this before ShowDialog to preselect a colour and reads it after
    ''' DialogResult.OK. Cancel leaves it unchanged.
    ''' </summary>
    Friend Property SelectedColor As Color = Color.Black

    Friend WithEvents lstColors As New ListBox
    Friend WithEvents btnOK As New Button
    Private btnCancel As New Button

    Public Sub New()
        Text = "Select Color"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        TopMost = True
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(220, 340)
        lstColors.SetBounds(10, 10, 200, 280)
        ' Owner drawing lets DrawItem paint a swatch beside each name.
        lstColors.DrawMode = DrawMode.OwnerDrawFixed
        For Each kc As KnownColor In [Enum].GetValues(GetType(KnownColor))
            ' Items are KnownColor names stored as strings. Color.FromName turns a name back into
            ' the colour both when drawing and when OK is pressed.
            If Not Color.FromKnownColor(kc).IsSystemColor Then lstColors.Items.Add(kc.ToString)
        Next
        btnOK.SetBounds(10, 300, 95, 30)
        btnOK.Text = "OK"
        btnCancel.SetBounds(115, 300, 95, 30)
        btnCancel.Text = "Cancel"
        ' Only Cancel closes by itself. OK has no DialogResult, so btnOK_Click decides whether the
        ' dialog closes.
        btnCancel.DialogResult = DialogResult.Cancel
        AcceptButton = btnOK
        CancelButton = btnCancel
        Controls.AddRange({lstColors, btnOK, btnCancel})
    End Sub

    Private Sub ColorPicker_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A colour whose Name is not one of the listed names matches no item, and the list opens
        ' with nothing selected.
        lstColors.SelectedItem = SelectedColor.Name
    End Sub

    Private Sub lstColors_DrawItem(sender As Object, e As DrawItemEventArgs) Handles lstColors.DrawItem
        ' The index is -1 when the list draws with no item to paint.
        If e.Index < 0 Then Return
        e.DrawBackground()
        Using swatch As New SolidBrush(Color.FromName(lstColors.Items(e.Index)))
            e.Graphics.FillRectangle(swatch, e.Bounds.Left + 2, e.Bounds.Top + 2, 30, e.Bounds.Height - 4)
        End Using
        TextRenderer.DrawText(e.Graphics, lstColors.Items(e.Index), e.Font, New Point(e.Bounds.Left + 36, e.Bounds.Top), e.ForeColor)
    End Sub

    ''' <summary>
    ''' A double click on the list also accepts. With nothing selected, both return and the dialog
    ''' stays open.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click, lstColors.DoubleClick
        If lstColors.SelectedItem Is Nothing Then Return
        SelectedColor = Color.FromName(lstColors.SelectedItem)
        DialogResult = DialogResult.OK
    End Sub

End Class
