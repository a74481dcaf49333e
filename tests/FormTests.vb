''' <summary>
''' Drives frmEVO_UDP as Main builds it. All tests listen on port 1234, so they share one class and
''' run one after another.
''' </summary>
Public Class FormTests

    ''' <summary>Sends data from 127.0.0.1:fromPort to 127.0.0.1:toPort and pumps the form's messages
    ''' until the reply comes, or for 3 seconds; Nothing when no reply came.</summary>
    Private Shared Function Exchange(data As Byte(), Optional toPort As Integer = 1234, Optional fromPort As Integer = 0) As Byte()
        Using peer As New UdpClient(New IPEndPoint(IPAddress.Loopback, fromPort))
            peer.Send(data, data.Length, "127.0.0.1", toPort)
            Dim reply = peer.ReceiveAsync()
            Dim deadline = DateTime.Now.AddSeconds(3)
            While Not reply.IsCompleted AndAlso DateTime.Now < deadline
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            End While
            Return If(reply.IsCompleted, reply.Result.Buffer, Nothing)
        End Using
    End Function

    <Fact>
    Public Sub StartListensAndAnswers()
        Dim form As New frmEVO_UDP()
        form.Show()
        Try
            Assert.False(form.Controls("Button1").Enabled)
            Assert.True(form.Controls("Button2").Enabled)
            Assert.Equal(20, Exchange(New Byte(9) {}).Length)
        Finally
            form.Close()
        End Try
    End Sub

End Class
