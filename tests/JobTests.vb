'====================================================================
' 利用者の各操作を frmMain から通す
'====================================================================
<Collection("Forms")>
Public Class JobTests

    <Fact>
    Public Sub OpensInTcpModeWithSavedSettings()
        ' These keys hold the form's saved port and host; SavedSettingsKeeper puts the user's own
        ' values back after the run.
        SaveSetting("UDPTOOL", "UDPNET", "Port", "50123")
        SaveSetting("UDPTOOL", "UDPNET", "RemoteHost", "host-saved")
        Using frm As frmMain = DoShowMainForm()
            ' The form is expected to open with this title, with hex display selected and the
            ' saved values filled in.
            Assert.Equal("TCP/IP Client/Server", frm.Text)
            Assert.True(frm.optDspHex.Checked)
            Assert.Equal("50123", frm.txtPortNo.Text)
            Assert.Equal("host-saved", frm.txtRemoteHost.Text)
        End Using
    End Sub

    <Fact>
    Public Sub UdpModeSendsOneDatagram()
        ' Binding to port 0 lets the system choose a free port, which is then read back from
        ' LocalEndPoint.
        Using objPeer As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0)), frm As frmMain = DoShowMainForm()
            ' G_TCP_UDP is shared module state, not a form field, so setting it to 1 here switches
            ' the send to UDP.
            G_TCP_UDP = 1
            frm.txtRemoteHost.Text = "127.0.0.1"
            frm.txtPortNo.Text = CType(objPeer.Client.LocalEndPoint, IPEndPoint).Port.ToString
            frm.txtMessage.Text = "414243"
            frm.btnSend.PerformClick()
            ' Without a timeout Receive would block forever if nothing came; with it the test
            ' fails after three seconds.
            objPeer.Client.ReceiveTimeout = 3000
            ' The hex 414243 is expected to arrive as three raw bytes in one datagram.
            Assert.Equal(New Byte() {&H41, &H42, &H43}, objPeer.Receive(Nothing))
        End Using
    End Sub

    <Fact>
    Public Sub TcpClientSendsOnOneConnectionAndShowsReply()
        Using frm As frmMain = DoShowMainForm()
            Dim objListener As TcpListener = DoStartPeer(frm)
            frm.txtMessage.Text = "414243"
            ' Both sends happen before the accept; the connection waits in the listener's backlog
            ' until then.
            frm.btnSend.PerformClick()
            frm.btnSend.PerformClick()
            Using objServer As TcpClient = objListener.AcceptTcpClient()
                ' Six bytes on one accepted socket and a single Open line show that the second
                ' send reused the first connection.
                Assert.Equal(New Byte() {&H41, &H42, &H43, &H41, &H42, &H43}, DoReadBytes(objServer, 6))
                Assert.Equal(1, DoCountLines(frm.lstClient, "<TCP Client Open>"))
                Assert.Equal(2, DoCountLines(frm.lstClient, "SND[3][414243]"))

                objServer.GetStream.Write(New Byte() {&H44, &H45}, 0, 2)
                ' The reply shows up later, so DoWaitFor pumps messages until the RCV line
                ' appears.
                Assert.True(DoWaitFor(Function() DoCountLines(frm.lstClient, "RCV[2][4445]") = 1))
            End Using
            objListener.Stop()
        End Using
    End Sub

    <Fact>
    Public Sub NoServerShowsErrorsWithoutCrash()
        Using frm As frmMain = DoShowMainForm()
            frm.txtRemoteHost.Text = "127.0.0.1"
            frm.txtPortNo.Text = DoFreePort().ToString
            frm.btnSend.PerformClick()
            ' Nothing listens on a free port, so the connect fails: each click is expected to give
            ' two error lines and no SND line.
            Assert.Equal(2, DoCountLines(frm.lstClient, "<DoSendTCP1_Bin_Sub Err>"))
            Assert.Equal(0, DoCountLines(frm.lstClient, "SND["))
        End Using
    End Sub

    <Fact>
    Public Sub DisconnectThenNextSendConnectsAnew()
        Using frm As frmMain = DoShowMainForm()
            Dim objListener As TcpListener = DoStartPeer(frm)
            frm.txtMessage.Text = "41"
            frm.btnSend.PerformClick()
            frm.btnDisConnect.PerformClick()
            ' The second Disconnect finds the client already closed; DoCountLines matches
            ' substrings, so the count of 2 holds one plain close line and one HasBeenClosed line.
            frm.btnDisConnect.PerformClick()
            Assert.Equal(1, DoCountLines(frm.lstClient, "<TCP Client Close>----HasBeenClosed"))
            Assert.Equal(2, DoCountLines(frm.lstClient, "<TCP Client Close>"))

            frm.btnSend.PerformClick()
            ' The backlog holds the closed first connection and the new one, and only the second
            ' carries the byte.
            Using objFirst As TcpClient = objListener.AcceptTcpClient(), objSecond As TcpClient = objListener.AcceptTcpClient()
                Assert.Equal(New Byte() {&H41}, DoReadBytes(objSecond, 1))
            End Using
            Assert.Equal(2, DoCountLines(frm.lstClient, "<TCP Client Open>"))
            objListener.Stop()
        End Using
    End Sub

    <Fact>
    Public Sub EnterSendsTextAsUtf8AndCloses()
        Using frm As frmMain = DoShowMainForm()
            Dim objListener As TcpListener = DoStartPeer(frm)
            ' In UTF-8 this text is 12 bytes: six ASCII bytes plus three for each of the two CJK
            ' characters.
            Dim bytWant() As Byte = System.Text.Encoding.UTF8.GetBytes("hello 送信")
            frm.txtMessage.Text = "hello 送信"
            DoPressEnter(frm)
            Using objServer As TcpClient = objListener.AcceptTcpClient()
                ' Asking for one byte more than expected returns only when the form closes the
                ' connection, so this proves the close and that nothing else was sent.
                Assert.Equal(bytWant, DoReadBytes(objServer, bytWant.Length + 1))
            End Using
            Assert.Equal(1, DoCountLines(frm.lstClient, "SENT:hello 送信"))
            Assert.Contains("SENT:hello 送信", File.ReadAllText(DoDayLogFile()))
            objListener.Stop()

            ' No server there: the error is shown in the list, and nothing says SENT.
            frm.txtPortNo.Text = DoFreePort().ToString
            ' The connect now fails: the error becomes the second item in the list, and no new
            ' SENT line appears.
            DoPressEnter(frm)
            Assert.Equal(1, DoCountLines(frm.lstClient, "SENT:"))
            Assert.Equal(2, frm.lstClient.Items.Count)

            ' UDP mode: one datagram.
            Using objPeer As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
                G_TCP_UDP = 1
                frm.txtPortNo.Text = CType(objPeer.Client.LocalEndPoint, IPEndPoint).Port.ToString
                DoPressEnter(frm)
                objPeer.Client.ReceiveTimeout = 3000
                ' In UDP mode the same UTF-8 bytes arrive as one datagram.
                Assert.Equal(bytWant, objPeer.Receive(Nothing))
            End Using
            Assert.Equal(2, DoCountLines(frm.lstClient, "SENT:hello 送信"))
        End Using
    End Sub

    ' Enter in the message box: the text box raises KeyPress as a typed key does.
    Private Sub DoPressEnter(ByVal frm As frmMain)
        ' OnKeyPress is protected on Control, so reflection calls it; ControlChars.Cr is the
        ' character the Enter key produces.
        GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(frm.txtMessage, New Object() {New KeyPressEventArgs(ControlChars.Cr)})
    End Sub

    <Fact>
    Public Sub TcpListenShowsBytesAndNewClientReplacesOld()
        Using frm As frmMain = DoShowMainForm()
            Dim iPort As Integer = DoFreePort()
            frm.txtPortNo2.Text = iPort.ToString
            frm.btnRcvStart.PerformClick()
            ' The button is expected to turn off once listening has started.
            Assert.False(frm.btnRcvStart.Enabled)
            Using objFirst As New TcpClient("127.0.0.1", iPort)
                objFirst.GetStream.Write(New Byte() {&H41, &H42, &H43}, 0, 3)
                Assert.True(DoWaitFor(Function() DoCountLines(frm.lstListen, "RCV[3][414243]") = 1))
                ' A second client connects while the first is still open, and its byte must still
                ' be shown.
                Using objSecond As New TcpClient("127.0.0.1", iPort)
                    objSecond.GetStream.Write(New Byte() {&H44}, 0, 1)
                    Assert.True(DoWaitFor(Function() DoCountLines(frm.lstListen, "RCV[1][44]") = 1))
                End Using
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub NonNumericListenPortShowsErrorAndOpensNothing()
        Dim sDialog As String = Nothing
        Using frm As frmMain = DoShowMainForm(), tmrClose As New System.Windows.Forms.Timer
            ' The message box is modal: this timer ticks inside it, notes its caption and closes it.
            AddHandler tmrClose.Tick, Sub()
                                          For Each frmOpen As Form In Application.OpenForms
                                              If frmOpen IsNot frm Then sDialog = frmOpen.Text : frmOpen.Close() : Exit For
                                          Next
                                      End Sub
            tmrClose.Interval = 100
            tmrClose.Start()
            frm.txtPortNo2.Text = "abc"
            frm.btnRcvStart.PerformClick()
            tmrClose.Stop()
            ' The box's caption is expected to be the form's title, and the button stays enabled
            ' so listening can be tried again.
            Assert.Equal("TCP/IP Client/Server", sDialog)
            Assert.True(frm.btnRcvStart.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub UdpReceiveShowsDatagramsInArrivalOrder()
        Using frm As frmMain = DoShowMainForm(), objPeer As New UdpClient()
            Dim iPort As Integer = DoFreePort()
            G_TCP_UDP = 1
            frm.txtPortNo2.Text = iPort.ToString
            frm.btnRcvStart.PerformClick()
            ' Three datagrams of 1, 2 and 3 bytes, sent in that order.
            For Each sData As String In {"A", "BC", "DEF"}
                objPeer.Send(System.Text.Encoding.ASCII.GetBytes(sData), sData.Length, "127.0.0.1", iPort)
            Next
            Assert.True(DoWaitFor(Function() DoCountLines(frm.lstListen, "RCV[") = 3))
            ' Each datagram becomes one line with its length and hex, in arrival order.
            Assert.Contains("RCV[1][41]", frm.lstListen.Items(0).ToString)
            Assert.Contains("RCV[2][4243]", frm.lstListen.Items(1).ToString)
            Assert.Contains("RCV[3][444546]", frm.lstListen.Items(2).ToString)
        End Using
    End Sub

    <Fact>
    Public Sub AsciiAndHexDisplay()
        Using frm As frmMain = DoShowMainForm()
            Dim objListener As TcpListener = DoStartPeer(frm)
            frm.txtMessage.Text = "414243"
            frm.optDspASCII.PerformClick()
            frm.btnSend.PerformClick()
            frm.optDspHex.PerformClick()
            frm.btnSend.PerformClick()
            ' ASCII display shows the same three bytes as ABC, and the length is still counted in
            ' bytes.
            Assert.Equal(1, DoCountLines(frm.lstClient, "SND[3][ABC]"))
            Assert.Equal(1, DoCountLines(frm.lstClient, "SND[3][414243]"))
            objListener.Stop()
        End Using
    End Sub

    <Fact>
    Public Sub AutoSendsAtOnceThenEveryIntervalAndStops()
        Using frm As frmMain = DoShowMainForm()
            Dim objListener As TcpListener = DoStartPeer(frm)
            frm.txtMessage.Text = "41"
            ' The waits below, under one second for the first send and up to three for the second,
            ' fit an interval counted in seconds.
            frm.txtINTERVAL.Text = "2"
            frm.btnContStart.PerformClick()
            Assert.Equal("Stop", frm.btnContStart.Text)
            ' While auto-sending, the message, host and port cannot be edited.
            Assert.True(frm.txtMessage.ReadOnly And frm.txtRemoteHost.ReadOnly And frm.txtPortNo.ReadOnly)
            Assert.True(DoWaitFor(Function() DoCountLines(frm.lstClient, "SND[") = 1, 1000))
            Assert.True(DoWaitFor(Function() DoCountLines(frm.lstClient, "SND[") = 2, 3000))
            frm.btnContStart.PerformClick()
            Assert.Equal("Auto", frm.btnContStart.Text)
            Assert.False(frm.txtMessage.ReadOnly Or frm.txtRemoteHost.ReadOnly Or frm.txtPortNo.ReadOnly)

            ' Auto again sends at once, not after what was left of the last wait.
            frm.btnContStart.PerformClick()
            Assert.True(DoWaitFor(Function() DoCountLines(frm.lstClient, "SND[") = 3, 1000))
            frm.btnContStart.PerformClick()
            objListener.Stop()
        End Using
    End Sub

    <Fact>
    Public Sub ClosingSavesPortAndHostForNextStart()
        Using frm As frmMain = DoShowMainForm()
            frm.txtPortNo.Text = "50999"
            frm.txtRemoteHost.Text = "host-closed"
            ' Closing saves the values, and the next form reads them back.
            frm.Close()
        End Using
        Using frm As frmMain = DoShowMainForm()
            Assert.Equal("50999", frm.txtPortNo.Text)
            Assert.Equal("host-closed", frm.txtRemoteHost.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ListLinesAndCaughtErrorsGoToLogs()
        Dim sLogDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Log")
        ' Port 0 on any address takes a free port and holds it, so listening on that port fails.
        Dim objBusy As New TcpListener(IPAddress.Any, 0)
        objBusy.Start()
        Using frm As frmMain = DoShowMainForm()
            frm.txtPortNo2.Text = CType(objBusy.LocalEndpoint, IPEndPoint).Port.ToString
            frm.btnRcvStart.PerformClick()
            Assert.Equal(1, DoCountLines(frm.lstListen, "ERR["))
            ' The main log is expected to carry the caught error, naming TCPListen_Open1.
            Assert.Contains("TCPListen_Open1", File.ReadAllText(Path.Combine(sLogDir, "TCPUDPNET.log")))
            ' Split into at most four pieces, a list line that starts with an HH:mm:ss.fff stamp
            ' leaves its message, with its own colons kept, in piece 3; that message must also be
            ' in the day log.
            Assert.Contains(frm.lstListen.Items(0).ToString.Split(New Char() {":"c}, 4)(3),
                            File.ReadAllText(DoDayLogFile()))
            objBusy.Stop()
        End Using
    End Sub

End Class
