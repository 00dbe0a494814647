''' <summary>
''' The label window: one SliceLabel for each slice A to H, labelled from SliceLabelData whenever
''' the radio reports a slice, with the right-click menu and, while anchoring is on, a timer that
''' keeps the window on SmartSDR's window.
''' </summary>
Public Class frmSliceLabels
    Inherits Form

    ''' <summary>
    ''' One label per slice index 0 to 7 (A to H). ShowSlice replaces the whole control on each
    ''' update.
    ''' </summary>
    Friend Slices(7) As SliceLabel
    ''' <summary>
    ''' The last state reported for each slice, or Nothing, so that every label can be rebuilt after
    ''' the labels are edited.
    ''' </summary>
    Private LastStates(7) As SliceChangedEventArgs

    Friend WithEvents mnuMain As New ContextMenuStrip
    Friend WithEvents mnuConnect As New ToolStripMenuItem("Connect")
    Friend WithEvents mnuEditLabels As New ToolStripMenuItem("Edit Labels...")
    Friend WithEvents mnuAlwaysOnTop As New ToolStripMenuItem("Always On Top")
    Friend WithEvents mnuAnchor As New ToolStripMenuItem("Anchor To SmartSDR")
    Friend WithEvents mnuAutoConnect As New ToolStripMenuItem("Auto Connect")
    Friend WithEvents mnuExit As New ToolStripMenuItem("Exit")
    Friend WithEvents tmrAnchor As New Timer With {.Interval = 250}

    <STAThread>
    Shared Sub Main()
        ' Created before the form, because Load builds the labels file path from
        ' MyInfo.DataFolder.
        MyInfo = New ProgramInformation
        Application.EnableVisualStyles()
        Application.Run(New frmSliceLabels)
    End Sub

    Public Sub New()
        Text = MyName
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        StartPosition = FormStartPosition.Manual
        ' 140 by 160 holds eight 20-pixel rows, matching the bounds ShowSlice gives each label.
        ClientSize = New Size(140, 160)
        mnuMain.Items.AddRange({mnuConnect, mnuEditLabels, New ToolStripSeparator, mnuAlwaysOnTop, mnuAnchor, mnuAutoConnect, New ToolStripSeparator, mnuExit})
        ContextMenuStrip = mnuMain
    End Sub

    Private Sub frmSliceLabels_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim strReturnMessage As String = ""
        ' Maps each ColumnIndices value to its name, which is then used to index the label table's
        ' columns.
        ColumnNames = New Dictionary(Of Integer, String)
        For Each column As ColumnIndices In [Enum].GetValues(GetType(ColumnIndices))
            ColumnNames(column) = column.ToString
        Next
        ' ModeGroups turns a radio mode into the table's mode group: USB and LSB become SSB, and
        ' SAM becomes AM. A mode missing from it never matches a row.
        For Each mode As String In {"CW", "DIGU", "DIGL", "RTTY", "AM", "FM"}
            ModeGroups(mode) = mode
        Next
        ModeGroups("USB") = "SSB"
        ModeGroups("LSB") = "SSB"
        ModeGroups("SAM") = "AM"
        ModeGroups("NFM") = "FM"
        ModeGroups("DFM") = "FM"
        SliceLabelsFileName = IO.Path.Combine(MyInfo.DataFolder, "SliceLabels.csv")
        ' A load failure is shown but start-up goes on, and the slices are still drawn.
        If Not LoadSliceLabelsData(SliceLabelsFileName, SliceLabelData, strReturnMessage) Then
            MsgBox("Error loading slice labels!" & vbNewLine & vbNewLine & "ERROR:  " & strReturnMessage, MsgBoxStyle.Exclamation, MyName)
        End If
        ' Until the radio reports, every slice shows as not active.
        For index As Integer = 0 To 7
            ShowSlice(index, Nothing)
        Next
        Location = DisplayPosition
        mnuAlwaysOnTop.Checked = AlwaysOnTop
        TopMost = AlwaysOnTop
        mnuAutoConnect.Checked = AutoConnect
        mnuAnchor.Checked = AnchorToSmartSDR
        tmrAnchor.Enabled = AnchorToSmartSDR
        ' The handlers are attached before Connect. Connect also captures this UI thread's
        ' context, so the handlers run on the UI thread.
        SSDR = New SSDRlib
        AddHandler SSDR.SliceChanged, AddressOf SSDR_SliceChanged
        AddHandler SSDR.FatalError, AddressOf SSDR_FatalError
        If AutoConnect Then SSDR.Connect()
    End Sub

    Private Sub frmSliceLabels_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        DisplayPosition = Location
        ' Bumping the generation stops the background connection from posting events into a
        ' closing form.
        SSDR.Disconnect()
    End Sub

    ''' <summary>
    ''' A closed or unreported slice shows "Not Active"; an open one the label of the table row
    ''' that holds its frequency and mode group, else SliceLabel's "???".
    ''' </summary>
    Private Sub ShowSlice(index As Integer, state As SliceChangedEventArgs)
        Dim info As New strucSliceLabel
        Dim lbl As SliceLabel
        info.Initialize(index)
        If state Is Nothing OrElse Not state.Active Then
            lbl = New SliceLabel(info.SliceLetter, info.Text, info.BackColor, info.ForeColor)
        Else
            Dim row As DataRow = FindLabelRow(state.Frequency, state.Mode)
            If row Is Nothing Then
                lbl = New SliceLabel(info.SliceLetter)
            Else
                lbl = New SliceLabel(info.SliceLetter, GetDBstring(row(ColumnNames(ColumnIndices.LabelText))), NamedColor(row(ColumnNames(ColumnIndices.BackgroundColor))), NamedColor(row(ColumnNames(ColumnIndices.TextColor))))
            End If
        End If
        ' Each label takes its row: slice C (index 2) sits at y = 40.
        lbl.SetBounds(0, index * 20, 140, 20)
        ' Children of the label get the main menu too, so right-clicking anywhere on a label opens
        ' it.
        For Each child As Control In lbl.Controls
            child.ContextMenuStrip = mnuMain
        Next
        ' Disposing the old label also removes it from the form's controls before the new one is
        ' added.
        If Slices(index) IsNot Nothing Then Slices(index).Dispose()
        Slices(index) = lbl
        LastStates(index) = state
        Controls.Add(lbl)
    End Sub

    Private Function FindLabelRow(mhz As Double, mode As String) As DataRow
        If Not ModeGroups.ContainsKey(mode) Then Return Nothing
        For Each row As DataRow In SliceLabelData.Rows
            ' The first row that is not deleted wins. Both limits are inclusive, so 14.074 in DIGU
            ' matches a DIGU row from 14.0 to 14.35.
            If row.RowState <> DataRowState.Deleted AndAlso GetDBdouble(row(ColumnNames(ColumnIndices.LowLimit))) <= mhz AndAlso mhz <= GetDBdouble(row(ColumnNames(ColumnIndices.HighLimit))) AndAlso GetDBstring(row(ColumnNames(ColumnIndices.Mode))) = ModeGroups(mode) Then Return row
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' An empty colour cell gives Color.Empty, which SliceLabel takes as its default colour.
    ''' </summary>
    Private Function NamedColor(value As Object) As Color
        If GetDBstring(value) = "" Then Return Color.Empty
        Return Color.FromName(value)
    End Function

    Private Sub SSDR_SliceChanged(sender As Object, e As SliceChangedEventArgs)
        ' The letter becomes an index: "C" gives 67 - 65 = 2. Letters beyond H or before A are
        ' ignored.
        Dim index As Integer = Asc(e.Slice) - Asc("A")
        If index >= 0 AndAlso index <= 7 Then ShowSlice(index, e)
    End Sub

    Private Sub SSDR_FatalError(sender As Object, e As FatalErrorEventArgs)
        ' After a connection failure every slice reverts to not active before the message is
        ' shown.
        For index As Integer = 0 To 7
            ShowSlice(index, Nothing)
        Next
        MsgBox(e.Message, MsgBoxStyle.Exclamation, MyName)
    End Sub

    Private Sub mnuConnect_Click(sender As Object, e As EventArgs) Handles mnuConnect.Click
        SSDR.Connect()
    End Sub

    Private Sub mnuEditLabels_Click(sender As Object, e As EventArgs) Handles mnuEditLabels.Click
        Using dlg As New dlgEditLabels
            ' The dialog gets a copy, so SliceLabelData changes only if the dialog writes it back.
            ' Afterwards every label is rebuilt from LastStates.
            dlg.LabelData = SliceLabelData.Copy
            dlg.StartPosition = FormStartPosition.Manual
            dlg.ShowDialog(Me)
        End Using
        For index As Integer = 0 To 7
            ShowSlice(index, LastStates(index))
        Next
    End Sub

    Private Sub mnuAlwaysOnTop_Click(sender As Object, e As EventArgs) Handles mnuAlwaysOnTop.Click
        ' The new value is the opposite of the current check mark, which is then set to match.
        AlwaysOnTop = Not mnuAlwaysOnTop.Checked
        mnuAlwaysOnTop.Checked = AlwaysOnTop
        TopMost = AlwaysOnTop
    End Sub

    Private Sub mnuAutoConnect_Click(sender As Object, e As EventArgs) Handles mnuAutoConnect.Click
        AutoConnect = Not mnuAutoConnect.Checked
        mnuAutoConnect.Checked = AutoConnect
    End Sub

    ''' <summary>
    ''' Turning anchoring on stores the window's present offset from SmartSDR's window.
    ''' </summary>
    Private Sub mnuAnchor_Click(sender As Object, e As EventArgs) Handles mnuAnchor.Click
        AnchorToSmartSDR = Not mnuAnchor.Checked
        mnuAnchor.Checked = AnchorToSmartSDR
        ' The offset is the window minus SmartSDR's reference corner. A corner at (800,100) and a
        ' window at (680,140) give (-120,40). If SmartSDR is not found, the old offset is kept.
        If AnchorToSmartSDR AndAlso FindSmartSDR() Then AnchorPosition = Location - CType(AnchorCorner(), Size)
        tmrAnchor.Enabled = AnchorToSmartSDR
        ' Shown again because the timer may have hidden the window.
        If Not AnchorToSmartSDR Then Show()
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As EventArgs) Handles mnuExit.Click
        Close()
    End Sub

    ''' <summary>
    ''' Keeps the window at AnchorPosition from SmartSDR's window and above it; hides it while
    ''' SmartSDR runs with no visible window.
    ''' </summary>
    Private Sub tmrAnchor_Tick(sender As Object, e As EventArgs) Handles tmrAnchor.Tick
        ' When SmartSDR is not running, the window stays visible where it is.
        If Not SmartSDRisRunning() Then
            Show()
        ElseIf Not FindSmartSDR() Then
            Hide()
        Else
            ' Inverse of the offset stored in mnuAnchor_Click: corner (800,100) plus (-120,40)
            ' puts the window at (680,140).
            Location = AnchorCorner() + CType(AnchorPosition, Size)
            Show()
            Dim zSmartSDR, zMe As Integer
            ' BringToFront runs only when both z-orders are found and SmartSDR's value is below
            ' this window's.
            If GetZorder(SSDRinfo.WindowHandle, zSmartSDR) AndAlso GetZorder(Text, zMe) AndAlso zSmartSDR < zMe Then BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Fills SSDRinfo from the first visible window whose title starts with "SmartSDR".
    ''' </summary>
    Private Function FindSmartSDR() As Boolean
        ' Reset first so a failed search leaves no stale handle or bounds.
        SSDRinfo.Initialize()
        If Not getWindowList() Then Return False
        For Each window As strucWindowInfo In VisibleWindows
            ' The prefix test is case-sensitive and takes the first match in VisibleWindows order.
            If window.Title.StartsWith("SmartSDR") Then
                SSDRinfo.WindowHandle = window.hWnd
                SSDRinfo.WindowTitle = window.Title
                GetWindowRect(window.hWnd, SSDRinfo.WindowBounds)
                SSDRinfo.IsMinimized = IsIconic(window.hWnd)
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The corner of SmartSDR's window that AnchorReference names: T or B, L or R.
    ''' </summary>
    Private Function AnchorCorner() As Point
        Dim reference As String = AnchorReference
        With SSDRinfo.WindowBounds
            ' Any reference without R uses the left edge and any without B the top, so the default
            ' "TL" gives the top-left corner and "BR" gives (Right, Bottom).
            Return New Point(If(reference.Contains("R"), .Right, .Left), If(reference.Contains("B"), .Bottom, .Top))
        End With
    End Function

End Class
