'====================================================================
' ジョブが頼る規則: HEX変換, 日別ログ
'====================================================================
<Collection("Forms")>
Public Class RuleTests

    <Fact>
    Public Sub Hex_OddLastDigitDroppedAndBytesOver7F()
        ' Only four of the five bytes are converted, and 80 and FF keep two digits each.
        Assert.Equal("007F80FF", DoRetHex_ByByte(New Byte() {&H0, &H7F, &H80, &HFF, &H41}, 4))
        Assert.Equal(255, DoRetValHex("FF"))
        ' 41424 has five digits, so the trailing 4 is dropped; below, FF becomes the character
        ' U+00FF.
        Assert.Equal("AB", DoRetChrFromHex("41424"))
        Assert.Equal(ChrW(&HFF), DoRetChrFromHex("FF"))

        Using objPeer As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            ' The trailing 7 is dropped from the UDP datagram as well.
            KSPUDP_Send_BINHEX("80FF7", "127.0.0.1", CType(objPeer.Client.LocalEndPoint, IPEndPoint).Port)
            objPeer.Client.ReceiveTimeout = 3000
            Assert.Equal(New Byte() {&H80, &HFF}, objPeer.Receive(Nothing))
        End Using

        Using frm As frmMain = DoShowMainForm()
            Dim objListener As TcpListener = DoStartPeer(frm)
            frm.txtMessage.Text = "80FF7"
            frm.btnSend.PerformClick()
            frm.btnDisConnect.PerformClick()
            Using objServer As TcpClient = objListener.AcceptTcpClient()
                ' Three bytes are asked for, but Disconnect closes the stream after two, which
                ' shows the TCP send drops the odd digit too.
                Assert.Equal(New Byte() {&H80, &HFF}, DoReadBytes(objServer, 3))
            End Using
            objListener.Stop()
        End Using
    End Sub

    <Fact>
    Public Sub DayOfMonthLog_BegunAfreshOnlyAfterAnotherDate()
        KSPLoggingInit_WithMainName("TCPUDPNET")
        Dim sFile As String = DoDayLogFile()
        File.WriteAllText(sFile, "last month" + vbCrLf)
        ' A write time a month back makes the file's date differ from today, so the first log
        ' deletes the file and the second, now dated today, appends.
        File.SetLastWriteTime(sFile, Now.AddMonths(-1))
        DoLog1_DayOfMonth("first today")
        DoLog1_DayOfMonth("second today")
        Dim sText As String = File.ReadAllText(sFile)
        Assert.DoesNotContain("last month", sText)
        Assert.Contains("first today", sText)
        Assert.Contains("second today", sText)
    End Sub

End Class
