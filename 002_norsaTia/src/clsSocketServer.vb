Option Explicit On
Imports System.Net

Public Class clsSocketServer
    Private Const mTCP_IP_PORT As Integer = 65528
    ''' <summary>
    ''' Typed as Object, so the Server, Start, Stop and AcceptTcpClient calls on it are resolved
    ''' late, at run time.
    ''' </summary>
    Private mlistener As Object
    ''' <summary>
    ''' Set once pStartlistener has built a listener; pStoplistener calls stop only when this is
    ''' True.
    ''' </summary>
    Private mbolStartlistener As Boolean

    Public Sub New()
        mlistener = Nothing
        mbolStartlistener = False
    End Sub

    Public Sub pStartlistener()
        Try
            ' IPv6Any, together with IPv6Only set to 0 in pSocketStart, lets one socket accept
            ' both IPv4 and IPv6 clients.
            mlistener = New System.Net.Sockets.TcpListener(System.Net.IPAddress.IPv6Any, mTCP_IP_PORT)
            mbolStartlistener = True
        Catch ex As Exception
        End Try
    End Sub

    Public Sub pStoplistener()
        Try
            If mbolStartlistener = True Then
                mlistener.stop()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub pSocketStart()
        ' Each pass builds a new listener, takes one client, reads one message and stops the
        ' listener before the dialog opens, so no sender can connect until the dialog closes.
        Do
            Dim client As System.Net.Sockets.TcpClient = Nothing
            Try
                '1.listenするIPアドレスとポート番号を指定する
                pStartlistener()
                'すべてのインタフェースで待ち受ける
                mlistener.Server.SetSocketOption(System.Net.Sockets.SocketOptionLevel.IPv6, _
                    System.Net.Sockets.SocketOptionName.IPv6Only, 0)
                'Listenerを開始する
                mlistener.Start()

                '2.クライアントからの接続要求を受け入れるTcpClientを返す
                client = mlistener.AcceptTcpClient()
                '3.NetworkStreamを取得する
                Dim ns As System.Net.Sockets.NetworkStream = client.GetStream()

                '読み取り、書き込みのタイムアウトを10秒にする
                'デフォルトはInfiniteで、タイムアウトしない
                ns.ReadTimeout = 10000
                ns.WriteTimeout = 10000

                Dim enc As System.Text.Encoding = System.Text.Encoding.UTF8
                Dim bolDisconnected As Boolean = False
                Dim ms As New System.IO.MemoryStream()
                ' 256-byte chunk buffer; longer messages are joined together in ms.
                Dim resByteArray(255) As Byte
                Dim resSize As Integer = 0
                ' Reading ends only when no more data is waiting and the last byte of the latest
                ' chunk is LF; for example, "MSG@hi" plus LF arriving as one 7-byte read ends
                ' after one pass.
                Do
                    'データを受信する
                    resSize = ns.Read(resByteArray, 0, resByteArray.Length)
                    '受信したデータを蓄積する
                    If resSize = 0 Then
                        ' A read of 0 bytes means the peer closed; whatever was gathered so far is
                        ' still decoded and handled.
                        bolDisconnected = True
                        Exit Do
                    End If
                    ms.Write(resByteArray, 0, resSize)
                    '■まだ読み取れるデータがあるか、データの最後が\nでない時は、受信を続ける
                Loop While ns.DataAvailable OrElse resByteArray(resSize - 1) <> CByte(AscW(vbLf))

                '受信したデータを文字列に変換
                Dim resMsg As String = enc.GetString(ms.GetBuffer(), 0, CInt(ms.Length))
                ms.Close()
                client.Close()

                '末尾の\nを削除
                resMsg = resMsg.TrimEnd(vbLf)

                ' Stopped here so the next pass can create and start a fresh listener on the same
                ' port.
                mlistener.Stop()

                ' Text without the marker, in any letter case, is dropped silently; "msg@Hello"
                ' becomes "Hello", and "MSG@" alone becomes empty and is skipped by Continue Do.
                If resMsg.ToUpper.IndexOf("MSG@") > -1 Then
                    resMsg = System.Text.RegularExpressions.Regex.Replace(resMsg, "MSG@", "", _
                        System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                    If resMsg.Length = 0 Then Continue Do
                    Dim objFrmMsg As New frmMSG()
                    objFrmMsg.txtMsg.Text = resMsg
                    '画面中央に表示する
                    With objFrmMsg
                        ' Centres on the primary screen's working area, e.g. width 1920 and form
                        ' 400 gives Left 760.
                        .Left = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - .Width) / 2
                        .Top = (System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - .Height) / 2
                    End With
                    objFrmMsg.TopMost = True
                    pSetWindowPos2TopMost(objFrmMsg.Handle)
                    'FORM表示
                    objFrmMsg.ShowDialog()
                    ' ShowDialog blocks this loop until the form closes, by button or timer, so
                    ' messages are shown one at a time.
                    objFrmMsg.Dispose()
                End If
            Catch ex As System.IO.IOException
                '読み取りの失敗・タイムアウトは、その接続を切り、待ち受けを続ける
                client.Close()
                mlistener.Stop()
            Catch ex As Exception
                System.Console.WriteLine("エラーがありました.")
                System.Console.WriteLine(" " & ex.Message)
                ' Any other error ends the loop, and pSocketStart returns.
                Exit Do
            End Try
        Loop
    End Sub
End Class
