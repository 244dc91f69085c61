<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.btnSend = New System.Windows.Forms.Button()
        Me.txtRemoteHost = New System.Windows.Forms.TextBox()
        Me.txtMessage = New System.Windows.Forms.TextBox()
        Me.lstClient = New System.Windows.Forms.ListBox()
        Me.txtPortNo = New System.Windows.Forms.TextBox()
        Me.pnlLISTEN = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.optDspASCII = New System.Windows.Forms.RadioButton()
        Me.optDspHex = New System.Windows.Forms.RadioButton()
        Me.btnRcvStart = New System.Windows.Forms.Button()
        Me.txtPortNo2 = New System.Windows.Forms.TextBox()
        Me.lstListen = New System.Windows.Forms.ListBox()
        Me.btnEnd = New System.Windows.Forms.Button()
        Me.btnContStart = New System.Windows.Forms.Button()
        Me.lblHost = New System.Windows.Forms.Label()
        Me.txtINTERVAL = New System.Windows.Forms.TextBox()
        Me.tmrListen = New System.Windows.Forms.Timer(Me.components)
        Me.txtEventListen = New System.Windows.Forms.TextBox()
        Me.txtEventAuto = New System.Windows.Forms.TextBox()
        Me.txtEventTCPClient = New System.Windows.Forms.TextBox()
        Me.tmrTCPClient = New System.Windows.Forms.Timer(Me.components)
        Me.tmrAuto = New System.Windows.Forms.Timer(Me.components)
        Me.btnDisConnect = New System.Windows.Forms.Button()
        Me.pnlLISTEN.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnSend
        '
        Me.btnSend.BackColor = System.Drawing.Color.Black
        Me.btnSend.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnSend.ForeColor = System.Drawing.Color.White
        Me.btnSend.Location = New System.Drawing.Point(414, 23)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Size = New System.Drawing.Size(58, 23)
        Me.btnSend.TabIndex = 0
        Me.btnSend.Text = "送信"
        Me.btnSend.UseVisualStyleBackColor = False
        '
        'txtRemoteHost
        '
        Me.txtRemoteHost.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtRemoteHost.Location = New System.Drawing.Point(6, 3)
        Me.txtRemoteHost.Name = "txtRemoteHost"
        Me.txtRemoteHost.Size = New System.Drawing.Size(128, 19)
        Me.txtRemoteHost.TabIndex = 1
        Me.txtRemoteHost.Text = "localhost"
        '
        'txtMessage
        '
        Me.txtMessage.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtMessage.Location = New System.Drawing.Point(6, 25)
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.Size = New System.Drawing.Size(409, 19)
        Me.txtMessage.TabIndex = 3
        Me.txtMessage.Text = "30303136574743533232303030303030"
        '
        'lstClient
        '
        Me.lstClient.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lstClient.ForeColor = System.Drawing.Color.White
        Me.lstClient.FormattingEnabled = True
        Me.lstClient.HorizontalScrollbar = True
        Me.lstClient.ItemHeight = 12
        Me.lstClient.Location = New System.Drawing.Point(6, 47)
        Me.lstClient.Name = "lstClient"
        Me.lstClient.Size = New System.Drawing.Size(524, 136)
        Me.lstClient.TabIndex = 4
        '
        'txtPortNo
        '
        Me.txtPortNo.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtPortNo.Location = New System.Drawing.Point(134, 3)
        Me.txtPortNo.Name = "txtPortNo"
        Me.txtPortNo.Size = New System.Drawing.Size(49, 19)
        Me.txtPortNo.TabIndex = 9
        Me.txtPortNo.Text = "50000"
        Me.txtPortNo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'pnlLISTEN
        '
        Me.pnlLISTEN.Controls.Add(Me.GroupBox1)
        Me.pnlLISTEN.Controls.Add(Me.btnRcvStart)
        Me.pnlLISTEN.Controls.Add(Me.txtPortNo2)
        Me.pnlLISTEN.Controls.Add(Me.lstListen)
        Me.pnlLISTEN.Location = New System.Drawing.Point(5, 189)
        Me.pnlLISTEN.Name = "pnlLISTEN"
        Me.pnlLISTEN.Size = New System.Drawing.Size(527, 264)
        Me.pnlLISTEN.TabIndex = 10
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.optDspASCII)
        Me.GroupBox1.Controls.Add(Me.optDspHex)
        Me.GroupBox1.Location = New System.Drawing.Point(7, -4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(189, 38)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        '
        'optDspASCII
        '
        Me.optDspASCII.AutoSize = True
        Me.optDspASCII.ForeColor = System.Drawing.Color.White
        Me.optDspASCII.Location = New System.Drawing.Point(94, 14)
        Me.optDspASCII.Name = "optDspASCII"
        Me.optDspASCII.Size = New System.Drawing.Size(76, 16)
        Me.optDspASCII.TabIndex = 1
        Me.optDspASCII.TabStop = True
        Me.optDspASCII.Text = "ASCII表示"
        Me.optDspASCII.UseVisualStyleBackColor = True
        '
        'optDspHex
        '
        Me.optDspHex.AutoSize = True
        Me.optDspHex.ForeColor = System.Drawing.Color.White
        Me.optDspHex.Location = New System.Drawing.Point(7, 14)
        Me.optDspHex.Name = "optDspHex"
        Me.optDspHex.Size = New System.Drawing.Size(69, 16)
        Me.optDspHex.TabIndex = 0
        Me.optDspHex.TabStop = True
        Me.optDspHex.Text = "HEX表示"
        Me.optDspHex.UseVisualStyleBackColor = True
        '
        'btnRcvStart
        '
        Me.btnRcvStart.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnRcvStart.ForeColor = System.Drawing.Color.White
        Me.btnRcvStart.Location = New System.Drawing.Point(440, 7)
        Me.btnRcvStart.Name = "btnRcvStart"
        Me.btnRcvStart.Size = New System.Drawing.Size(85, 24)
        Me.btnRcvStart.TabIndex = 11
        Me.btnRcvStart.Text = "受信OPEN"
        Me.btnRcvStart.UseVisualStyleBackColor = False
        '
        'txtPortNo2
        '
        Me.txtPortNo2.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtPortNo2.Location = New System.Drawing.Point(390, 10)
        Me.txtPortNo2.Name = "txtPortNo2"
        Me.txtPortNo2.Size = New System.Drawing.Size(51, 19)
        Me.txtPortNo2.TabIndex = 10
        Me.txtPortNo2.Text = "50000"
        Me.txtPortNo2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lstListen
        '
        Me.lstListen.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lstListen.ForeColor = System.Drawing.Color.White
        Me.lstListen.FormattingEnabled = True
        Me.lstListen.HorizontalScrollbar = True
        Me.lstListen.ItemHeight = 12
        Me.lstListen.Location = New System.Drawing.Point(6, 35)
        Me.lstListen.Name = "lstListen"
        Me.lstListen.Size = New System.Drawing.Size(518, 220)
        Me.lstListen.TabIndex = 5
        '
        'btnEnd
        '
        Me.btnEnd.BackColor = System.Drawing.Color.Red
        Me.btnEnd.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnEnd.ForeColor = System.Drawing.Color.White
        Me.btnEnd.Location = New System.Drawing.Point(472, 0)
        Me.btnEnd.Name = "btnEnd"
        Me.btnEnd.Size = New System.Drawing.Size(61, 24)
        Me.btnEnd.TabIndex = 11
        Me.btnEnd.Text = "終了"
        Me.btnEnd.UseVisualStyleBackColor = False
        '
        'btnContStart
        '
        Me.btnContStart.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnContStart.ForeColor = System.Drawing.Color.White
        Me.btnContStart.Location = New System.Drawing.Point(344, 0)
        Me.btnContStart.Name = "btnContStart"
        Me.btnContStart.Size = New System.Drawing.Size(55, 24)
        Me.btnContStart.TabIndex = 12
        Me.btnContStart.Text = "Auto"
        Me.btnContStart.UseVisualStyleBackColor = False
        '
        'lblHost
        '
        Me.lblHost.AutoSize = True
        Me.lblHost.ForeColor = System.Drawing.Color.White
        Me.lblHost.Location = New System.Drawing.Point(233, 7)
        Me.lblHost.Name = "lblHost"
        Me.lblHost.Size = New System.Drawing.Size(69, 12)
        Me.lblHost.TabIndex = 5
        Me.lblHost.Text = "送信間隔(秒"
        '
        'txtINTERVAL
        '
        Me.txtINTERVAL.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtINTERVAL.Location = New System.Drawing.Point(317, 3)
        Me.txtINTERVAL.Name = "txtINTERVAL"
        Me.txtINTERVAL.Size = New System.Drawing.Size(26, 19)
        Me.txtINTERVAL.TabIndex = 14
        Me.txtINTERVAL.Text = "3"
        Me.txtINTERVAL.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'tmrListen
        '
        '
        'txtEventListen
        '
        Me.txtEventListen.Location = New System.Drawing.Point(2, 180)
        Me.txtEventListen.Name = "txtEventListen"
        Me.txtEventListen.Size = New System.Drawing.Size(14, 19)
        Me.txtEventListen.TabIndex = 12
        Me.txtEventListen.Visible = False
        '
        'txtEventAuto
        '
        Me.txtEventAuto.Location = New System.Drawing.Point(2, 155)
        Me.txtEventAuto.Name = "txtEventAuto"
        Me.txtEventAuto.Size = New System.Drawing.Size(14, 19)
        Me.txtEventAuto.TabIndex = 15
        Me.txtEventAuto.Visible = False
        '
        'txtEventTCPClient
        '
        Me.txtEventTCPClient.Location = New System.Drawing.Point(2, 130)
        Me.txtEventTCPClient.Name = "txtEventTCPClient"
        Me.txtEventTCPClient.Size = New System.Drawing.Size(14, 19)
        Me.txtEventTCPClient.TabIndex = 16
        Me.txtEventTCPClient.Visible = False
        '
        'tmrTCPClient
        '
        '
        'tmrAuto
        '
        '
        'btnDisConnect
        '
        Me.btnDisConnect.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnDisConnect.ForeColor = System.Drawing.Color.White
        Me.btnDisConnect.Location = New System.Drawing.Point(470, 23)
        Me.btnDisConnect.Name = "btnDisConnect"
        Me.btnDisConnect.Size = New System.Drawing.Size(63, 23)
        Me.btnDisConnect.TabIndex = 17
        Me.btnDisConnect.Text = "DisCon"
        Me.btnDisConnect.UseVisualStyleBackColor = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Gray
        Me.ClientSize = New System.Drawing.Size(539, 463)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnDisConnect)
        Me.Controls.Add(Me.txtEventTCPClient)
        Me.Controls.Add(Me.txtEventAuto)
        Me.Controls.Add(Me.txtEventListen)
        Me.Controls.Add(Me.txtINTERVAL)
        Me.Controls.Add(Me.btnContStart)
        Me.Controls.Add(Me.btnEnd)
        Me.Controls.Add(Me.pnlLISTEN)
        Me.Controls.Add(Me.txtPortNo)
        Me.Controls.Add(Me.lblHost)
        Me.Controls.Add(Me.lstClient)
        Me.Controls.Add(Me.txtMessage)
        Me.Controls.Add(Me.txtRemoteHost)
        Me.Controls.Add(Me.btnSend)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.Text = "TCP/IP Client/Server"
        Me.pnlLISTEN.ResumeLayout(False)
        Me.pnlLISTEN.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnSend As System.Windows.Forms.Button
    Friend WithEvents txtRemoteHost As System.Windows.Forms.TextBox
    Friend WithEvents txtMessage As System.Windows.Forms.TextBox
    Friend WithEvents lstClient As System.Windows.Forms.ListBox
    Friend WithEvents txtPortNo As System.Windows.Forms.TextBox
    Friend WithEvents pnlLISTEN As System.Windows.Forms.Panel
    Friend WithEvents lstListen As System.Windows.Forms.ListBox
    Friend WithEvents btnRcvStart As System.Windows.Forms.Button
    Friend WithEvents txtPortNo2 As System.Windows.Forms.TextBox
    Friend WithEvents btnEnd As Button
    Friend WithEvents btnContStart As Button
    Friend WithEvents lblHost As Label
    Friend WithEvents txtINTERVAL As TextBox
    Friend WithEvents tmrListen As Timer
    Friend WithEvents txtEventListen As TextBox
    Friend WithEvents txtEventAuto As TextBox
    Friend WithEvents txtEventTCPClient As TextBox
    Friend WithEvents tmrTCPClient As Timer
    Friend WithEvents tmrAuto As Timer
    Friend WithEvents btnDisConnect As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents optDspASCII As RadioButton
    Friend WithEvents optDspHex As RadioButton
End Class
