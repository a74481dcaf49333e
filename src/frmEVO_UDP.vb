' Sending Packets Using User Datagram Protocol (UDP)
' UDP: Creates a socket used for connectionless transfer.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading


''' <summary>
''' Form that receives one UDP datagram at a time on the port in txtSocket, logs it, and answers the
''' sender with a 20-byte reply built in sendBytes.
''' </summary>
Public Class frmEVO_UDP

    Public receivingUdpClient As UdpClient
    ''' <summary>
    ''' Receive overwrites this with the sender's address and port, so Any and 0 only serve as a
    ''' starting value.
    ''' </summary>
    Public RemoteIpEndPoint As IPEndPoint = New IPEndPoint(IPAddress.Any, 0)
    Public ThreadReceive As Thread
    Private SocketNO As Integer
    Private GLOIP As IPAddress
    Private GLOINTPORT As Integer
    Dim x As Integer
    ''' <summary>
    ''' Upper bound 19 gives 20 bytes, indexes 0 to 19, matching the fixed reply length sent in
    ''' Send_Back.
    ''' </summary>
    Dim sendBytes(19) As Byte

    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New frmEVO_UDP())
    End Sub 'Main

    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub frmEVO_UDP_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        chkBit.Checked = False
        lbReceived.Items.Clear()
        lbSend.Items.Clear()
        Listen()

    End Sub

    Private Sub Listen()
        txtLog.Text = ""
        lbReceived.Items.Clear()
        lbSend.Items.Clear()
        txtIP.Text = ""
        Try
            ' A non-numeric port makes CInt throw; the Catch logs it and the buttons keep their
            ' previous state.
            SocketNO = CInt(txtSocket.Text)
            ' Creates a UdpClient for reading incoming data.
            receivingUdpClient = New UdpClient(SocketNO)
            'Starts the wait for 'ReceiveMessages' as a separate thread
            NewInitialize()
            txtLog.Enabled = True
            btnStop.Enabled = True
            btnStart.Enabled = False
            txtSocket.ReadOnly = True
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            txtLog.Text = txtLog.Text & vbCrLf & ex.Message
        End Try

    End Sub

    Public Sub ReceiveMessages(ByVal receiveBytes As [Byte]())
        Dim returnData As String
        Dim BITTEXT As String
        Dim i, y, bitCount As Integer
        Dim tempBITS As BitArray
        Try
            txtIP.Text = RemoteIpEndPoint.Address.ToString
            txtPort.Text = RemoteIpEndPoint.Port.ToString
            tempBITS = New BitArray(receiveBytes)
            ' Short packets do not fill the whole reply, so bytes left over from the previous
            ' packet must be zeroed first.
            Array.Clear(sendBytes, 0, sendBytes.Length)
            'Set the outgoing IP address
            Set_IP()
            returnData = Encoding.Unicode.GetString(receiveBytes)
            If chkBit.Checked = True Then
                Console.WriteLine("A message is received from IP/port " + txtIP.Text + "/ " + txtPort.Text + " and being processed")
                txtLog.Text = txtLog.Text & vbCrLf & "A message is received from " + txtIP.Text + "/ " + txtPort.Text + " and being processed"
                Console.WriteLine("The length of the message is ")
                txtLog.Text = txtLog.Text & vbCrLf & "The length of the message is "
                Console.WriteLine(receiveBytes.Length)
                txtLog.Text = txtLog.Text & receiveBytes.Length
                Console.WriteLine(returnData)
                txtLog.Text = txtLog.Text & vbCrLf & "The message received is """
                txtLog.Text = txtLog.Text & System.Text.Encoding.Unicode.GetChars(receiveBytes) & """"
                txtLog.Text = txtLog.Text & vbCrLf
                txtLog.Text = txtLog.Text & "The Received bytes are "
                For i = 0 To receiveBytes.Length - 1
                    txtLog.Text = txtLog.Text & receiveBytes(i) & " "
                    'ADD DATA TO THE LISTBOX
                    lbReceived.Items.Add(receiveBytes(i))
                Next i
            End If

            x = 0
            ' Copies the payload from offset 4 into the reply from offset 0, at most 20 bytes. A
            ' 30-byte packet copies bytes 4..23 to 0..19; a 10-byte packet copies 4..9 to 0..5.
            ' Because this runs after Set_IP, payload bytes landing at 8..13 replace the address
            ' and port written there.
            For i = 4 To Math.Min(receiveBytes.Length, sendBytes.Length + 4) - 1
                'Move the received data to the sendBytes for processing
                sendBytes(x) = receiveBytes(i)
                x = x + 1
            Next i
            txtLog.Text = txtLog.Text & vbCrLf
            If chkBit.Checked = True Then
                bitCount = 0
                y = 0
                txtLog.Text = txtLog.Text & y.ToString & ") "
                ' BitArray indexes each byte least significant bit first. Prepending every bit
                ' makes each printed row read most significant bit first, so byte 5 shows as " 0 0
                ' 0 0 0 1 0 1".
                For i = 0 To tempBITS.Length - 1
                    If tempBITS(i) Then
                        Console.Write("1 ")
                        BITTEXT = " 1" & BITTEXT
                    Else
                        Console.Write("0 ")
                        BITTEXT = " 0" & BITTEXT
                    End If
                    bitCount = bitCount + 1
                    If bitCount = 8 And i <= tempBITS.Length - 1 Then
                        y = y + 1
                        bitCount = 0
                        txtLog.Text = txtLog.Text & BITTEXT
                        BITTEXT = ""
                        txtLog.Text = txtLog.Text & vbCrLf
                        If i <> tempBITS.Length - 1 Then
                            txtLog.Text = txtLog.Text & y.ToString & ") "
                            Console.WriteLine()
                        End If
                    End If
                Next
            End If
            txtLog.Text = txtLog.Text & vbCrLf
            'HARD CODE THIS PLACE THE EVO ADDRESSING AND THEN ECHO THE REST
            sendBytes(14) = &H0   'READ FLAG
            sendBytes(15) = &H42  'message code (Go-uP-RT).
            sendBytes(16) = &H0   'Message Number (here it is always 0)
            sendBytes(17) = &H0   'Send in continuous message
            sendBytes(18) = &H0   'number of attempts for command
            ' &H14 is 20, the reply length.
            sendBytes(19) = &H14  'length of response message (20 bytes)

            If chkBit.Checked = True Then
                For y = 0 To sendBytes.Length - 1
                    'ADD DATA TO THE LISTBOX
                    lbSend.Items.Add(sendBytes(y))
                Next
            End If

        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        ' Outside the Try, so a reply is still attempted when processing above throws.
        Send_Back()
    End Sub 'ReceiveMessages

    Sub NewInitialize()
        ' Initialize the thread: it waits for a message on the port specified, then hands it to
        ' ReceiveMessages on the form's thread, the only one that may touch the controls
        Console.WriteLine("Thread *Thread Receive* reinitialized")
        ThreadReceive = New Thread(Sub()
                                       Try
                                           Invoke(New Action(Of Byte())(AddressOf ReceiveMessages), receivingUdpClient.Receive(RemoteIpEndPoint))
                                       Catch ex As Exception
                                           Console.WriteLine(ex.Message)
                                       End Try
                                   End Sub)
        ThreadReceive.Start()
    End Sub 'NewInitialize

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        Listen()
    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        Try
            ThreadReceive.Abort()
            receivingUdpClient.Close()
            txtLog.Enabled = False
            btnStop.Enabled = False
            btnStart.Enabled = True
            txtSocket.ReadOnly = False
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
    End Sub

    Private Sub frmEVO_UDP_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            ThreadReceive.Abort()
            receivingUdpClient.Close()
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try

    End Sub

    Private Sub Send_Back()
        Dim theByte As Integer
        Dim tempBITS As BitArray
        Dim bitCount As Integer
        Try
            GLOIP = IPAddress.Parse(txtIP.Text)
            GLOINTPORT = CInt(txtPort.Text)
            ' Connecting sets the default destination, which the Send overload without an endpoint
            ' requires.
            receivingUdpClient.Connect(GLOIP, GLOINTPORT)
            ' Send the message
            theByte = receivingUdpClient.Send(sendBytes, sendBytes.Length)
            Console.WriteLine("No of bytes send " & theByte)
            tempBITS = New BitArray(sendBytes)
            bitCount = 0
            For theByte = 0 To tempBITS.Length - 1
                If tempBITS(theByte) = True Then
                    Console.Write("1 ")
                Else
                    Console.Write("0 ")
                End If
                bitCount = bitCount + 1
                If bitCount = 8 And theByte <= tempBITS.Length - 1 Then
                    bitCount = 0
                    If theByte <> tempBITS.Length - 1 Then
                        Console.WriteLine()
                    End If
                End If
            Next
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        ' Closes the underlying socket, which Connect tied to one sender
        receivingUdpClient.Close()
        ' A new client on the same port, which needs the old one closed first, waits for the next
        ' datagram; the log is kept.
        receivingUdpClient = New UdpClient(SocketNO)
        NewInitialize()
    End Sub

    Sub Set_IP()
        '   Set the outgoing IP address for routing back
        Dim CHAR_S As Integer
        Dim BYTE_ONE As String
        Dim BYTE_TWO As String

        Dim DOT1 As Integer = InStr(txtIP.Text, ".") + 1
        Dim DOT2 As Integer = InStr(DOT1, txtIP.Text, ".") + 1
        Dim DOT3 As Integer = InStr(DOT2, txtIP.Text, ".") + 1
        Dim TEMP_I_ADDRESS1 As Integer
        Dim TEMP_I_ADDRESS2 As Integer
        Dim TEMP_I_ADDRESS3 As Integer
        Dim TEMP_I_ADDRESS4 As Integer
        Dim TEMPADDRESS1 As String = Mid(txtIP.Text, 1, DOT1 - 1)
        TEMP_I_ADDRESS1 = Val(TEMPADDRESS1)
        Dim TEMPADDRESS2 As String = Mid(txtIP.Text, DOT1, DOT2 - DOT1)
        TEMP_I_ADDRESS2 = Val(TEMPADDRESS2)
        Dim TEMPADDRESS3 As String = Mid(txtIP.Text, DOT2, DOT3 - DOT2)
        TEMP_I_ADDRESS3 = Val(TEMPADDRESS3)
        Dim TEMPADDRESS4 As String = Mid(txtIP.Text, DOT3)
        TEMP_I_ADDRESS4 = Val(TEMPADDRESS4)
        sendBytes(8) = TEMP_I_ADDRESS1
        sendBytes(9) = TEMP_I_ADDRESS2
        sendBytes(10) = TEMP_I_ADDRESS3
        sendBytes(11) = TEMP_I_ADDRESS4

        ' The port goes out high byte first. 5000 is &H1388, giving 13 and 88. The 3-digit form
        ' 1234 is &H4D2, giving 4 and D2; a shorter one is padded to 3, so 80 gives 0 and 50.
        Dim HEX_Value As String = Hex(txtPort.Text).PadLeft(3, "0"c)
        CHAR_S = Len(HEX_Value)


        If CHAR_S = 3 Then
            BYTE_ONE = "&h" & Mid(HEX_Value, 1, 1)
            BYTE_TWO = "&h" & Mid(HEX_Value, 2, 2)

        Else
            BYTE_ONE = "&h" & Mid(HEX_Value, 1, 2)
            BYTE_TWO = "&h" & Mid(HEX_Value, 3)

        End If


        Dim BYTE_1 As Integer = Val(BYTE_ONE)
        Dim BYTE_2 As Integer = Val(BYTE_TWO)

        sendBytes(12) = BYTE_1
        sendBytes(13) = BYTE_2
    End Sub 'Set_IP

End Class
