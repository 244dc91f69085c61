'====================================================================
' テスト用: フォーム表示, メッセージポンプ, 空きポート, ピア
'====================================================================
Module TestHelp

    Public Function DoShowMainForm() As frmMain
        Dim frm As New frmMain
        frm.Show()
        ' Show raises Load; DoEvents then handles the messages queued by showing, before the test
        ' touches any control.
        Application.DoEvents()
        Return frm
    End Function

    ' Pumps the form's messages until bCond holds or iMs pass.
    Public Function DoWaitFor(ByVal bCond As Func(Of Boolean), Optional ByVal iMs As Integer = 3000) As Boolean
        Dim dtEnd As DateTime = Now.AddMilliseconds(iMs)
        Do
            Application.DoEvents()
            If bCond() Then Return True
            System.Threading.Thread.Sleep(10)
        Loop While Now < dtEnd
        ' One last check after the deadline, so a condition met during the final sleep still
        ' counts.
        Return bCond()
    End Function

    Public Function DoCountLines(ByVal lst As ListBox, ByVal sPart As String) As Integer
        Dim iCnt As Integer = 0
        For Each objItem As Object In lst.Items
            ' This is a substring match, so searching for <TCP Client Close> also counts the
            ' HasBeenClosed variant.
            If objItem.ToString.Contains(sPart) Then iCnt += 1
        Next
        Return iCnt
    End Function

    Public Function DoDayLogFile() As String
        ' This is the same name DoLog1_DayOfMonth builds for the main name TCPUDPNET, from today's
        ' day of month.
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Log", "TCPUDPNET_" + Now.ToString("dd") + ".log")
    End Function

    Public Function DoFreePort() As Integer
        Dim objListener As New TcpListener(IPAddress.Loopback, 0)
        objListener.Start()
        ' The system picks a free port, and stopping the listener releases it, leaving a port that
        ' nothing listens on.
        DoFreePort = CType(objListener.LocalEndpoint, IPEndPoint).Port
        objListener.Stop()
    End Function

    ' A TCP peer for the client side, and the form already pointed at it.
    Public Function DoStartPeer(ByVal frm As frmMain) As TcpListener
        ' Connections queue in the backlog until the test calls AcceptTcpClient.
        Dim objListener As New TcpListener(IPAddress.Loopback, 0)
        objListener.Start()
        frm.txtRemoteHost.Text = "127.0.0.1"
        frm.txtPortNo.Text = CType(objListener.LocalEndpoint, IPEndPoint).Port.ToString
        Return objListener
    End Function

    Public Function DoReadBytes(ByVal objClient As TcpClient, ByVal iLen As Integer) As Byte()
        Dim bytData(iLen - 1) As Byte
        Dim iGot As Integer = 0, iRead As Integer
        objClient.ReceiveTimeout = 3000
        Do While iGot < iLen
            ' This reads until iLen bytes have arrived or the peer closes and Read returns 0; the
            ' timeout makes Read throw instead of hanging.
            iRead = objClient.GetStream.Read(bytData, iGot, iLen - iGot)
            If iRead = 0 Then Exit Do
            iGot += iRead
        Loop
        ' The array is trimmed to what arrived, so a shorter array means the peer closed early.
        ReDim Preserve bytData(iGot - 1)
        Return bytData
    End Function

End Module

'====================================================================
' Every form that closes saves its port and host: the user's own are put back after the run.
<CollectionDefinition("Forms")>
Public Class FormsCollection
    Implements ICollectionFixture(Of SavedSettingsKeeper)
End Class

Public Class SavedSettingsKeeper
    Implements IDisposable

    ''' <summary>
    ''' These are read once when the fixture is built, before the collection's first test; if
    ''' nothing was saved, the defaults are written back on Dispose.
    ''' </summary>
    Dim Loc_sPort As String = GetSetting("UDPTOOL", "UDPNET", "Port", "50000")
    Dim Loc_sHost As String = GetSetting("UDPTOOL", "UDPNET", "RemoteHost", "localhost")

    Public Sub Dispose() Implements IDisposable.Dispose
        SaveSetting("UDPTOOL", "UDPNET", "Port", Loc_sPort)
        SaveSetting("UDPTOOL", "UDPNET", "RemoteHost", Loc_sHost)
    End Sub

End Class
