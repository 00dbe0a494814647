''' <summary>
''' The connection to the radio. Connect finds the radio by its discovery datagram on UDP port
''' 4992, opens TCP to the address and port it announces and subscribes to slice status. Each
''' slice's state is kept, and the events are raised on the thread that called Connect.
''' </summary>
Public Class SSDRlib
    ''' <summary>
    ''' Raised from ParseLine for every slice status line, including one that changes no value. The
    ''' event carries the slice's accumulated state, not only the keys in that line.
    ''' </summary>
    Public Event SliceChanged(sender As Object, e As SliceChangedEventArgs)
    Public Event TransmitSliceBandChanged(sender As Object, e As TransmitSliceBandChangedEventArgs)
    Public Event FatalError(sender As Object, e As FatalErrorEventArgs)

    Private Const DiscoveryPort As Integer = 4992
    Private Const DiscoverySeconds As Integer = 3

    ''' <summary>
    ''' Holds one slice's values across status lines. This is needed because a later line may carry
    ''' only the keys that changed, as in "slice 0 RF_frequency=14.2".
    ''' </summary>
    Private Class SliceState
        Friend Letter As String
        Friend Frequency As Double
        Friend Mode As String = ""
        Friend Active As Boolean
        Friend Tx As Boolean
    End Class

    ''' <summary>
    ''' Keyed by the radio's slice index. Connect clears it, so no state carries over from an
    ''' earlier connection.
    ''' </summary>
    Private ReadOnly Slices As New Dictionary(Of Integer, SliceState)
    ''' <summary>
    ''' The last band sent in TransmitSliceBandChanged. It starts empty, so the first active
    ''' transmit slice always raises the event.
    ''' </summary>
    Private TxBand As String = ""
    ''' <summary>
    ''' Captured by Connect. On a thread with no context it is Nothing, and Post then runs actions
    ''' directly on the worker thread.
    ''' </summary>
    Private Context As Threading.SynchronizationContext
    Private Discovery As Net.Sockets.UdpClient
    Private Client As Net.Sockets.TcpClient
    ' Disconnect counts up, so a closed connection's thread raises nothing.
    Private Generation As Integer

    Public Sub Connect()
        ' Disconnecting first bumps Generation and closes the old sockets. The old worker thread
        ' then fails, and both its queued lines and its error are dropped.
        Disconnect()
        Slices.Clear()
        TxBand = ""
        Context = Threading.SynchronizationContext.Current
        ' The worker keeps this value. Every posted action compares it with the current
        ' Generation, so only the latest Connect reaches ParseLine and FatalError.
        Dim gen As Integer = Generation
        Dim worker As New Threading.Thread(Sub() Run(gen))
        ' A background thread, so a worker blocked in Receive or ReadLine does not keep the
        ' process alive.
        worker.IsBackground = True
        worker.Start()
    End Sub

    Public Sub Disconnect()
        Generation += 1
        If Discovery IsNot Nothing Then Discovery.Close()
        If Client IsNot Nothing Then Client.Close()
    End Sub

    Private Sub Run(gen As Integer)
        Try
            Dim radio As Net.IPEndPoint = Discover()
            Client = New Net.Sockets.TcpClient
            Client.Connect(radio)
            Dim writer As New IO.StreamWriter(Client.GetStream)
            ' Reply lines such as "R1|0|" also reach ParseLine, which ignores them because they do
            ' not start with S.
            writer.Write("C1|sub slice all" & vbLf)
            writer.Flush()
            Dim reader As New IO.StreamReader(Client.GetStream)
            Dim line As String = reader.ReadLine
            Do Until line Is Nothing
                ' Declared inside the loop, so each posted lambda captures its own line rather
                ' than the variable that the next ReadLine overwrites.
                Dim received As String = line
                ' The generation is checked when the action runs on the context's thread. A line
                ' queued just before Disconnect is therefore discarded there.
                Post(Sub() If gen = Generation Then ParseLine(received))
                line = reader.ReadLine
            Loop
            ' The end of the stream is treated as a failure, so it takes the same FatalError path
            ' as a socket error.
            Throw New IO.IOException("The radio closed the connection.")
        Catch ex As Exception
            ' After Disconnect the closed socket makes the worker throw, but gen no longer
            ' matches, so nothing is reported for a deliberate disconnect.
            If gen = Generation Then Post(Sub() RaiseEvent FatalError(Me, New FatalErrorEventArgs With {.Message = "Radio connection failed: " & ex.Message}))
        End Try
    End Sub

    ''' <summary>
    ''' Waits a few seconds at most for a datagram holding ip= and port=.
    ''' </summary>
    Private Function Discover() As Net.IPEndPoint
        ' Kept in a field so that Disconnect can close it, which ends a pending Poll or Receive
        ' with an exception.
        Discovery = New Net.Sockets.UdpClient
        ' ReuseAddress lets this socket bind port 4992 while another program on the machine also
        ' listens on it.
        Discovery.Client.SetSocketOption(Net.Sockets.SocketOptionLevel.Socket, Net.Sockets.SocketOptionName.ReuseAddress, True)
        Discovery.Client.Bind(New Net.IPEndPoint(Net.IPAddress.Any, DiscoveryPort))
        Try
            Dim deadline As Date = Now.AddSeconds(DiscoverySeconds)
            Dim sender As Net.IPEndPoint = Nothing
            ' Poll takes microseconds, so the remaining milliseconds are multiplied by 1000: 1500
            ' ms left gives 1,500,000. Math.Max keeps the wait from going negative, and at zero
            ' the loop ends unless a datagram is already waiting.
            Do While Discovery.Client.Poll(CInt(Math.Max(0, (deadline - Now).TotalMilliseconds)) * 1000, Net.Sockets.SelectMode.SelectRead)
                Dim fields As New Dictionary(Of String, String)
                For Each pair As String In Text.Encoding.ASCII.GetString(Discovery.Receive(sender)).Split(" "c)
                    ' NUL padding is trimmed. A pair without exactly one "=" is skipped, and a
                    ' repeated key keeps its last value.
                    Dim kv As String() = pair.Trim(ChrW(0)).Split("="c)
                    If kv.Length = 2 Then fields(kv(0)) = kv(1)
                Next
                ' A datagram without both ip and port is ignored, and the wait goes on until the
                ' deadline.
                If fields.ContainsKey("ip") AndAlso fields.ContainsKey("port") Then
                    Return New Net.IPEndPoint(Net.IPAddress.Parse(fields("ip")), CInt(fields("port")))
                End If
            Loop
            Throw New ApplicationException("no radio answered on UDP port " & DiscoveryPort & ".")
        Finally
            ' The socket is closed on success, on timeout and on error alike, so the port is
            ' released before the TCP connection starts.
            Discovery.Close()
        End Try
    End Function

    Private Sub Post(action As Action)
        If Context Is Nothing Then
            action()
        Else
            Context.Post(Sub(state) action(), Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Takes one line from the radio. A slice status (S&lt;handle&gt;|slice &lt;index&gt; key=value ...)
    ''' may carry only the keys that changed; it updates that slice and raises SliceChanged, and
    ''' TransmitSliceBandChanged when the transmit slice is now in another band.
    ''' </summary>
    Friend Sub ParseLine(line As String)
        line = line.Trim
        ' The text after the first "|" is split on spaces. "S1|slice 0 tx=0" gives {"slice", "0",
        ' "tx=0"}. With no "|", IndexOf returns -1 and the whole line is used.
        Dim words As String() = line.Substring(line.IndexOf("|"c) + 1).Split(" "c)
        ' Only S lines about a slice pass. "R1|0|", "V…" and "H…" lines return here.
        If Not line.StartsWith("S") OrElse words.Length < 2 OrElse words(0) <> "slice" Then Return
        Dim index As Integer = CInt(words(1))
        ' A new slice gets a letter from its index (0 gives "A"). An index_letter key replaces it.
        If Not Slices.ContainsKey(index) Then Slices(index) = New SliceState With {.Letter = ChrW(65 + index)}
        Dim state As SliceState = Slices(index)
        For Each word As String In words.Skip(2)
            Dim kv As String() = word.Split("="c)
            If kv.Length <> 2 Then Continue For
            Select Case kv(0)
                Case "in_use" : state.Active = kv(1) = "1"
                ' The invariant culture parses "14.074000" with a dot whatever the user's locale.
                Case "RF_frequency" : state.Frequency = Double.Parse(kv(1), Globalization.CultureInfo.InvariantCulture)
                Case "mode" : state.Mode = kv(1)
                Case "tx" : state.Tx = kv(1) = "1"
                Case "index_letter" : state.Letter = kv(1)
            End Select
        Next
        RaiseEvent SliceChanged(Me, New SliceChangedEventArgs With {.Slice = state.Letter, .Frequency = state.Frequency, .Mode = state.Mode, .Active = state.Active})
        Dim band As String = BandName(state.Frequency)
        ' Only an active transmit slice whose band differs from the last one reported raises the
        ' event. In the test, 14.074 then 14.2 give "20m" once. Slice B transmitting at 7.1 gives
        ' "40m", and 5.1 gives "GEN".
        If state.Tx AndAlso state.Active AndAlso band <> TxBand Then
            TxBand = band
            RaiseEvent TransmitSliceBandChanged(Me, New TransmitSliceBandChangedEventArgs With {.Slice = state.Letter, .Band = TxBand})
        End If
    End Sub

    Private Shared Function BandName(mhz As Double) As String
        ' The ranges are in MHz and include both ends, so 14.35 is "20m" while 14.351 falls to
        ' "GEN", as does any frequency between bands.
        Select Case mhz
            Case 1.8 To 2 : Return "160m"
            Case 3.5 To 4 : Return "80m"
            Case 5.25 To 5.45 : Return "60m"
            Case 7 To 7.3 : Return "40m"
            Case 10.1 To 10.15 : Return "30m"
            Case 14 To 14.35 : Return "20m"
            Case 18.068 To 18.168 : Return "17m"
            Case 21 To 21.45 : Return "15m"
            Case 24.89 To 24.99 : Return "12m"
            Case 28 To 29.7 : Return "10m"
            Case 50 To 54 : Return "6m"
            Case 144 To 148 : Return "2m"
            Case Else : Return "GEN"
        End Select
    End Function
End Class
