' A dialog for editing a table of slice labels in a grid, bound through a BindingSource to the
' DataTable the caller places in LabelData before showing it. Clicking a colour cell opens a
' colour picker; the chosen name is stored in the cell and previewed on the label text cell. Save
' writes the table to the labels file and makes it the shared SliceLabelData. Restore deletes that
' file and reloads the defaults. The form is dragged by its title label, and its last position is
' kept in EditPosition between openings.
Imports System.ComponentModel

Public Class dlgEditLabels

    ''' <summary>
    ''' Must be set before the form loads, since Load binds it. Save and Restore make it the same
    ''' table object as SliceLabelData.
    ''' </summary>
    Friend Property LabelData As DataTable

    ''' <summary>
    ''' Sits between LabelData and the grid, so Delete can remove rows through the bound item rather
    ''' than through grid indices.
    ''' </summary>
    Private bsLabelData As New BindingSource
    ''' <summary>
    ''' Set only by a left-button press over lblTitle, and cleared on any button release.
    ''' </summary>
    Private m_Dragging As Boolean
    ''' <summary>
    ''' The pointer position at the press, relative to the control that raised it. Each move is
    ''' measured from this point.
    ''' </summary>
    Private m_DragStart As Point

    Private Sub dlgEditLabels_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Stores the position so the next Load can reopen the dialog in the same place.
        EditPosition = Me.Location
    End Sub

    Private Sub dlgEditLabels_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        bsLabelData.DataSource = LabelData                          'Bind the binding source
        gridSliceLabels.DataSource = bsLabelData                        'Bind the datagridview

        ' Rows are shown in ascending LowLimit order each time the grid is rebound.
        gridSliceLabels.Sort(gridSliceLabels.Columns(ColumnIndices.LowLimit), System.ComponentModel.ListSortDirection.Ascending)

        ' Colours are applied only after binding, because they are read from the grid cells.
        UpdateLabelColors()

        Me.Location = EditPosition                                  'Set current position to last used

    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        If MsgBox("Deleted selected label?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "CONFIRM DLETE") = MsgBoxResult.Yes Then
            ' Whole selected rows only, not the blank new row. Nothing reaches the file until Save.
            For Each row As DataGridViewRow In gridSliceLabels.SelectedRows
                If Not row.IsNewRow Then bsLabelData.Remove(row.DataBoundItem)
            Next
        End If
    End Sub

    Private Sub btnDiscard_Click(sender As Object, e As EventArgs) Handles btnDiscard.Click
        ' Reports Cancel and writes nothing to the labels file.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnRestore_Click(sender As Object, e As EventArgs) Handles btnRestore.Click

        Try
            ' LoadSliceLabelsData fills this in. When the load returns False, it becomes the
            ' exception text.
            Dim strReturnMessage As String = ""
            Dim strMessage As String = "Are you certain that you want to reset all labels to the default values?" & vbNewLine & vbNewLine & _
                            "This action cannot be undone."

            If Not (MsgBox(strMessage, MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo _
                           , "CONFIRM RESET TO DEFAULTS") = MsgBoxResult.Yes) Then

                ' On No, neither the file nor the grid is touched.
                Return ' If the user decides to leave, bail out...

            End If

            'First delete current slice label file
            If IO.File.Exists(SliceLabelsFileName) Then
                IO.File.Delete(SliceLabelsFileName)
            End If

            'Now reload slice labels file -- that will force program to reinstall the default labels
            If Not modSDRSliceLabel.LoadSliceLabelsData(SliceLabelsFileName, SliceLabelData, strReturnMessage) Then
                ' The catch below shows this in a message box, and the dialog stays open.
                Throw New ApplicationException(strReturnMessage)
            End If

            'Set datasource for binding
            LabelData = SliceLabelData

            'Bind the binding source
            bsLabelData.DataSource = LabelData
            ' The grid and BindingSource are bound again because LabelData now refers to the
            ' reloaded table, not the one bound at Load.
            gridSliceLabels.DataSource = bsLabelData                        'Bind the datagridview

            gridSliceLabels.Sort(gridSliceLabels.Columns(ColumnIndices.LowLimit), System.ComponentModel.ListSortDirection.Ascending)

            UpdateLabelColors()

        Catch ex As Exception
            MsgBox("Error restoring default labels!" & vbNewLine & vbNewLine & _
                            "ERROR:  " & ex.ToString, MsgBoxStyle.Exclamation, "LABEL RESTORE ERROR")
        End Try

    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Try
            Dim strReturnMessage As String = ""

            ' Changes are accepted before the file is written.
            LabelData.AcceptChanges()       ' Accept the changes so there is no prompt to save on exit

            ' Both names now refer to the same DataTable object, so the rest of the program sees
            ' the edited rows.
            SliceLabelData = LabelData      ' Make the current data

            If Not DataTableToCSV(SliceLabelsFileName, SliceLabelData, strReturnMessage) Then
                Throw New ApplicationException("Error saving slice label data!" & vbNewLine & vbNewLine & _
                           "ERROR:  " & strReturnMessage)
            Else
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If

        Catch e1 As Exception
            LogException(e1, True)
            ' A failed write is logged and reported as Abort instead of OK. The form closes either
            ' way.
            Me.DialogResult = Windows.Forms.DialogResult.Abort
        End Try

        Me.Close()

    End Sub

    Private Sub gridSliceLabels_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles gridSliceLabels.CellClick

        Dim clrPicker As New ColorPicker

        ' TopMost is turned off while the picker is open so the picker can show above this form.
        ' It is set back at the end.
        Me.TopMost = False

        ' A row or column index of -1 means a header was clicked, so no picker opens.
        If e.RowIndex > -1 Then
            If e.ColumnIndex > -1 Then
                ' The grid's columns stand in the designer in ColumnIndices order. Reordering
                ' them breaks this.
                Select Case e.ColumnIndex
                    Case ColumnIndices.TextColor
                        If IsDBNull(Me.gridSliceLabels.Rows(e.RowIndex).Cells(ColumnIndices.TextColor).Value) OrElse IsNothing(Me.gridSliceLabels.Rows(e.RowIndex).Cells(ColumnIndices.TextColor).Value) Then
                            ' An empty text colour cell opens the picker at black. An empty
                            ' background cell opens it at white.
                            clrPicker.SelectedColor = Color.Black
                        Else
                            clrPicker.SelectedColor = Color.FromName(Me.gridSliceLabels.Rows(e.RowIndex).Cells(ColumnIndices.TextColor).Value)
                        End If
                        clrPicker.ShowDialog()
                        If clrPicker.DialogResult = Windows.Forms.DialogResult.OK Then
                            ' Writing the cell value updates the bound row in LabelData. The style
                            ' line after it previews the colour at once.
                            Me.gridSliceLabels.Rows(e.RowIndex).Cells(ColumnIndices.TextColor).Value = ShortColorName(clrPicker.SelectedColor)
                            Me.gridSliceLabels.Rows(e.RowIndex).Cells(ColumnIndices.LabelText).Style.ForeColor = clrPicker.SelectedColor
                        End If
                    Case ColumnIndices.BackgroundColor
                        If IsDBNull(Me.gridSliceLabels.Rows(e.RowIndex).Cells(ColumnIndices.BackgroundColor).Value) OrElse IsNothing(Me.gridSliceLabels.Rows(e.RowIndex).Cells(ColumnIndices.BackgroundColor).Value) Then
                            clrPicker.SelectedColor = Color.White
                        Else
                            clrPicker.SelectedColor = Color.FromName(Me.gridSliceLabels.Rows(e.RowIndex).Cells(ColumnIndices.BackgroundColor).Value)
                        End If
                        clrPicker.ShowDialog()
                        If clrPicker.DialogResult = Windows.Forms.DialogResult.OK Then
                            Me.gridSliceLabels.Rows(e.RowIndex).Cells(ColumnIndices.BackgroundColor).Value = ShortColorName(clrPicker.SelectedColor)
                            Me.gridSliceLabels.Rows(e.RowIndex).Cells(ColumnIndices.LabelText).Style.BackColor = clrPicker.SelectedColor
                        End If
                End Select
                ' Runs after a click on any grid cell, not only a colour cell.
                Call UpdateLabelColors()
            End If
        End If

        clrPicker.Dispose()

        Me.TopMost = True

    End Sub

    Private Sub gridSliceLabels_SelectionChanged(sender As Object, e As EventArgs) Handles gridSliceLabels.SelectionChanged
        ' Delete is offered only while whole rows are selected.
        If gridSliceLabels.SelectedRows.Count > 0 Then
            btnDelete.Visible = True
        Else
            btnDelete.Visible = False
        End If
    End Sub

    Private Sub MouseDownEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown, lblTitle.MouseDown

        ' A press on the form body away from the title label does not start a drag.
        If (MouseIsOverControl(lblTitle)) And (e.Button = Windows.Forms.MouseButtons.Left) Then
            Me.Capture = True
            m_DragStart = e.Location
            m_Dragging = True
        End If

    End Sub

    Private Sub MouseMoveEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove, lblTitle.MouseMove

        If m_Dragging Then
            ' The form moves by the pointer's offset from the grab point. For example, a grab at
            ' (10,5) and a move to (14,7) shift the form by (4,2), which puts the pointer back at
            ' (10,5) relative to the moved form.
            Me.Location += New Size(e.Location.X - m_DragStart.X, e.Location.Y - m_DragStart.Y)
            ' Lets the form repaint at each step of the drag.
            Application.DoEvents()
        End If

    End Sub

    Private Sub MouseUpEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp, lblTitle.MouseUp

        If e.Button = Windows.Forms.MouseButtons.Left Then
            Me.Capture = False
        End If
        m_Dragging = False

    End Sub

    Private Function MouseIsOverControl(ByVal ctrl As Control) As Boolean

        ' MousePosition is in screen coordinates. It is converted to the control's client
        ' coordinates before the bounds test.
        Return ctrl.ClientRectangle.Contains(ctrl.PointToClient(MousePosition))

    End Function

    Private Function ShortColorName(ByVal clr As Color) As String

        Dim strTemp As String

        ' For a named colour, Color.ToString gives text such as "Color [Red]".
        strTemp = clr.ToString

        strTemp = Replace(strTemp, "Color", "")
        strTemp = Replace(strTemp, "[", "")
        strTemp = Replace(strTemp, "]", "")

        ' Removing "Color" and the brackets and then trimming turns "Color [Red]" into "Red".
        ' Color.FromName reads that name back when cells are recoloured.
        Return Trim(strTemp)

    End Function

    ''' <summary>
    ''' The colour names in the TextColor and BackgroundColor cells are applied to the LabelText
    ''' cell. An empty colour cell leaves that style unchanged.
    ''' </summary>
    Private Sub UpdateLabelColors()

        ' Loops over every grid row, including the new-row line when it is shown.
        For rowidx As Integer = 0 To Me.gridSliceLabels.Rows.Count - 1

            ' A row is skipped entirely when either colour cell holds Nothing, even if the other
            ' cell has a value.
            If Not IsNothing(Me.gridSliceLabels.Rows(rowidx).Cells(ColumnIndices.TextColor).Value) And Not IsNothing(Me.gridSliceLabels.Rows(rowidx).Cells(ColumnIndices.BackgroundColor).Value) Then

                If Not IsDBNull(Me.gridSliceLabels.Rows(rowidx).Cells(ColumnIndices.TextColor).Value) Then
                    Me.gridSliceLabels.Rows(rowidx).Cells(ColumnIndices.LabelText).Style.ForeColor = Color.FromName(Me.gridSliceLabels.Rows(rowidx).Cells(ColumnIndices.TextColor).Value)
                End If

                If Not IsDBNull(Me.gridSliceLabels.Rows(rowidx).Cells(ColumnIndices.BackgroundColor).Value) Then
                    Me.gridSliceLabels.Rows(rowidx).Cells(ColumnIndices.LabelText).Style.BackColor = Color.FromName(Me.gridSliceLabels.Rows(rowidx).Cells(ColumnIndices.BackgroundColor).Value)
                End If

            End If

        Next

    End Sub

End Class
