' A test tool that works as a TCP or UDP client and server. The mode is chosen at load and kept in
' G_TCP_UDP (0 for TCP, 1 for UDP). The listen side polls with the 100 ms tmrListen timer. The
' client side keeps one TCP connection open across sends and polls it with tmrTCPClient. Timers
' never read sockets directly: they write a marker string into an event text box, and that box's
' TextChanged handler does the work and clears the text again. Sent and received bytes travel as
' hex text and are shown as hex or characters depending on optDspHex.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Class frmMain

    Dim encUni As Encoding = System.Text.Encoding.GetEncoding("utf-16") 'ユニコード
    ''' <summary>
    ''' Used only by TCPListen_Send1, which encodes outgoing listen-side text as Shift-JIS.
    ''' </summary>
    Dim encSjis As Encoding = System.Text.Encoding.GetEncoding("shift-jis")
    Dim Loc_FirstTime As Long

    Private Const C_AUTO_TICKS_PER_SEC As Integer = 10 'tmrAuto(100ms)の1秒あたりのTick数

    ''' <summary>
    ''' Taken from txtPortNo2 by btnRcvStart, then used by both the TCP listener and the UDP receive
    ''' start.
    ''' </summary>
    Dim Loc_ListenPortNo1 As Integer         '指定ポート
    ''' <summary>
    ''' Reset to 0 each time an automatic send fires; it is compared against Loc_ClientInterval.
    ''' </summary>
    Dim Loc_AutoTickCount As Integer         '0から+1しています
    ''' <summary>
    ''' Number of 100 ms ticks to wait between automatic sends.
    ''' </summary>
    Dim Loc_ClientInterval As Integer

    Const C_ME As String = "TCPUDPNET"
    Const C_TITLE_TCP As String = "TCP/IP Client/Server"
    Const C_TITLE_UDP As String = "UDP/IP Client/Server"

    '            受    信    ル    ー    チ    ン
    '***************************************************************** TCP/IP ***********
    Dim Loc_TcpListenerOpenFlag1 As Integer = 0
    ''' <summary>
    ''' 1 while an accepted connection is held in Loc_objTcpListenClient1.
    ''' </summary>
    Dim Loc_TcpListenConnectFlag1 As Integer = 0
    Dim Loc_objTcpListener1 As TcpListener = Nothing
    Dim Loc_objTcpListenClient1 As TcpClient = Nothing
    ''' <summary>
    ''' Fetched on the first read in txtEventListen_TextChanged and reset to Nothing whenever the
    ''' accepted client is closed.
    ''' </summary>
    Dim Loc_objNetworkStream1 As NetworkStream = Nothing

    '----------------------------------------------------
    Const C_EVENT1 As String = "#EVENT1#"
    Const C_TCP_EVENT As String = "#TCPEVENT#"

    '             ク   ラ  イ   ア   ン   ト    ル    ー    チ    ン
    '*****************************************************************************
    Dim Loc_TCPClientOpenFlag As Integer = 0
    Dim Loc_TCPIPClientAdr As String
    Dim Loc_TCPClientPort As Integer
    Dim Loc_objTcpClient As TcpClient = Nothing
    ''' <summary>
    ''' Reset to Nothing on every open and close, so the next send takes the stream of the current
    ''' client.
    ''' </summary>
    Dim Loc_objNetStream As NetworkStream = Nothing

    ''' <summary>
    ''' VB sizes this by upper bound, so it holds 2049 bytes; every client read reuses it.
    ''' </summary>
    Dim Loc_bytReceiveBuffer(2048) As Byte

    ''' <summary>
    ''' Handles the Enter-key send. It uses the host and port boxes directly, and Val turns empty or
    ''' non-numeric port text into 0.
    ''' </summary>
    Private Sub SendMessage()


        Dim byt As Byte()

        Dim strHost As String
        Dim nPort As Integer
        Dim objTcpClient As TcpClient = Nothing
        Dim objNetworkStream As NetworkStream
        Dim strMessage As String

        strHost = Trim(txtRemoteHost.Text)

        nPort = Val(Trim(txtPortNo.Text))

        strMessage = Trim(txtMessage.Text)

        Try
            ' Enter sends the raw text as UTF-8, not hex-decoded like the Send button. In TCP mode
            ' each call opens and closes its own connection; in UDP mode it sends one datagram.
            byt = System.Text.Encoding.UTF8.GetBytes(strMessage)
            If G_TCP_UDP = 0 Then
                objTcpClient = New TcpClient(strHost, nPort)

                objNetworkStream = objTcpClient.GetStream
                objNetworkStream.Write(byt, 0, byt.Length)
            Else
                Using objUdpClient As New UdpClient()
                    objUdpClient.Send(byt, byt.Length, strHost, nPort)
                End Using
            End If

            DoDispClient("SENT:" + strMessage)

        Catch ex As Exception
            DoDispClient(ex.Message)
        End Try
        ' Runs after success or failure. If the TcpClient constructor threw, the variable is still
        ' Nothing and nothing is closed.
        If objTcpClient IsNot Nothing Then objTcpClient.Close()

    End Sub

    Private Sub DoInitScreen()
        lstListen.Items.Clear()
        lstClient.Items.Clear()

        ' Hex display is the default. Port 50000 and host localhost are used when no value was
        ' saved under these keys, which are the same keys FormClosing writes.
        optDspHex.Checked = True
        optDspASCII.Checked = False
        txtPortNo.Text = GetSetting("UDPTOOL", "UDPNET", "Port", "50000")
        txtRemoteHost.Text = GetSetting("UDPTOOL", "UDPNET", "RemoteHost", "localhost")

        ' The title depends on G_TCP_UDP, so this must run after the mode is chosen in
        ' frmMain_Load.
        DoDispTitle()

    End Sub

    Private Sub DoDispTitle()
        If G_TCP_UDP = 0 Then
            Text = C_TITLE_TCP
        Else
            Text = C_TITLE_UDP
        End If
    End Sub

    Private Sub txtMessage_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtMessage.KeyPress
        If e.KeyChar = ControlChars.Cr Then
            SendMessage()
            ' Marking the key handled keeps the text box from processing Enter itself.
            e.Handled = True
        End If

    End Sub


    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        SaveSetting("UDPTOOL", "UDPNET", "Port", txtPortNo.Text)
        SaveSetting("UDPTOOL", "UDPNET", "RemoteHost", txtRemoteHost.Text)

    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim iCnt As Integer

        Me.Top = 0 : Me.Left = 0

        KSPLoggingInit_WithMainName(C_ME)
        ' TCP is the default. Only a first command-line item equal to "UDP" switches to UDP mode.
        G_TCP_UDP = 0

        iCnt = KSPGetCommandLine()
        If iCnt > 0 Then
            If KSD_Cmd(1) = "UDP" Then G_TCP_UDP = 1
        End If

        ' The screen setup comes last so the title reflects the mode just chosen.
        DoInitScreen()

    End Sub

    Private Sub btnEnd_Click(sender As Object, e As EventArgs) Handles btnEnd.Click
        ' Close raises FormClosing, which saves the settings; End then stops the process without
        ' closing sockets or timers one by one.
        Me.Close() : End
    End Sub

    Private Sub btnRcvStart_Click(sender As Object, e As EventArgs) Handles btnRcvStart.Click

        txtPortNo2.Text = txtPortNo2.Text.Trim
        Loc_ListenPortNo1 = Val(txtPortNo2.Text)
        ' Val gives 0 for empty or non-numeric text, so such input is rejected here along with
        ' negative numbers.
        If Loc_ListenPortNo1 < 1 Then
            MsgBox("正しいポート番号を指定してください。", MsgBoxStyle.Critical, Me.Text)
            Exit Sub
        End If
        ' Disabling the button keeps a second listener from being opened on the same port.
        btnRcvStart.Enabled = False

        If G_TCP_UDP = 0 Then
            TCPListen_Open1()
        Else
            ' In UDP mode the receive is started by KSPUDP_RecvAsync, and the timer only pulls
            ' queued data. In TCP mode TCPListen_Open1 starts the same timer itself.
            KSPUDP_RecvAsync(Loc_ListenPortNo1)
            tmrListen.Interval = 100
            tmrListen.Start()
        End If

    End Sub

    Private Sub btnSend_Click(sender As Object, e As EventArgs) Handles btnSend.Click
        Dim sDataA As String
        Dim iPortNo As Integer

        ' Disabled for the whole send. Application.DoEvents inside the TCP send can let an Auto
        ' tick run, and txtEventAuto_TextChanged clicks Send only while the button is enabled.
        btnSend.Enabled = False

        sDataA = txtMessage.Text

        If G_TCP_UDP = 0 Then   'is TCP
            ' The message box is expected to hold hex digits here, unlike the Enter path, which
            ' sends the raw text.
            DoSendTCP1_Bin(sDataA)
        Else
            iPortNo = Val(txtPortNo.Text.Trim)
            KSPUDP_Send_BINHEX(sDataA, txtRemoteHost.Text, iPortNo)
        End If

        btnSend.Enabled = True

    End Sub

    Private Sub btnDisConnect_Click(sender As Object, e As EventArgs) Handles btnDisConnect.Click
        DoTCPClientClose()
    End Sub

    Private Sub btnContStart_Click(sender As Object, e As EventArgs) Handles btnContStart.Click

        btnContStart.Enabled = False
        ' The button caption holds the mode. In Auto mode the message, host and port boxes are
        ' read-only so every timed send uses the same values, and Disconnect is blocked.
        If btnContStart.Text = "Auto" Then
            btnContStart.Text = "Stop"
            ' With an interval of 0, the first tick finds the count not below 0 and sends at once.
            Loc_ClientInterval = 0
            tmrAuto.Interval = 100
            tmrAuto.Enabled = True
            btnSend.Enabled = True
            btnDisConnect.Enabled = False
            txtMessage.ReadOnly = True
            txtRemoteHost.ReadOnly = True
            txtPortNo.ReadOnly = True
        Else
            btnContStart.Text = "Auto"
            tmrAuto.Enabled = False
            btnSend.Enabled = True
            btnDisConnect.Enabled = True

            txtMessage.ReadOnly = False
            txtRemoteHost.ReadOnly = False
            txtPortNo.ReadOnly = False
        End If
        btnContStart.Enabled = True


    End Sub

    ''' <summary>
    ''' Runs every 100 ms. For UDP it shows at most one queued item per tick. For TCP it handles new
    ''' connections and, while one is held, arms txtEventListen so its handler drains the stream.
    ''' </summary>
    Private Sub tmrListen_Tick(sender As Object, e As EventArgs) Handles tmrListen.Tick
        Dim iRet As Integer
        Dim sDataR As String

        '-----------------------------------------------------------------------
        If G_TCP_UDP Then   'is udp
            iRet = DoRetQueueDAT1Cnt()
            If iRet < 1 Then Exit Sub

            sDataR = DoGetQueueDAT1()
            Call DoDispListen_RcvData(sDataR)
            Exit Sub
        End If
        '-----------------------------------------------------------------------
        Try
            If Loc_TcpListenerOpenFlag1 = 0 Then Exit Sub

            ' With no pending connection and none held, there is nothing to do. A pending
            ' connection replaces the held one: the old client is closed first, and
            ' AcceptTcpClient returns at once because Pending was True.
            If Loc_objTcpListener1.Pending() = False Then
                If Loc_TcpListenConnectFlag1 = 0 Then Exit Sub
            Else
                If Loc_TcpListenConnectFlag1 = 1 Then TCPListenClient_Close1()
                Loc_objTcpListenClient1 = Loc_objTcpListener1.AcceptTcpClient()
                Loc_TcpListenConnectFlag1 = 1
            End If

            If Loc_TcpListenConnectFlag1 = 1 Then

                ' The marker is written only when the box is empty; setting identical text would
                ' not raise TextChanged, and the handler clears the box after each run.
                If txtEventListen.Text = "" Then txtEventListen.Text = C_EVENT1

            End If
        Catch ex As Exception
            ' Err.Description reflects the exception caught by this handler.
            KSPWrite_Logging(G_MyLOGLevelAlways, 2, "frmMain:tmrTCP_Tick:例外エラー:" + Err.Description)
            DoDispListen("ERR[" + Err.Description + "]")
        End Try

    End Sub

    ''' <summary>
    ''' Drains whatever the accepted client has sent. Each Read of up to 2049 bytes is converted to
    ''' hex and shown as its own RCV line, so one message may appear as several lines.
    ''' </summary>
    Private Sub txtEventListen_TextChanged(sender As Object, e As EventArgs) Handles txtEventListen.TextChanged
        Dim stream_buffer(2048) As Byte
        Dim iSize As Integer
        Dim sDataR As String

        If txtEventListen.Text = "" Then Exit Sub

        If txtEventListen.Text <> C_EVENT1 Then
            txtEventListen.Text = ""
            Exit Sub
        End If

        ' Connected reports the state as of the last socket operation, so a closed peer is seen
        ' here only after an I/O has noticed it.
        If Loc_objTcpListenClient1.Connected = False Then
            TCPListenClient_Close1()
            txtEventListen.Text = ""
            Exit Sub
        End If

        Try
            If Loc_objNetworkStream1 Is Nothing Then
                Loc_objNetworkStream1 = Loc_objTcpListenClient1.GetStream()
            End If

            Do
                If Loc_objNetworkStream1.DataAvailable Then

                    iSize = Loc_objNetworkStream1.Read(stream_buffer, 0, stream_buffer.Length)

                    If iSize > 0 Then
                        sDataR = DoRetHex_ByByte(stream_buffer, iSize)
                        Call DoDispListen_RcvData(sDataR)
                    End If

                Else

                    ' A NetworkStream's ReadTimeout defaults to infinite (-1), which is nonzero,
                    ' so the loop ends as soon as no data is waiting.
                    If Loc_objNetworkStream1.ReadTimeout <> 0 Then
                        Exit Do
                    End If

                End If
            Loop

        Catch ex As Exception
            KSPWrite_Logging(G_MyLOGLevelAlways, 2, "frmMain:txtEvent1_TextChanged:例外エラー:" + ex.Message)
            DoDispListen("ERR[" + ex.Message + "]")
        End Try
        ' Clearing raises TextChanged again, but the empty check at the top ends that call.
        txtEventListen.Text = ""

    End Sub

    ''' <summary>
    ''' Every 100 ms while a client connection is open, this arms txtEventTCPClient so
    ''' DoTCPClient_DataReceive runs from its TextChanged handler.
    ''' </summary>
    Private Sub tmrTCPClient_Tick(sender As Object, e As EventArgs) Handles tmrTCPClient.Tick

        If txtEventTCPClient.Text <> C_TCP_EVENT Then
            txtEventTCPClient.Text = C_TCP_EVENT
        End If

    End Sub

    Private Sub txtEventTCPClient_TextChanged(sender As Object, e As EventArgs) Handles txtEventTCPClient.TextChanged
        If txtEventTCPClient.Text = "" Then Exit Sub

        If txtEventTCPClient.Text <> C_TCP_EVENT Then
            txtEventTCPClient.Text = ""
            Exit Sub
        End If

        DoTCPClient_DataReceive()
        txtEventTCPClient.Text = ""

    End Sub

    Private Sub tmrAuto_Tick(sender As Object, e As EventArgs) Handles tmrAuto.Tick

        Loc_AutoTickCount += 1
        If Loc_AutoTickCount < Loc_ClientInterval Then Exit Sub

        Loc_AutoTickCount = 0
        ' The timer ticks every 100 ms, so seconds are multiplied by 10 to get a tick count. For
        ' example "3" gives 30 ticks, which is 3 s. The value is read when a send fires and
        ' applies to the next wait. Auto sets Loc_ClientInterval to 0, so the first tick after Auto
        ' sends at once.
        Loc_ClientInterval = CInt(Val(txtINTERVAL.Text)) * C_AUTO_TICKS_PER_SEC

        ' This sets off txtEventAuto_TextChanged, which does the actual send.
        If txtEventAuto.Text <> C_TCP_EVENT Then
            txtEventAuto.Text = C_TCP_EVENT
        End If

    End Sub

    Private Sub txtEventAuto_TextChanged(sender As Object, e As EventArgs) Handles txtEventAuto.TextChanged
        If txtEventAuto.Text = "" Then Exit Sub

        If txtEventAuto.Text <> C_TCP_EVENT Then
            txtEventAuto.Text = ""
            Exit Sub
        End If

        ' PerformClick runs the Send button's handler only when the button is enabled; the check
        ' here skips ticks that arrive while a send is still running.
        If btnSend.Enabled Then btnSend.PerformClick()
        txtEventAuto.Text = ""

    End Sub

    '             受    信    ル    ー    チ    ン
    '***************************************************************** TCP/IP ***********
    Private Sub TCPListen_Send1(sMsg As String)
        Dim sdata As Byte()
        Try

            ' The displayed length counts characters, so for Shift-JIS text it can differ from the
            ' number of bytes written.
            sdata = encSjis.GetBytes(sMsg)

            ' Loc_objNetworkStream1 is fetched only in txtEventListen_TextChanged. Before that has
            ' run, this Write throws and the error is shown.
            Loc_objNetworkStream1.Write(sdata, 0, sdata.Length)
            DoDispListen("Send:[" + sMsg.Length.ToString + "][" + sMsg + "]")

        Catch ex As Exception
            KSPWrite_Logging(G_MyLOGLevelAlways, 2, "TCPListen_Send1:例外エラー:" + Err.Description)
            DoDispListen("ERR[" + Err.Description + "]")
        End Try
    End Sub

    Private Sub TCPListen_Send1_ByteByHex(sHexMsg As String)
        Dim data(256) As Byte
        Dim iCnt As Integer
        Dim i As Integer
        Try
            iCnt = 0
            ' Each pair of hex digits becomes one byte: "0A1B" gives 10 and 27 with iCnt 2. With
            ' an odd length the last single digit stands alone, so "ABC" gives 171 and 12.
            For i = 1 To sHexMsg.Length Step 2
                ' The buffer holds 257 bytes, so more than 514 hex characters overruns it and ends
                ' in the handler. Val yields 0 for non-hex pairs.
                data(iCnt) = Val("&H" + Mid(sHexMsg, i, 2))
                iCnt += 1
            Next i

            Loc_objNetworkStream1.Write(data, 0, iCnt)

        Catch ex As Exception
            KSPWrite_Logging(G_MyLOGLevelAlways, 2, "frmMain:TCPListen_Send1_ByteByHex):例外エラー:" + Err.Description)
            DoDispListen("ERR[" + Err.Description + "]")
        End Try
    End Sub

    Private Sub TCPListen_Open1()
        Try

            ' IPAddress.Any accepts connections on every local interface.
            Loc_objTcpListener1 = New TcpListener(IPAddress.Any, Loc_ListenPortNo1)
            Loc_objTcpListener1.Start()

            Loc_objTcpListenClient1 = Nothing

            ' Set only after Start succeeds, so a bind failure leaves the timer stopped and the
            ' flag at 0.
            Loc_TcpListenerOpenFlag1 = 1

            tmrListen.Interval = 100
            tmrListen.Start()

        Catch ex As Exception
            Loc_TcpListenerOpenFlag1 = 0
            KSPWrite_Logging(G_MyLOGLevelAlways, 2, "frmMain:TCPListen_Open1:例外エラー:" + Err.Description)
            DoDispListen("ERR[" + Err.Description + "]")
        End Try

    End Sub

    Private Sub TCPListen_Close1()

        ' The accepted client is closed before the listener. Errors are swallowed so the flags and
        ' timer are reset in every case.
        If Loc_TcpListenConnectFlag1 = 1 Then
            Try
                Loc_objTcpListenClient1.Close()
                Loc_objTcpListenClient1 = Nothing
                Loc_objNetworkStream1 = Nothing
            Catch ex As Exception
            End Try
            Loc_TcpListenConnectFlag1 = 0
        End If

        If Loc_TcpListenerOpenFlag1 Then
            Try
                Loc_objTcpListener1.Stop()
                Loc_objTcpListener1 = Nothing
            Catch ex As Exception
            End Try
            tmrListen.Stop()
            Loc_TcpListenerOpenFlag1 = 0
        End If

    End Sub

    ''' <summary>
    ''' Called when a new connection replaces the held one, or when the held one reports it is no
    ''' longer connected.
    ''' </summary>
    Private Sub TCPListenClient_Close1()

        Try
            Loc_objTcpListenClient1.Close()
            Loc_objTcpListenClient1 = Nothing
            Loc_objNetworkStream1 = Nothing
        Catch ex As Exception
        End Try
        ' Reset even if Close threw, for example when no client was held.
        Loc_TcpListenConnectFlag1 = 0

    End Sub

    Private Sub DoTCPOpen1()

        Loc_TCPIPClientAdr = txtRemoteHost.Text
        Loc_TCPClientPort = Val(txtPortNo.Text)

        ' Only one client connection is kept, so an open one is closed before reconnecting.
        If Loc_TCPClientOpenFlag = 1 Then DoTCPClientClose()

        DoDispTextClient("<TCP Client Open>")

        Try
            Loc_objTcpClient = New TcpClient()
            ' Connect blocks until it connects or fails, so the flag is already set when this
            ' method returns after success.
            Loc_objTcpClient.Connect(Loc_TCPIPClientAdr, Loc_TCPClientPort)
            Loc_objNetStream = Nothing
            Loc_TCPClientOpenFlag = 1
            tmrTCPClient.Interval = 100
            tmrTCPClient.Enabled = True

        Catch ex As Exception
            ' The reason is shown, and the socket that failed to connect is released.
            DoDispTextClient("ERR[" + ex.Message + "]")
            If Loc_objTcpClient IsNot Nothing Then Loc_objTcpClient.Close()
        End Try

    End Sub

    '============================================================
    Private Sub DoTCPClientClose()
        ' The receive timer is stopped first so no read runs against a client being closed.
        tmrTCPClient.Enabled = False

        If Loc_TCPClientOpenFlag = 0 Then
            DoDispTextClient("<TCP Client Close>----HasBeenClosed")
            Exit Sub
        End If

        DoDispTextClient("<TCP Client Close>")
        Try
            Loc_objTcpClient.Close()

            Loc_objTcpClient = Nothing

            Loc_objNetStream = Nothing

        Catch ex As Exception

        End Try
        Loc_TCPClientOpenFlag = 0
    End Sub

    '============================================================
    Private Sub DoTCPClient_DataReceive()
        Dim iSize As Integer, sDataR As String

        ' Without an open connection there is nothing to read.
        If Loc_TCPClientOpenFlag = 0 Then Exit Sub

        Try
            Do
                ' Reads until no data is waiting. A default infinite ReadTimeout is nonzero and
                ' ends the call. Any exception closes the connection, which also stops the receive
                ' timer.
                If Loc_objNetStream.DataAvailable Then

                    iSize = Loc_objNetStream.Read(Loc_bytReceiveBuffer, 0, Loc_bytReceiveBuffer.Length)

                    sDataR = DoRetHex_ByByte(Loc_bytReceiveBuffer, iSize)
                    ' The hex or character format is chosen inside DoDispClient_SndRcvData from
                    ' optDspHex.
                    If optDspHex.Checked Then
                        DoDispClient_RcvData(sDataR)
                    Else
                        DoDispClient_RcvData(sDataR)
                    End If
                Else
                    If Loc_objNetStream.ReadTimeout <> 0 Then
                        Exit Sub
                    End If
                End If
                ' Lets the form process other messages between reads.
                Application.DoEvents()
            Loop

        Catch ex As Exception
            DoTCPClientClose()
            Exit Sub
        End Try


    End Sub

    '============================================================
    Private Function DoSendTCP1_Bin(ByVal buff As String) As Integer
        Dim iRet As Integer
        iRet = DoSendTCPClient_Bin_Sub(buff)

        If iRet Then
            iRet = DoSendTCPClient_Bin_Sub(buff)
        End If
        Return iRet
    End Function
    Private Function DoSendTCPClient_Bin_Sub(ByVal buff As String) As Integer
        Dim intPolCnt As Integer

        DoSendTCPClient_Bin_Sub = 0

        If Loc_TCPClientOpenFlag Then
            If Loc_objTcpClient.Connected = False Then DoTCPClientClose()
        End If

        ' DoTCPOpen1 is synchronous, so on success the poll exits on its first pass. After a
        ' failed open it runs all 10000 DoEvents passes.
        If Loc_TCPClientOpenFlag = 0 Then
            DoTCPOpen1()

            For intPolCnt = 1 To 10000
                Application.DoEvents()
                If Loc_TCPClientOpenFlag = 1 Then Exit For
            Next intPolCnt
            Application.DoEvents()
        End If

        Try

            If Loc_objNetStream Is Nothing Then
                ' If the open failed, GetStream on the unconnected client throws, and the handler
                ' returns -1.
                Loc_objNetStream = Loc_objTcpClient.GetStream()
            End If

            If optDspHex.Checked Then
                DoDispClient_SndData(buff)
            Else
                DoDispClient_SndData(buff)
            End If

            '---- TCPクライアントにデータを送信する
            '-----------------
            Dim iLoc_a As Integer
            Dim iLen As Integer
            ' Two hex digits make one byte, so "48656C" is sent as the three bytes 72, 101 and
            ' 108. An odd trailing digit is dropped, and only iLen bytes of the iLen+1 array are
            ' written.
            iLen = buff.Length \ 2

            Dim sendbtData(iLen) As Byte
            For iLoc_a = 1 To iLen
                sendbtData(iLoc_a - 1) = DoRetValHex(buff.Substring((iLoc_a - 1) * 2, 2))
            Next iLoc_a
            Loc_objNetStream.Write(sendbtData, 0, iLen)
            Loc_objNetStream.Flush()

        Catch ex As Exception
            DoDispTextClient("<DoSendTCP1_Bin_Sub Err>")
            DoTCPClientClose()  'CLOSE
            DoSendTCPClient_Bin_Sub = -1
        End Try

    End Function

    ''' <summary>
    ''' The text counterpart of DoSendTCP1_Bin, with the same single retry and return values.
    ''' </summary>
    Private Function DoSendTCPClient(ByVal buff As String) As Integer
        Dim iRet As Integer
        iRet = DoSendTCPClient_Sub(buff)

        If iRet Then
            iRet = DoSendTCPClient_Sub(buff)
        End If
        Return iRet
    End Function

    Private Function DoSendTCPClient_Sub(ByVal buff As String) As Integer
        Dim sendbtData() As Byte, intPolCnt As Integer

        DoSendTCPClient_Sub = 0

        If Loc_TCPClientOpenFlag Then
            If Loc_objTcpClient.Connected = False Then DoTCPClientClose()
        End If

        If Loc_TCPClientOpenFlag = 0 Then
            DoTCPOpen1()

            For intPolCnt = 1 To 10000
                Application.DoEvents()
                If Loc_TCPClientOpenFlag = 1 Then Exit For
            Next intPolCnt
            Application.DoEvents()
        End If


        Try

            Loc_objNetStream = Loc_objTcpClient.GetStream()

            ' Encoding.Default is the runtime's default encoding, so the bytes for non-ASCII text
            ' depend on the platform.
            sendbtData = System.Text.Encoding.Default.GetBytes(buff)

            DoDispTextClient("Send:[" + buff + "]")

            '---- TCPクライアントにデータを送信する
            Loc_objNetStream.Write(sendbtData, 0, sendbtData.Length)

        Catch ex As Exception
            DoDispTextClient("<DoSendTCP1_Sub Err>")
            DoTCPClientClose()  'CLOSE
            DoSendTCPClient_Sub = -1
        End Try

    End Function

    '============================================================
    Public Sub DoDispListen(ByVal sMsg As String)

        ' Once the list passes 5000 lines it is emptied entirely before the next line is added.
        ' Each line is also written to the daily log with a "2:" prefix.
        If Me.lstListen.Items.Count > 5000 Then
            Me.lstListen.Items.Clear()
        End If

        Me.lstListen.Items.Add(DoRetNowTime4LogEtc() + ":" + sMsg)

        DoLog1_DayOfMonth("2:" + sMsg)

        ' Selecting the last item keeps the newest line in view.
        lstListen.SetSelected(lstListen.Items.Count - 1, True)

    End Sub
    '============================================================
    Public Sub DoDispListen_RcvData(ByVal sSndRcv As String)
        Call DoDispListen_SndRcvData("RCV", sSndRcv)
    End Sub
    '============================================================
    Public Sub DoDispListen_SndRcvData(ByVal sTitle As String, ByVal sSndRcv As String)
        Dim sDataL As String
        Dim iLoc_WorkLen As Integer, iLenChr As Integer
        Dim sOutChr As String

        sDataL = ""

        Try

            If optDspHex.Checked Then
                ' In hex mode the length shown is the byte count, so "48656C" is shown as [3]. In
                ' character mode it is the character count after DoRetChrFromHex.
                iLoc_WorkLen = sSndRcv.Length \ 2
                sDataL = sTitle + "[" + iLoc_WorkLen.ToString + "][" + sSndRcv + "]"
            Else
                sOutChr = DoRetChrFromHex(sSndRcv)
                iLenChr = sOutChr.Length
                sDataL = sTitle + "[" + iLenChr.ToString + "][" + sOutChr + "]"
            End If

        Catch ex As Exception

        End Try

        ' If the conversion throws, the line shown holds only the time prefix.
        Call DoDispListen(sDataL)

    End Sub
    '============================================================
    Public Sub DoDispClient(ByVal str As String)
        Dim s As String

        ' The client list is cleared past 1000 lines. Unlike the listen side, the timestamped line
        ' itself is what gets logged.
        If Me.lstClient.Items.Count > 1000 Then
            Me.lstClient.Items.Clear()
        End If

        s = DoRetNowTime4LogEtc() + ":" + str

        Me.lstClient.Items.Add(s)

        lstClient.SetSelected(lstClient.Items.Count - 1, True)
        'App Privateログに書く

        DoLog1_DayOfMonth(s)

    End Sub

    '============================================================
    Public Sub DoDispTextClient(ByVal sMsg As String)
        ' A CrLf is appended to status text before it is shown and logged.
        DoDispClient(sMsg & vbCrLf)
    End Sub

    '============================================================
    Public Sub DoDispClient_SndData(ByVal sSndRcv As String)
        Call DoDispClient_SndRcvData("SND", sSndRcv)
    End Sub
    '============================================================
    Public Sub DoDispClient_RcvData(ByVal sSndRcv As String)
        Call DoDispClient_SndRcvData("RCV", sSndRcv)
    End Sub
    '============================================================
    Public Sub DoDispClient_SndRcvData(ByVal sTitle As String, ByVal sSndRcv As String)
        Dim sDataL As String
        Dim iLoc_WorkLen As Integer, iLenChr As Integer
        Dim sOutChr As String

        sDataL = ""

        Try

            If optDspHex.Checked Then
                ' The same layout as the listen side: the byte count in hex mode, the character
                ' count otherwise.
                iLoc_WorkLen = sSndRcv.Length \ 2
                sDataL = sTitle + "[" + iLoc_WorkLen.ToString + "][" + sSndRcv + "]"
            Else
                sOutChr = DoRetChrFromHex(sSndRcv)
                iLenChr = sOutChr.Length
                sDataL = sTitle + "[" + iLenChr.ToString + "][" + sOutChr + "]"
            End If

        Catch ex As Exception

        End Try

        Call DoDispClient(sDataL)

    End Sub
    '============================================================


End Class
