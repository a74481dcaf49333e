''' <summary>
''' Drives frmEVO_UDP as Main builds it. All tests listen on port 1234, so they share one class and
''' run one after another.
''' </summary>
Public Class FormTests

    ''' <summary>Sends data from 127.0.0.1:fromPort to 127.0.0.1:toPort and pumps the form's messages
    ''' until the reply comes, or for 3 seconds; Nothing when no reply came.</summary>
    Private Shared Function Exchange(data As Byte(), Optional toPort As Integer = 1234, Optional fromPort As Integer = 0) As Byte()
        ' A fromPort of 0 lets the system choose the sending port; a fixed fromPort lets a test
        ' check the port the form reports back.
        Using peer As New UdpClient(New IPEndPoint(IPAddress.Loopback, fromPort))
            peer.Send(data, data.Length, "127.0.0.1", toPort)
            ' The receive starts only after the send, but UDP queues the reply on the socket, so a
            ' fast answer is not lost.
            Dim reply = peer.ReceiveAsync()
            Dim deadline = DateTime.Now.AddSeconds(3)
            While Not reply.IsCompleted AndAlso DateTime.Now < deadline
                ' The form lives on this test thread, so without pumping its messages here it
                ' might never get to handle the datagram or reply.
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            End While
            ' Result is read only once the task has completed, so this line never blocks.
            Return If(reply.IsCompleted, reply.Result.Buffer, Nothing)
        End Using
    End Function

    Private Shared Function Count(first As Integer, n As Integer) As Byte()
        ' CByte throws on any value above 255, so first + n must stay at or below 256.
        Return Enumerable.Range(first, n).Select(Function(i) CByte(i)).ToArray()
    End Function

    ''' <summary>The start job: the reply echoes the payload after the sender's address and port, and
    ''' the console traces the reply's bits.</summary>
    <Fact>
    Public Sub StartListensAndAnswersEachDatagram()
        Dim form As New frmEVO_UDP()
        form.Show()
        Dim console As New IO.StringWriter()
        Dim standardOut = System.Console.Out
        Try
            Assert.False(form.Controls("btnStart").Enabled)
            Assert.True(form.Controls("btnStop").Enabled)
            ' A 30-byte payload 0..29 yields a 20-byte reply: payload bytes 4..17, then the fixed
            ' trailer 0,&H42,0,0,0,&H14.
            Assert.Equal(Count(4, 14).Concat({0, &H42, 0, 0, 0, &H14}), Exchange(Count(0, 30)))
            System.Console.SetOut(console)
            Assert.Equal(Count(4, 6).Concat({0, 0, 127, 0, 0, 1, &H13, &H8A, 0, &H42, 0, 0, 0, &H14}), Exchange(Count(0, 10), fromPort:=5002))
            Assert.Equal("127.0.0.1", form.Controls("txtIP").Text)
            Assert.Equal("5002", form.Controls("txtPort").Text)
        Finally
            ' Restored in Finally so a failed assert cannot leave the console redirected for later
            ' tests.
            System.Console.SetOut(standardOut)
            form.Close()
        End Try
        Dim trace = console.ToString()
        Assert.Contains("No of bytes send 20", trace)
        ' Only the second exchange is captured, so its 20 reply bytes should give 20 lines of
        ' eight bits each.
        Assert.Equal(20, Regex.Matches(trace, "^([01] ){8}", RegexOptions.Multiline).Count)
        Assert.DoesNotContain("Object reference", trace)
    End Sub

    <Fact>
    Public Sub DetailedLogKeepsEveryDatagram()
        Dim form As New frmEVO_UDP()
        form.Show()
        Try
            CType(form.Controls("chkBit"), CheckBox).Checked = True
            ' UTF-16 gives 16 bytes for 8 characters, each letter followed by a zero byte.
            Dim message = Text.Encoding.Unicode.GetBytes("ABCDEFGH")
            Assert.NotNull(Exchange(message, fromPort:=5003))
            Assert.NotNull(Exchange(message, fromPort:=5003))
            Dim log = form.Controls("txtLog").Text
            ' Line "0)" is 65 = &H41 in bits; each line must appear twice because both datagrams
            ' stay in the log.
            For Each line In {"A message is received from 127.0.0.1/ 5003 and being processed", "The length of the message is 16",
                              "The message received is ""ABCDEFGH""", "The Received bytes are 65 0 66 0 67 0 68 0 69 0 70 0 71 0 72 0 ",
                              "0)  0 1 0 0 0 0 0 1", "15)  0 0 0 0 0 0 0 0"}
                Assert.Equal(2, Regex.Matches(log, Regex.Escape(line)).Count)
            Next
            ' 2 datagrams × 16 bytes received, and 2 × 20 reply bytes sent.
            Assert.Equal(32, CType(form.Controls("lbReceived"), ListBox).Items.Count)
            Assert.Equal(40, CType(form.Controls("lbSend"), ListBox).Items.Count)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub StopFreesThePortAndStartListensOnTheTypedOne()
        Dim form As New frmEVO_UDP()
        form.Show()
        Try
            CType(form.Controls("btnStop"), Button).PerformClick()
            ' With the form stopped, nothing answers on 1234, so Exchange gives up after 3
            ' seconds.
            Assert.Null(Exchange(New Byte(9) {}))
            Assert.True(form.Controls("btnStart").Enabled)
            Assert.False(CType(form.Controls("txtSocket"), TextBox).ReadOnly)
            form.Controls("txtSocket").Text = "12x4"
            CType(form.Controls("btnStart"), Button).PerformClick()
            ' A port that does not parse leaves the form stopped, with the conversion error in the
            ' log.
            Assert.Contains("Conversion from string ""12x4"" to type 'Integer' is not valid.", form.Controls("txtLog").Text)
            Assert.True(form.Controls("btnStart").Enabled)
            form.Controls("txtSocket").Text = "4321"
            CType(form.Controls("btnStart"), Button).PerformClick()
            Assert.Equal(20, Exchange(New Byte(9) {}, toPort:=4321).Length)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ClosingTheListeningFormEndsTheReceive()
        Dim form As New frmEVO_UDP()
        form.Show()
        form.Close()
        ' Join returns False if the receive thread is still alive after 3000 ms.
        Assert.True(form.ThreadReceive.Join(3000))
        Assert.Null(Exchange(New Byte(9) {}))
    End Sub

End Class
