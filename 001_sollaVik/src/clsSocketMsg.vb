' Sends one text message over TCP to a set host and port, counting in-progress sends in a counter
' shared by all instances. pSendMessage connects, writes the message as UTF-8 with a line feed,
' closes the connection and waits for console input. On failure it shows a message box only when
' pbolMsgPut is True.
Option Explicit On
Imports System.Net.Sockets     '追加 常に表示
Imports System.Threading
Public Class clsSocketMsg
    Public pMsg As String = ""                 '画面 -> 入力
    Public pIpAddress As String = ""         'IPアドレス
    Public pPort As Integer = 65528
    Public pbolMsgPut As Boolean = False
    ' Shared by every send, so the threads of one send, each with its own object, count together.
    Public Shared pIntThreadCount As Integer
    Public pIntAllCount As Integer
    '----------------------------------------------------------------------------------------------------------------
    Public Sub pSendMessage()
        Dim strMsg As String = ""
        Dim tc As TcpClient = Nothing
        Try
            Interlocked.Increment(pIntThreadCount)
            'サーバーに接続する
            tc = New TcpClient(pIpAddress, pPort)

            'NetworkStreamを取得
            Dim ns As NetworkStream = tc.GetStream()

            'タイムアウトを10秒に設定
            ns.ReadTimeout = 10000
            ns.WriteTimeout = 10000

            'サーバーにデータを送信する
            'データを文字列から変換する
            Dim enc As System.Text.Encoding = System.Text.Encoding.UTF8
            ' With the line feed added, "abc" goes out as four bytes.
            Dim sendBytes As Byte() = enc.GetBytes(pMsg & vbLf)

            'データを送信する
            ns.Write(sendBytes, 0, sendBytes.Length)
            Console.WriteLine(pMsg)  '表示  
            '閉じる
            ns.Close()
            tc.Close()
            Console.WriteLine("切断しました。")

            'Enterが押されるまで待機する
            Console.ReadLine()
        Catch ex As Exception
            ' tc is still Nothing if the constructor failed to connect.
            If tc IsNot Nothing Then tc.Close()

            If pbolMsgPut = True Then
                strMsg = "pSendMessage.でエラーがありました."
                strMsg = strMsg & vbCrLf & " " & ex.Message
                strMsg = strMsg & vbCrLf & "のエラーがありました."
                System.Windows.Forms.MessageBox.Show(strMsg, "確認", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            End If
        End Try
        Thread.Sleep(100)

        ' This runs after both success and a caught error, so each increment gets its matching
        ' decrement.
        Interlocked.Decrement(pIntThreadCount)
    End Sub
End Class
