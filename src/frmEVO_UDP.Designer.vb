Partial Class frmEVO_UDP
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents chkBit As System.Windows.Forms.CheckBox
    Friend WithEvents txtIP As System.Windows.Forms.TextBox
    Friend WithEvents txtLog As System.Windows.Forms.TextBox
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents txtSocket As System.Windows.Forms.TextBox
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lbReceived As System.Windows.Forms.ListBox
    Friend WithEvents lbSend As System.Windows.Forms.ListBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.chkBit = New System.Windows.Forms.CheckBox()
        Me.txtIP = New System.Windows.Forms.TextBox()
        Me.txtLog = New System.Windows.Forms.TextBox()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.txtSocket = New System.Windows.Forms.TextBox()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lbReceived = New System.Windows.Forms.ListBox()
        Me.lbSend = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'chkBit
        '
        Me.chkBit.Location = New System.Drawing.Point(192, 8)
        Me.chkBit.Name = "chkBit"
        Me.chkBit.TabIndex = 0
        Me.chkBit.Text = "CheckBox1"
        '
        'txtIP
        '
        Me.txtIP.Enabled = False
        Me.txtIP.Location = New System.Drawing.Point(160, 112)
        Me.txtIP.Name = "txtIP"
        Me.txtIP.TabIndex = 1
        Me.txtIP.Text = ""
        '
        'txtLog
        '
        Me.txtLog.Enabled = False
        Me.txtLog.Location = New System.Drawing.Point(0, 280)
        Me.txtLog.Multiline = True
        Me.txtLog.Name = "txtLog"
        Me.txtLog.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtLog.Size = New System.Drawing.Size(448, 152)
        Me.txtLog.TabIndex = 2
        Me.txtLog.Text = "INFORMATION"
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(16, 8)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.TabIndex = 3
        Me.btnStart.Text = "Start"
        '
        'txtSocket
        '
        Me.txtSocket.Location = New System.Drawing.Point(160, 184)
        Me.txtSocket.Name = "txtSocket"
        Me.txtSocket.TabIndex = 4
        Me.txtSocket.Text = "1234"
        '
        'btnStop
        '
        Me.btnStop.Location = New System.Drawing.Point(104, 8)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.TabIndex = 5
        Me.btnStop.Text = "Stop"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(32, 184)
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Listen Port"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 112)
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "From IP"
        '
        'txtPort
        '
        Me.txtPort.Enabled = False
        Me.txtPort.Location = New System.Drawing.Point(160, 40)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.TabIndex = 8
        Me.txtPort.Text = ""
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(16, 40)
        Me.Label3.Name = "Label3"
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "From Port"
        '
        'lbReceived
        '
        Me.lbReceived.Location = New System.Drawing.Point(304, 40)
        Me.lbReceived.Name = "lbReceived"
        Me.lbReceived.Size = New System.Drawing.Size(120, 160)
        Me.lbReceived.TabIndex = 10
        '
        'lbSend
        '
        Me.lbSend.Location = New System.Drawing.Point(464, 40)
        Me.lbSend.Name = "lbSend"
        Me.lbSend.Size = New System.Drawing.Size(120, 160)
        Me.lbSend.TabIndex = 12
        '
        'frmEVO_UDP
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(704, 454)
        Me.Controls.Add(Me.lbSend)
        Me.Controls.Add(Me.lbReceived)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtPort)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnStop)
        Me.Controls.Add(Me.txtSocket)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.txtLog)
        Me.Controls.Add(Me.txtIP)
        Me.Controls.Add(Me.chkBit)
        Me.Name = "frmEVO_UDP"
        Me.Text = "EVO_UDP Server"
        Me.ResumeLayout(False)

    End Sub

End Class
