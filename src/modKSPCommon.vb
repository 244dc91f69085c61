'====================================================================
' 共通モジュール: コマンドライン, ログ, HEX変換, UDP送受信キュー
'====================================================================
Module modKSPCommon

    ''' <summary>
    ''' Shared across the program; the tests set it to 1 before sending or listening in UDP mode,
    ''' and nothing in this module reads it.
    ''' </summary>
    Public G_TCP_UDP As Integer                          '0:TCP 1:UDP
    Public KSD_Cmd() As String                           'KSD_Cmd(1)から引数
    Public Const G_MyLOGLevelAlways As Integer = 0       '常に書くログレベル

    ''' <summary>
    ''' Both stay empty until KSPLoggingInit_WithMainName runs, and until then the main log path
    ''' comes out as just .log in the current directory.
    ''' </summary>
    Dim Loc_LogMainName As String = ""
    Dim Loc_LogFolder As String = ""
    ''' <summary>
    ''' One lock for both log files: every write in this module to either file holds it, so two
    ''' threads never append to them at once.
    ''' </summary>
    Dim Loc_LogLock As New Object

    ''' <summary>
    ''' Filled by the UDP receive callback on a pool thread and drained by DoGetQueueDAT1, so every
    ''' use locks the queue itself.
    ''' </summary>
    Dim Loc_QueueDAT1 As New Queue(Of String)

    '============================================================
    Public Function KSPGetCommandLine() As Integer
        ' KSD_Cmd(0) is the program itself, so the arguments start at KSD_Cmd(1).
        KSD_Cmd = Environment.GetCommandLineArgs()
        ' UBound equals the count of arguments: with two arguments the array has three items and 2
        ' comes back; with none, 0.
        Return UBound(KSD_Cmd)
    End Function

    '============================================================
    Public Sub KSPLoggingInit_WithMainName(ByVal sMainName As String)
        Loc_LogMainName = sMainName
        Try
            Loc_LogFolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Log")
            ' CreateDirectory does nothing if the folder already exists; any failure is swallowed,
            ' and the log writers then fail quietly too.
            Directory.CreateDirectory(Loc_LogFolder)
        Catch ex As Exception
        End Try
    End Sub

    '============================================================
    Public Sub KSPWrite_Logging(ByVal iLevel As Integer, ByVal iKind As Integer, ByVal sMsg As String)
        Dim sFile As String
        Try
            ' A line reads as date and time to the millisecond, then level and kind in brackets,
            ' then the message; errors are swallowed so logging never throws back to its caller.
            sFile = Path.Combine(Loc_LogFolder, Loc_LogMainName + ".log")
            SyncLock Loc_LogLock
                File.AppendAllText(sFile, Now.ToString("yyyy/MM/dd HH:mm:ss.fff") + _
                    ":[" + iLevel.ToString + "][" + iKind.ToString + "]:" + sMsg + vbCrLf)
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

    '============================================================
    Public Sub DoLog1_DayOfMonth(ByVal sMsg As String)
        Dim sFile As String
        Try
            ' Named by day of month, 01 to 31, so on the 15th the file ends in _15.log and the
            ' same file comes round again on every 15th.
            sFile = Path.Combine(Loc_LogFolder, Loc_LogMainName + "_" + Now.ToString("dd") + ".log")
            SyncLock Loc_LogLock
                ' A file of the same day last month is begun afresh, so at most one month stays.
                If File.Exists(sFile) AndAlso File.GetLastWriteTime(sFile).Date <> Today Then
                    File.Delete(sFile)
                End If
                ' Only the time is stamped, since each file holds a single day.
                File.AppendAllText(sFile, DoRetNowTime4LogEtc() + ":" + sMsg + vbCrLf)
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

    '============================================================
    Public Function DoRetNowTime4LogEtc() As String
        Return Now.ToString("HH:mm:ss.fff")
    End Function

    '============================================================
    Public Function DoRetHex_ByByte(ByVal bytData() As Byte, ByVal iSize As Integer) As String
        ' Only the first iSize bytes are converted, each to two upper-case digits: 0 gives 00 and
        ' 255 gives FF.
        Dim sbHex As New System.Text.StringBuilder(iSize * 2)
        Dim i As Integer
        For i = 0 To iSize - 1
            sbHex.Append(bytData(i).ToString("X2"))
        Next i
        Return sbHex.ToString
    End Function

    '============================================================
    Public Function DoRetValHex(ByVal sHex As String) As Integer
        ' Val reads the &H prefix as hexadecimal, so FF gives 255.
        Return CInt(Val("&H" + sHex))
    End Function

    '============================================================
    Public Function DoRetChrFromHex(ByVal sHex As String) As String
        Dim sbChr As New System.Text.StringBuilder
        ' One character per byte of the hex, so an odd last digit is dropped, as in the sends.
        For Each bytOne As Byte In DoRetBytesFromHex(sHex)
            sbChr.Append(ChrW(bytOne))
        Next
        Return sbChr.ToString
    End Function

    '============================================================
    Private Function DoRetBytesFromHex(ByVal sHex As String) As Byte()
        ' Integer division drops an odd last digit: 41424 gives length 2 and bytes 41 and 42; an
        ' empty string gives an empty array.
        Dim iLen As Integer = sHex.Length \ 2
        Dim bytData(iLen - 1) As Byte
        Dim i As Integer
        For i = 0 To iLen - 1
            bytData(i) = DoRetValHex(sHex.Substring(i * 2, 2))
        Next i
        Return bytData
    End Function

    '            U    D    P
    '*****************************************************************************
    Public Sub KSPUDP_Send_BINHEX(ByVal sHex As String, ByVal sHost As String, ByVal iPort As Integer)
        Dim bytData() As Byte
        Try
            bytData = DoRetBytesFromHex(sHex)
            ' A client is made and disposed for each call, so each call sends exactly one
            ' datagram.
            Using objUdpClient As New UdpClient()
                objUdpClient.Send(bytData, bytData.Length, sHost, iPort)
            End Using
        Catch ex As Exception
            KSPWrite_Logging(G_MyLOGLevelAlways, 2, "KSPUDP_Send_BINHEX:例外エラー:" + ex.Message)
        End Try
    End Sub

    '============================================================
    Public Sub KSPUDP_RecvAsync(ByVal iPort As Integer)
        Dim objUdpClient As UdpClient
        Try
            objUdpClient = New UdpClient(iPort)
            ' The client travels as the async state, which is the callback's only way back to it.
            objUdpClient.BeginReceive(AddressOf DoUDPRecvCallback, objUdpClient)
        Catch ex As Exception
            KSPWrite_Logging(G_MyLOGLevelAlways, 2, "KSPUDP_RecvAsync:例外エラー:" + ex.Message)
        End Try
    End Sub

    Private Sub DoUDPRecvCallback(ByVal ar As IAsyncResult)
        Dim objUdpClient As UdpClient = CType(ar.AsyncState, UdpClient)
        Dim objRemoteEP As IPEndPoint = Nothing
        Dim bytData() As Byte
        Try
            bytData = objUdpClient.EndReceive(ar, objRemoteEP)
            ' Each datagram becomes one hex string, so datagram boundaries and arrival order are
            ' kept in the queue.
            SyncLock Loc_QueueDAT1
                Loc_QueueDAT1.Enqueue(DoRetHex_ByByte(bytData, bytData.Length))
            End SyncLock
            ' Receiving is re-armed only after the enqueue, so only one receive is outstanding at
            ' a time.
            objUdpClient.BeginReceive(AddressOf DoUDPRecvCallback, objUdpClient)
        Catch ex As Exception
            KSPWrite_Logging(G_MyLOGLevelAlways, 2, "DoUDPRecvCallback:例外エラー:" + ex.Message)
        End Try
    End Sub

    '============================================================
    Public Function DoRetQueueDAT1Cnt() As Integer
        SyncLock Loc_QueueDAT1
            Return Loc_QueueDAT1.Count
        End SyncLock
    End Function

    Public Function DoGetQueueDAT1() As String
        SyncLock Loc_QueueDAT1
            ' Dequeue throws on an empty queue, so DoRetQueueDAT1Cnt is to be checked first; that
            ' check and this one take the lock separately.
            Return Loc_QueueDAT1.Dequeue()
        End SyncLock
    End Function

End Module
