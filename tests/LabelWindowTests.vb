''' <summary>
''' Exercises the slice label window end to end: each test calls FreshStart, opens the window, then
''' drives it by feeding radio status lines to SSDR.ParseLine or by clicking its menu items, and
''' checks the slice labels, their colors, the saved label file and the window position. Modal
''' dialogs are driven by WinForms timers started before the click that opens them. Each timer polls
''' Application.OpenForms, acts on the dialog it finds and stops itself. The assertions after a
''' click depend on that click returning only once its dialog has closed. The network tests install
''' a WindowsFormsSynchronizationContext and poll with WaitFor, because their results arrive later
''' than the call that causes them.
''' </summary>
Public Class LabelWindowTests

    <Fact>
    Sub StartOpensAtSavedPositionWithEightInactiveSlicesAndSeedsLabels()
        FreshStart()
        ' The position is set before opening, and the assertion below expects the window to open
        ' there.
        DisplayPosition = New Point(30, 40)
        Dim frm As frmSliceLabels = OpenLabelWindow()
        Assert.Equal("ABCDEFGH", String.Concat(frm.Slices.Select(Function(s) s.SliceLetter)))
        Assert.All(frm.Slices, Sub(s) Assert.Equal("Not Active", s.Text))
        Assert.Equal(New Point(30, 40), frm.Location)
        ' The label file's text must equal the DefaultLabels resource, so opening the window from
        ' a fresh start writes the defaults to it.
        Assert.Equal(Global.projSDRSliceLabel.My.Resources.DefaultLabels, IO.File.ReadAllText(SliceLabelsFileName))
        frm.Close()
    End Sub

    <Fact>
    Sub SliceShowsTheLabelOfTheRowHoldingItsFrequencyAndModeGroup()
        FreshStart()
        Dim frm As frmSliceLabels = OpenLabelWindow()
        SSDR.ParseLine("S1|slice 0 in_use=1 RF_frequency=14.074 mode=DIGU index_letter=A")
        SSDR.ParseLine("S1|slice 1 in_use=1 RF_frequency=7.2 mode=LSB index_letter=B")
        ' 13.5 USB matches no row, so it shows "???".
        SSDR.ParseLine("S1|slice 2 in_use=1 RF_frequency=13.5 mode=USB index_letter=C")
        ' 7.2 DIGL also shows "???". The frequency is the same as slice B's, but the row that
        ' matched LSB does not cover this mode group.
        SSDR.ParseLine("S1|slice 3 in_use=1 RF_frequency=7.2 mode=DIGL index_letter=D")
        SSDR.ParseLine("S1|slice 4 in_use=1 RF_frequency=7.01 mode=CW index_letter=E")
        ' An in_use=0 line for an active slice returns it to "Not Active".
        SSDR.ParseLine("S1|slice 4 in_use=0")
        Assert.Equal({"20m Digital", "40m Phone", "???", "???", "Not Active"}, frm.Slices.Take(5).Select(Function(s) s.Text))
        ' A matched slice takes its row's colors, and an unmatched one turns gray.
        Assert.Equal(Color.LightGreen, frm.Slices(0).BackColor)
        Assert.Equal(Color.Black, frm.Slices(0).ForeColor)
        Assert.Equal(Color.Gray, frm.Slices(2).BackColor)
        frm.Close()
    End Sub

    <Fact>
    Sub ConnectToAnsweringRadioLabelsItsSlices()
        FreshStart()
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
        ' Port 0 lets the OS choose a free port. The test plays the radio on that port.
        Dim radio As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        radio.Start()
        Dim frm As frmSliceLabels = OpenLabelWindow()
        frm.mnuConnect.PerformClick()
        Dim accepted As Threading.Tasks.Task(Of Net.Sockets.TcpClient) = radio.AcceptTcpClientAsync
        Using udp As New Net.Sockets.UdpClient
            Dim announce As Byte() = Text.Encoding.ASCII.GetBytes("model=test ip=127.0.0.1 port=" & CType(radio.LocalEndpoint, Net.IPEndPoint).Port)
            ' The announcement is resent every 200 ms until the window connects, because the first
            ' datagrams may arrive before it is listening on UDP 4992.
            Do Until accepted.Wait(200)
                udp.Send(announce, announce.Length, "127.0.0.1", 4992)
            Loop
        End Using
        Using client As Net.Sockets.TcpClient = accepted.Result
            ' The first command the window sends subscribes to all slices.
            Assert.Equal("C1|sub slice all", New IO.StreamReader(client.GetStream).ReadLine)
            Dim status As Byte() = Text.Encoding.ASCII.GetBytes("S1|slice 1 in_use=1 RF_frequency=7.2 mode=LSB index_letter=B" & vbLf)
            client.GetStream.Write(status, 0, status.Length)
            Assert.True(WaitFor(Function() frm.Slices(1).Text = "40m Phone", 5))
            frm.Close()
        End Using
        radio.Stop()
    End Sub

    <Fact>
    Sub ConnectWithNoRadioShowsTheErrorAndClearsTheSlices()
        FreshStart()
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
        Dim frm As frmSliceLabels = OpenLabelWindow()
        SSDR.ParseLine("S1|slice 0 in_use=1 RF_frequency=14.074 mode=DIGU index_letter=A")
        Dim message As String = Nothing
        Dim shown As Boolean = False
        ' The handler records the error text so the wait below has something to poll.
        AddHandler SSDR.FatalError, Sub(sender, e) message = e.Message
        ' The error is shown in a modal box, so this timer closes every form other than the label
        ' window. It also records that such a box appeared.
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    For Each box As Form In Application.OpenForms.OfType(Of Form).Where(Function(f) f IsNot frm).ToArray
                                        shown = True
                                        box.Close()
                                    Next
                                End Sub
        closer.Start()
        frm.mnuConnect.PerformClick()
        Assert.True(WaitFor(Function() message IsNot Nothing, 10))
        closer.Stop()
        Assert.True(shown)
        Assert.Contains("no radio answered", message)
        ' The slice labeled before the failed connect has been cleared.
        Assert.Equal("Not Active", frm.Slices(0).Text)
        frm.Close()
    End Sub

    <Fact>
    Sub EditedLabelsAreSavedAndShownOnTheSlice()
        FreshStart()
        Dim frm As frmSliceLabels = OpenLabelWindow()
        ' 1.81 CW falls in the first row, which covers 1.8 to 1.84 CW.
        SSDR.ParseLine("S1|slice 0 in_use=1 RF_frequency=1.81 mode=CW index_letter=A")
        Dim firstRow As String = Nothing
        Dim firstLabelBack As Color
        Dim newRowClickFault As Exception = Nothing
        Dim pickers As Integer
        Dim editor As New Timer With {.Interval = 100}
        Dim picker As New Timer With {.Interval = 100}
        Dim confirm As New Timer With {.Interval = 100}
        AddHandler editor.Tick, Sub()
                                    Dim dlg As dlgEditLabels = Application.OpenForms.OfType(Of dlgEditLabels).FirstOrDefault
                                    If dlg Is Nothing Then Return
                                    editor.Stop()
                                    ' For that row this reads "1.8 CW": the formatted low
                                    ' frequency, a space, then the mode.
                                    firstRow = dlg.gridSliceLabels.Rows(0).Cells(0).FormattedValue & " " & dlg.gridSliceLabels.Rows(0).Cells(2).Value
                                    ' The label cell is painted with the row's back color, which
                                    ' is Blue here.
                                    firstLabelBack = dlg.gridSliceLabels.Rows(0).Cells(3).Style.BackColor
                                    dlg.gridSliceLabels.Rows(0).Cells(3).Value = "160m CW, QRP"
                                    ' Delete asks for confirmation, so the Yes-clicking timer
                                    ' starts first. The row saved second is then the one that
                                    ' followed the deleted row.
                                    confirm.Start()
                                    dlg.gridSliceLabels.Rows(1).Selected = True
                                    dlg.btnDelete.PerformClick()
                                    picker.Start()
                                    ' OnCellClick is protected, so reflection is used to simulate
                                    ' cell clicks without the mouse.
                                    Dim cellClick As Reflection.MethodInfo = GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                    ' Clicking column 4 of row 0 opens the color picker. The first
                                    ' pick chooses Tomato for the label's text color.
                                    cellClick.Invoke(dlg.gridSliceLabels, {New DataGridViewCellEventArgs(4, 0)})
                                    ' A click in column 5 of the new, uncommitted row must not
                                    ' throw. The picker timer counts this as the second picker and
                                    ' closes it without choosing.
                                    newRowClickFault = Record.Exception(Sub() cellClick.Invoke(dlg.gridSliceLabels, {New DataGridViewCellEventArgs(5, dlg.gridSliceLabels.NewRowIndex)}))
                                    dlg.btnSave.PerformClick()
                                End Sub
        AddHandler picker.Tick, Sub()
                                    Dim colors As ColorPicker = Application.OpenForms.OfType(Of ColorPicker).FirstOrDefault
                                    If colors Is Nothing Then Return
                                    pickers += 1
                                    If pickers = 1 Then
                                        colors.lstColors.SelectedItem = "Tomato"
                                        colors.btnOK.PerformClick()
                                    Else
                                        picker.Stop()
                                        colors.Close()
                                    End If
                                End Sub
        AddHandler confirm.Tick, Sub()
                                     ' The Yes button is matched by its text with any access-key
                                     ' ampersand removed, searching all open forms.
                                     Dim yes As Button = Application.OpenForms.OfType(Of Form).SelectMany(Function(f) f.Controls.OfType(Of Button)).FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Yes")
                                     If yes Is Nothing Then Return
                                     confirm.Stop()
                                     yes.PerformClick()
                                 End Sub
        editor.Start()
        frm.mnuEditLabels.PerformClick()
        Assert.Equal("1.8 CW", firstRow)
        Assert.Equal(Color.Blue, firstLabelBack)
        picker.Stop()
        Assert.Null(newRowClickFault)
        Assert.Equal(2, pickers)
        Dim saved As DataTable = Nothing
        Assert.True(LoadSliceLabelsData(SliceLabelsFileName, saved))
        ' Each saved row holds low, high, mode, label, text color and back color. The label keeps
        ' its embedded comma after the file is reloaded.
        Assert.Equal({"1.8,1.84,CW,160m CW, QRP,Tomato,Blue", "1.843,2,SSB,160m Phone,Black,Yellow"}, saved.Rows.Cast(Of DataRow).Take(2).Select(Function(r) String.Join(",", r.ItemArray)))
        Assert.Equal("160m CW, QRP", frm.Slices(0).Text)
        ' The color chosen in the picker becomes the slice's text color.
        Assert.Equal(Color.Tomato, frm.Slices(0).ForeColor)
        frm.Close()
    End Sub

    <Fact>
    Sub WindowListFindsSmartSDRAndTellsWhichWindowIsAbove()
        ' Manual start position makes the form open at the given location.
        Dim smartSDR As New Form With {.Text = "SmartSDR", .StartPosition = FormStartPosition.Manual, .Location = New Point(50, 60)}
        Dim other As New Form With {.Text = "Other window"}
        Dim zSmartSDR, zOther As Integer
        smartSDR.Show()
        other.Show()
        ' The window list may lag behind Show, so the lookup is retried. The form shown last sits
        ' above, and in this list the window above has the smaller z value.
        Assert.True(WaitFor(Function() getWindowList() AndAlso GetZorder("SmartSDR", zSmartSDR) AndAlso GetZorder("Other window", zOther), 5))
        Assert.True(zOther < zSmartSDR)
        ' The handle is kept so the same window can be found again after the reorder.
        Dim handle As IntPtr = VisibleWindows(zSmartSDR).hWnd
        smartSDR.BringToFront()
        Assert.True(WaitFor(Function() getWindowList() AndAlso GetZorder(handle, zSmartSDR) AndAlso GetZorder("Other window", zOther) AndAlso zSmartSDR < zOther, 5))
        smartSDR.Close()
        other.Close()
    End Sub

End Class
