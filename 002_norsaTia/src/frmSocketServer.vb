' Runs a tray-resident window that controls a TCP message receiver on a separate thread. Load
' restores the startup checkbox from an ini file beside the executable, then overrides it with the
' registry auto-start state; Shown then either registers auto-run on a first run or hides itself
' and starts the server. The checkbox, the tray icon, the minimize button and a double-click on
' the title drive registration, visibility and shutdown. The server thread is created once by
' ThreadStartSocketServer through mSock, and Closed stops the listener, aborts that thread and
' saves the setting. SocketServer holds a listen loop that shows each message carrying the MSG@
' marker in a centered modal frmMSG.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Class frmSocketServer
    ''' <summary>
    ''' Set once Shown has run, or when a duplicate instance closes; until then
    ''' ChkStartUp_CheckedChanged ignores changes, so Load and GetSaveFormSetting can set the
    ''' checkbox without touching the registry.
    ''' </summary>
    Private mbolShown As Boolean = False '初回表示済みフラグ
    ''' <summary>
    ''' Reentrancy guard: ChkStartUp_CheckedChanged sets the checkbox itself to undo or confirm a
    ''' change, and this flag makes those nested events return at once.
    ''' </summary>
    Private mbolEvents As Boolean = False '変更イベントフラグ
    ''' <summary>
    ''' True only when GetSaveFormSetting found no ini file; Shown then registers auto-run and
    ''' starts the server without asking.
    ''' </summary>
    Private mbolFirstExecute As Boolean = False '初回起動フラグ
    ''' <summary>
    ''' Thread running mSock.pSocketStart, kept so Closed can abort it.
    ''' </summary>
    Private mThread As System.Threading.Thread = Nothing
    '　クラスのライブラリを取り込む
    Private mSock As New clsSocketServer()
    'スレッドでSocketServerを起動するフラグ
    Private mThreadStartSocketServer As Boolean = False
    ''' <summary>
    ''' Port the SocketServer listener binds to; Load also shows it in the window caption.
    ''' </summary>
    Private Const mTCP_IP_PORT As Integer = 65528 'カスタマー用　Std:55555

    '********************************************************************************
    'Summary  : ﾌｫｰﾑｸﾛｰｽﾞ
    '********************************************************************************
    Private Sub frmSocketServer_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' The tray icon is disposed first so it does not remain in the notification area after the
        ' form is gone.
        objNotifyIcon.Dispose()

        'フォームセーブ
        GetSaveFormSetting(eGetSave.eSave)

        ' Exceptions while stopping the listener or aborting the thread are swallowed so the close
        ' goes on.
        Try
            mSock.pStoplistener()

            ' The thread exists only if ThreadStartSocketServer ran; otherwise only the listener
            ' stop is attempted.
            If mThread Is Nothing Then
            Else
                'スレッドを強制終了する
                mThread.Abort()
            End If
            GC.Collect()
        Catch ex As Exception

        End Try

    End Sub


    '********************************************************************************
    'Summary  : ｺｰﾄﾞ実装
    '********************************************************************************
    Private Sub frmSocketServer_Load(ByVal sender As System.Object, _
                         ByVal e As System.EventArgs) _
                     Handles MyBase.Load
        ' Another copy is running: this one closes and leaves the handler. The flag keeps Shown,
        ' which Mono still raises, from pumping away the quit that Close posts.
        If (pAppPrevInstance() = eRetCode.ok) Then
            mbolShown = True
            Me.Close()
            Me.Dispose()
            Exit Sub
        End If
        ' The caption reads, for example, "PORT : 65528".
        Me.Text = "PORT : " & mTCP_IP_PORT
        'フォーム起動時の設定値取得
        GetSaveFormSetting(eGetSave.eGet)

        Call pRemoveTitleBarCloseButton(Me)

        '自動起動チェック
        pRetVal = pChkRegKey2AutoStart()
        ' Any result other than failed counts as registered, so the registry state overrides the
        ' ini value read just before; mbolShown is still False, so no registration event fires.
        If pRetVal = eRetCode.failed Then
            ChkStartUp.Checked = False
        Else
            ChkStartUp.Checked = True
        End If


        'フォーム位置セット
        Call SetWindowPosXY()

    End Sub

    '********************************************************************************
    'Summary  : ｺｰﾄﾞ実装
    '********************************************************************************
    Private Sub frmSocketServer_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        ' Runs once: mbolShown guards against later Shown events and is already True for a
        ' duplicate instance.
        If mbolShown = False Then
            ' First run (no ini file): auto-run is registered without asking; on failure the form
            ' stays visible with the box unchecked.
            If mbolFirstExecute = True Then
                pRetVal = pREGSet2AutoRun()
                If pRetVal = eRetCode.failed Then
                Else

                    Dim strMsg As String = "でんごん君の初期設定が完了しました."
                    ' Setting the checkbox here does not re-enter registration, because mbolShown
                    ' is still False.
                    ChkStartUp.Checked = True
                    'フォーム起動時の設定値保存(ＣｈｅｃｋＢｏｘ)
                    Call GetSaveFormSetting(eGetSave.eSave)

                    'Socketサーバー起動
                    ThreadStartSocketServer()

                    MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Me.Visible = False
                End If

            Else

                ' On later runs an unchecked box leaves the form visible and the server stopped
                ' until the user checks it.
                If ChkStartUp.Checked = False Then
                    '自動起動にチェックが無い場合フォームを表示して終わる

                Else
                    Me.Visible = False

                    'Socketサーバー起動
                    ThreadStartSocketServer()

                End If
            End If



            'フラグTrue
            mbolShown = True
            'イベント実行
            Call System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    '********************************************************************************
    'Summary  : ｺｰﾄﾞ実装
    '********************************************************************************

    Private Sub ChkStartUp_CheckedChanged(sender As Object, e As System.EventArgs) Handles ChkStartUp.CheckedChanged
        Dim ret As MsgBoxResult
        Dim strMsg As String

        ' Ignored before the first Shown and while this handler is already running; every path
        ' below resets the box through Checked, which raises this event again.
        If mbolShown = False Then Exit Sub
        If mbolEvents = True Then Exit Sub
        mbolEvents = True

        strMsg = "レジストリ登録に失敗しました."
        'チェックがあれば自動起動登録
        If ChkStartUp.Checked = True Then
            ' Checking registers auto-run and, on success, starts the server (a repeated start is
            ' ignored by ThreadStartSocketServer) and hides the form.
            pRetVal = pREGSet2AutoRun()
            If (pRetVal = eRetCode.ok) Then
                strMsg = "自動実行に登録し" & vbCrLf & "でんごん君を起動しました."
                MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) '終了メッセージ　変更可能
                'Socketサーバー起動
                ThreadStartSocketServer()
                Me.Visible = False
            Else
                strMsg = "レジストリ登録に失敗しました."
                MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' On failure the box is unchecked; the nested event returns at once because
                ' mbolEvents is set.
                ChkStartUp.Checked = False
            End If
        Else
            'チェックを外すと自動起動登録解除
            strMsg = "自動起動を解除します."
            strMsg = strMsg & vbCrLf & "よろしいですか?"
            ret = MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            ' Answering No restores the check. Unchecking only removes the registry entry; a
            ' running server keeps running.
            If (ret = MsgBoxResult.No) Then
                ChkStartUp.Checked = True
            Else
                pRetVal = pREGDel2AutoRun()
                If (pRetVal = eRetCode.ok) Then
                    ChkStartUp.Checked = False
                Else
                    ChkStartUp.Checked = True

                    strMsg = "レジストリ登録削除に失敗しました."
                    MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
        End If

        ' Cleared only at the end so that the resets above stay suppressed.
        mbolEvents = False
    End Sub

    '********************************************************************************
    'Summary  : ｺｰﾄﾞ実装
    '********************************************************************************
    Private Sub objNotifyIcon_Click(sender As Object, e As System.EventArgs) Handles objNotifyIcon.Click
        ' A tray click toggles the window; TopMost and DoEvents before showing bring it in front
        ' of other windows.
        If Visible = True Then
            Visible = False
        Else
            Me.TopMost = True
            Call System.Windows.Forms.Application.DoEvents()
            Visible = True
        End If
    End Sub

    '********************************************************************************
    'Summary  : ｺｰﾄﾞ実装
    '********************************************************************************
    Private Sub cmdMin_Click(sender As Object, e As System.EventArgs) Handles cmdMin.Click
        ' Hides rather than minimizes; the tray icon click is the way back.
        Visible = False
    End Sub

    '********************************************************************************
    'Summary  : ｺｰﾄﾞ実装
    '********************************************************************************
    Private Sub lblTitle_DoubleClick(sender As Object, e As System.EventArgs) Handles lblTitle.DoubleClick
        Dim ret As MsgBoxResult
        Dim strMsg As String

        '終了確認メッセージ
        strMsg = "でんごん君を終了します."
        strMsg = strMsg & vbCrLf & "よろしいですか?"
        ret = MessageBox.Show(Me, strMsg, "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        ' No keeps the application running; Yes closes the form, which runs the Closed cleanup.
        If (ret = MsgBoxResult.No) Then
            Exit Sub
        End If

        Call Close()
    End Sub

    '********************************************************************************
    'Summary  : ｺｰﾄﾞ実装
    '********************************************************************************
    Private Sub GetSaveFormSetting(ByVal bolGet As eGetSave)
        Dim strAppPath As String
        Dim lngWork As Integer
        Dim strKeyValue As String
        Dim strSaveFileName As String = ""
        Dim strGetValue As String = ""
        Dim bolValue As Boolean = False '初回実行用 True=弾く False=のこす

        lngWork = 0
        strGetValue = "" 'ゲット文字格納用
        bolValue = False '初回実行用 True=弾く False=のこす

        ' 初回起動フラグFALSEにする.

        mbolFirstExecute = False

        'パスとファイル名セット(実行ファイルパスにセット)
        strAppPath = pGetPath2GalratecAppSettingExeRoute()

        '保存ファイル名セット(クラス名とフォーム名をファイル名にセット)
        '拡張子をiniに変更

        strSaveFileName = pAdd_PathFile(strAppPath, pGetApp2RouteExecuteName() + "_" + Me.Name() + ".ini")


        ' Get mode: the box is reset first, then each "KEY:VALUE" line is parsed, and any value
        ' other than a case-insensitive TRUE counts as False.
        If bolGet = eGetSave.eGet Then
            '-----------------------------------------------------------------------------------------------------------
            '前回設定した値を再設定してやる

            '自動起動チェック更新イベント動作せず
            ChkStartUp.Checked = False

            ' A missing file marks the first run for Shown, and the box stays unchecked.
            If File.Exists(strSaveFileName) = False Then
                '初回起動（ここでは動作無し）
                mbolFirstExecute = True
                Exit Sub
            End If

            '読み込みモードで開く
            Dim sr As StreamReader = New StreamReader(strSaveFileName)

            'ファイルを読み込む

            Dim line As String
            Try
                Do
                    line = sr.ReadLine()
                    ' Blank lines and the final Nothing are skipped. Dash lines have no colon, and
                    ' the date header's key matches no case, so both are ignored.
                    If (line = "") Then
                    Else
                        lngWork = InStr(line, ":")
                        If lngWork > 0 Then
                            ' The key keeps the colon: for "STARTUP:True", InStr gives 8, so the
                            ' key is "STARTUP:" and the value is "True".
                            strKeyValue = Mid(line, 1, lngWork) 'キー値取得
                            strGetValue = Mid(line, lngWork + 1) '文字列取得
                            If UCase(strGetValue) = "TRUE" Then
                                bolValue = True '初回実行用 True=弾く False=のこす
                            Else
                                bolValue = False '初回実行用 True=弾く False=のこす
                            End If

                            Select Case strKeyValue
                                Case ("STARTUP:")
                                    ChkStartUp.Checked = bolValue

                            End Select

                        End If

                    End If
                Loop Until line Is Nothing
                ' The reader is closed only after the loop finishes; read errors are swallowed.
                sr.Close()
            Catch ex As Exception
            End Try


        Else

            ' Save mode: the old file is deleted first; if it still exists, the save is abandoned
            ' and the previous setting is kept.
            If File.Exists(strSaveFileName) = True Then
                Try
                    File.Delete(strSaveFileName)
                Catch ex As Exception
                End Try
                If File.Exists(strSaveFileName) = True Then Exit Sub
            End If

            '書込モードで開く。
            Dim sw As StreamWriter = New StreamWriter(strSaveFileName)

            'ファイルの終わりまで書き込む。
            Try

                sw.WriteLine("------------------------------------------------------")
                ' The header lines are informational only; the loader skips them.
                sw.WriteLine("# File Make Date:" & Format(Now, "yyyy/MM/dd HH:mm:ss"))
                sw.WriteLine("------------------------------------------------------")

                ' Written as "STARTUP:True" or "STARTUP:False", the form the loader parses.
                sw.Write("STARTUP:" & ChkStartUp.Checked.ToString() & vbCrLf)


                '閉じる
                sw.Close()
            Catch ex As Exception
            End Try
        End If
    End Sub

    '********************************************************************************
    'Summary  : ｺｰﾄﾞ実装
    '********************************************************************************
    Private Sub SetWindowPosXY()
        Dim lngPosY As Integer = 0
        Dim lngPosX As Integer = 0
        Dim lngLeft As Long = 0
        Dim lngRight As Long = 0
        Dim lngTop As Long = 0
        Dim lngBottom As Long = 0

        ' The width and height come from the working area of the screen holding the form, which
        ' excludes the taskbar.
        Dim lngMaxHeight As Integer = Screen.GetWorkingArea(Me).Height       '起動画面の高さを示す
        Dim lngMaxWidth As Integer = Screen.GetWorkingArea(Me).Width       '起動画面の幅を示す

        '次の座標のスクリーンを取得する
        'Screen.FromPoint(Cursor.Position)を使うと次の座標のスクリーンとなる
        'primaryは常に左上（0,0）の座標にある
        Call pGetScreenAreaXy(lngLeft, lngTop, lngRight, lngBottom)

        ' With the screen area at the origin the form goes to the bottom-right corner; for
        ' example, a 1920x1040 working area and a 300x200 form give Left 1620 and Top 840. A
        ' nonzero left edge puts it at that edge along the bottom; otherwise it goes to the top
        ' edge on the right side.
        If lngLeft = 0 And lngTop = 0 Then
            lngPosY = lngMaxHeight - Me.Height
            lngPosX = lngMaxWidth - Me.Width
        ElseIf lngLeft <> 0 And lngTop = 0 Then
            lngPosY = lngMaxHeight - Me.Height
            lngPosX = lngLeft
        Else
            lngPosY = lngTop
            lngPosX = lngMaxWidth - Me.Width
        End If

        Me.Top = lngPosY
        Me.Left = lngPosX

    End Sub

    '********************************************************************************
    'Summary  : ｺｰﾄﾞ実装
    '********************************************************************************
    Private Sub ThreadStartSocketServer()

        ' Only one server thread is ever started; the flag is set only after Start succeeds, so a
        ' failed attempt can be retried.
        If mThreadStartSocketServer = True Then Exit Sub

        Try
            'マルチスレッドのオブジェクトを作る
            ' ThreadおよびThreadStartデリゲートのコンストラクタの引数には、
            '実行するメソッドの名前を指定する
            mThread = New System.Threading.Thread( _
                New System.Threading.ThreadStart( _
                AddressOf mSock.pSocketStart))
            'バックグラウンド実行を指定する
            mThread.IsBackground = False
            'スレッド実行開始(プライオリティ Normal)
            mThread.Start()

            'スレッド開始フラグオン
            mThreadStartSocketServer = True

        Catch ex As Exception

        End Try


    End Sub

    Private Sub SocketServer()
        ' Each pass creates a listener, accepts one client, reads one message and stops the
        ' listener before showing it, so only one connection is served at a time.
        Do While 1 = 1
            Dim listener As TcpListener = Nothing
            Dim objClient As TcpClient = Nothing
            Try

                '通信をする

                'TcpListenerオブジェクトを作成する
                listener = New TcpListener(IPAddress.IPv6Any, mTCP_IP_PORT)
                ' Clearing IPv6Only lets the IPv6-any socket accept IPv4 clients as well.
                listener.Server.SetSocketOption(SocketOptionLevel.IPv6, SocketOptionName.IPv6Only, 0)

                'TcpListenerオブジェクトの使用開始
                listener.Start()


                ' Blocks this thread until a client connects.
                objClient = listener.AcceptTcpClient()

                'NetworkStreamの取得
                Dim objNetwork As NetworkStream = objClient.GetStream()
                '読み取り、書き込みタイムアウトは１０秒とする
                objNetwork.ReadTimeout = 10000
                objNetwork.WriteTimeout = 10000

                Dim enc As Encoding = System.Text.Encoding.UTF8
                Dim bolDisconnected As Boolean = False
                'データを受信する(クライアントから送られたデータを受信する)
                Dim ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                ' 256-byte chunks are appended to ms until the peer closes, or until no more data
                ' is waiting and the last chunk ends with a line feed (byte 10).
                Dim readBuffer As Byte() = New Byte(255) {}
                Dim intSize As Integer = 0
                Do
                    'データの一部を受信する
                    intSize = objNetwork.Read(readBuffer, 0, readBuffer.Length)
                    '相手が切断された場合は０
                    If intSize = 0 Then
                        bolDisconnected = True
                        Exit Do
                    End If
                    '受信したデータを蓄積する
                    ms.Write(readBuffer, 0, intSize)
                    '全部受信し終えたかどうかを調べる
                Loop While objNetwork.DataAvailable OrElse readBuffer(intSize - 1) <> 10

                '受信したデータを文字列に変換する
                Dim strMsg As String = enc.GetString(ms.GetBuffer(), 0, CInt(ms.Length))
                ms.Close()
                objClient.Close()
                ' Trailing line feeds are stripped; for example, "MSG@Hello" followed by a line
                ' feed becomes "MSG@Hello".
                strMsg = strMsg.TrimEnd(vbLf)

                'TcpListenerオブジェクトの使用終了
                listener.Stop()
                ' The marker test and the Replace below both ignore case; the Replace removes every
                ' occurrence of "MSG@".
                If strMsg.ToUpper().IndexOf("MSG@") > -1 Then

                    '"MSG@"で始まるメッセージの時
                    strMsg = RegularExpressions.Regex.Replace(strMsg, "MSG@", "", RegularExpressions.RegexOptions.IgnoreCase)

                    ' A message that is only the marker, such as "msg@", becomes empty, and
                    ' nothing is shown.
                    If strMsg.Length = 0 Then
                    Else

                        '相手により異説した後を考慮
                        Dim fMSG As New frmMSG
                        fMSG.txtMsg.Text = strMsg

                        ' The dialog is centered on the primary screen; for example, a 1920x1040
                        ' working area and a 400x300 dialog give Left 760 and Top 370.
                        With fMSG
                            '画面の上下左右中央に表示 名前や形式が気に入らない
                            .Left = _
                                (Screen.PrimaryScreen.WorkingArea.Width - _
                                 .Width) / 2
                            .Top = _
                                (Screen.PrimaryScreen.WorkingArea.Height - _
                                 .Height) / 2
                        End With

                        ' ShowDialog blocks this loop, so the next connection is not accepted
                        ' until the dialog closes.
                        fMSG.ShowDialog()
                        fMSG.Dispose()
                    End If

                End If

            Catch ex As IOException
                ' A read that fails or times out (10 seconds) drops that client and listens again.
                objClient.Close()
                listener.Stop()
            Catch ex As Exception
                ' Any other exception ends the loop and the server does not start again.
                Exit Do
            End Try
        Loop


    End Sub

End Class
