''' <summary>
''' Stand-in for SmartSDR and its radio, which these machines lack. It shows a window titled
''' "SmartSDR", announces the radio on UDP port 4992 of the loopback address, serves slice status
''' on TCP port 4992, and takes commands typed on its standard input:
''' slice A 14.074 DIGU, tx A, close A, move X Y, hide, show, drop, quit.
''' </summary>
Module SmartSDR
    Private Const Port As Integer = 4992
    Private Const Handle As String = "2A57F00D"

    Private Class Slice
        Friend Index As Integer
        Friend InUse As Boolean
        Friend Frequency As Double
        Friend Mode As String = "USB"
        Friend Tx As Boolean
    End Class

    Private ReadOnly Slices As New SortedDictionary(Of String, Slice)
    Private ReadOnly Clients As New List(Of Net.Sockets.TcpClient)
    Private WithEvents Window As New Form
    Private ReadOnly Status As New Label With {.Dock = DockStyle.Fill, .Font = New Font(FontFamily.GenericMonospace, 9)}

    Sub Main()
        For index As Integer = 0 To 7
            Slices(ChrW(65 + index)) = New Slice With {.Index = index}
        Next
        Window.Text = "SmartSDR"
        Window.StartPosition = FormStartPosition.Manual
        Window.SetBounds(100, 100, 640, 400)
        Window.Controls.Add(Status)
        Application.Run(Window)
    End Sub

    Private Sub Window_Shown(sender As Object, e As EventArgs) Handles Window.Shown
        ShowStatus()
        Start(AddressOf Serve)
        Start(AddressOf Announce)
        Start(AddressOf ReadCommands)
    End Sub

    Private Sub Start(work As Threading.ThreadStart)
        Dim worker As New Threading.Thread(work)
        worker.IsBackground = True
        worker.Start()
    End Sub

    Private Sub Announce()
        Using udp As New Net.Sockets.UdpClient
            Dim datagram As Byte() = Text.Encoding.ASCII.GetBytes("model=stand-in serial=0000-0000 version=1.0.0.0 nickname=stand-in ip=127.0.0.1 port=" & Port)
            Do
                ' Sent only to the loopback address. A real FlexRadio broadcasts its discovery
                ' datagrams on the local network, so this stub can be found only from the same
                ' machine.
                udp.Send(datagram, datagram.Length, "127.0.0.1", Port)
                Threading.Thread.Sleep(1000)
            Loop
        End Using
    End Sub

    Private Sub Serve()
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, Port)
        listener.Start()
        Do
            Dim client As Net.Sockets.TcpClient = listener.AcceptTcpClient
            SyncLock Clients
                Clients.Add(client)
            End SyncLock
            Send(client, "V1.0.0.0")
            Send(client, "H" & Handle)
            Start(Sub() Answer(client))
        Loop
    End Sub

    ''' <summary>
    ''' Replies to each command C&lt;seq&gt;|text with R&lt;seq&gt;|0|; "sub slice all" also sends every slice.
    ''' </summary>
    Private Sub Answer(client As Net.Sockets.TcpClient)
        Try
            Dim reader As New IO.StreamReader(client.GetStream)
            Dim line As String = reader.ReadLine
            Do Until line Is Nothing
                Dim parts As String() = line.Split("|"c)
                ' Every command, known or not, gets result 0. A real radio answers a command it
                ' rejects with a nonzero error code.
                Send(client, "R" & parts(0).Substring(1) & "|0|")
                If parts.Length > 1 AndAlso parts(1) = "sub slice all" Then
                    SyncLock Slices
                        For Each s As Slice In Slices.Values
                            Send(client, StatusLine(s))
                        Next
                    End SyncLock
                End If
                line = reader.ReadLine
            Loop
        Catch ex As Exception
        End Try
        Drop(client)
    End Sub

    Private Sub Send(client As Net.Sockets.TcpClient, line As String)
        Try
            Dim bytes As Byte() = Text.Encoding.ASCII.GetBytes(line & vbLf)
            client.GetStream.Write(bytes, 0, bytes.Length)
        Catch ex As Exception
            Drop(client)
        End Try
    End Sub

    Private Sub Broadcast(line As String)
        SyncLock Clients
            For Each client As Net.Sockets.TcpClient In Clients.ToArray
                Send(client, line)
            Next
        End SyncLock
    End Sub

    Private Sub Drop(client As Net.Sockets.TcpClient)
        SyncLock Clients
            Clients.Remove(client)
        End SyncLock
        client.Close()
    End Sub

    Private Function StatusLine(s As Slice) As String
        Return String.Format(Globalization.CultureInfo.InvariantCulture, "S{0}|slice {1} in_use={2} RF_frequency={3:0.000000} mode={4} tx={5} index_letter={6}",
                             Handle, s.Index, If(s.InUse, 1, 0), s.Frequency, s.Mode, If(s.Tx, 1, 0), ChrW(65 + s.Index))
    End Function

    Private Sub ReadCommands()
        Console.WriteLine("SmartSDR stand-in: slice A 14.074 DIGU | tx A | close A | move X Y | hide | show | drop | quit")
        Dim line As String = Console.ReadLine
        Do Until line Is Nothing OrElse line.Trim = "quit"
            Try
                Run(line.Trim.Split(" "c))
            Catch ex As Exception
                Console.WriteLine("? " & ex.Message)
            End Try
            line = Console.ReadLine
        Loop
        Window.Invoke(Sub() Window.Close())
    End Sub

    Private Sub Run(words As String())
        Dim changed As New List(Of Slice)
        SyncLock Slices
            Select Case words(0)
                Case "slice"
                    Dim s As Slice = Slices(words(1).ToUpper)
                    s.InUse = True
                    s.Frequency = Double.Parse(words(2), Globalization.CultureInfo.InvariantCulture)
                    s.Mode = words(3).ToUpper
                    changed.Add(s)
                Case "tx"
                    Dim tx As Slice = Slices(words(1).ToUpper)
                    For Each s As Slice In Slices.Values
                        If s.Tx <> (s Is tx) Then
                            s.Tx = Not s.Tx
                            changed.Add(s)
                        End If
                    Next
                Case "close"
                    Dim s As Slice = Slices(words(1).ToUpper)
                    s.InUse = False
                    s.Tx = False
                    changed.Add(s)
                Case "move"
                    Window.Invoke(Sub() Window.Location = New Point(CInt(words(1)), CInt(words(2))))
                Case "hide"
                    Window.Invoke(Sub() Window.Hide())
                Case "show"
                    Window.Invoke(Sub() Window.Show())
                Case "drop"
                    SyncLock Clients
                        For Each client As Net.Sockets.TcpClient In Clients.ToArray
                            Drop(client)
                        Next
                    End SyncLock
                Case Else
                    Console.WriteLine("? unknown command")
            End Select
            For Each s As Slice In changed
                Broadcast(StatusLine(s))
            Next
        End SyncLock
        Window.Invoke(Sub() ShowStatus())
    End Sub

    Private Sub ShowStatus()
        SyncLock Slices
            Status.Text = String.Join(vbNewLine, Slices.Values.Select(Function(s) StatusLine(s)))
        End SyncLock
    End Sub
End Module
