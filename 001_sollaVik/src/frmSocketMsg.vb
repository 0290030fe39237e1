''' <summary>
''' Sends a text message over TCP to each IP address in a list, and keeps that list and the last
''' message between runs. Load restores the list from lstIpAddress.txt and the message from an .ini
''' file, and Closing writes both back unless the form runs automatically. Sending goes through
''' SendMessageThread, which starts one foreground thread per address and holds back while
''' clsSocketMsg.pIntThreadCount is above the limit in txtThreadNum. mbolExecute stays set for the
''' whole dispatch loop, so neither the close button nor the Closing event can close the form.
''' Started with the single argument /S:AUTO, the form minimizes, sends the restored message to the
''' restored list and ends.
''' </summary>
Public Class frmSocketMsg

    '自動実行かの判定(True=自動, False=通常)
    Dim mbolAutoRun As Boolean = False
    ''' <summary>
    ''' Guards the Shown handler so its start-up logic, including any automatic send, runs at most
    ''' once.
    ''' </summary>
    Dim mbolShown As Boolean = False
    ''' <summary>
    ''' True only while SendMessageThread is dispatching, and read by Closing and cmdClose_Click to
    ''' refuse closing.
    ''' </summary>
    Dim mbolExecute As Boolean = False

    'Socket通信を行うTCP_IP_PORT
    Const mTCP_IP_PORT As Integer = 65528

    Private Sub frmSocketMsg_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        ' Cancelling here keeps the form open until the dispatch loop clears mbolExecute, because
        ' DoEvents inside that loop can deliver a close request.
        If mbolExecute = True Then
            e.Cancel = True
        Else
            ' An automatic run skips saving, so the files it read at Load stay as they were.
            If mbolAutoRun = True Then

            Else
                '通常モードの時のみ
                '画面の設定値を保存する
                Call pGetSaveFormSetting(eGetSave.eSave, Me, False, False, True, False, False, False, False)

                'IPアドレスリストの設定値を保存する
                Call GetSaveIpList(eGetSave.eSave)
                Call GetSaveFormSetting(eGetSave.eSave)

            End If
        End If
    End Sub

    Private Sub frmSocketMsg_Load(sender As Object, e As EventArgs) Handles Me.Load
        '前回の画面を再現する
        Call pGetSaveFormSetting(eGetSave.eGet, Me, False, False, True, False, False, False, False)

        '前回のIPアドレスリストを再現する
        Call GetSaveIpList(eGetSave.eGet)
        ' Runs after the list is restored, and resets the message to empty and the thread limit to
        ' 20 before reading the file.
        Call GetSaveFormSetting(eGetSave.eGet)

        Me.Text = "Socket PORT : " & mTCP_IP_PORT

        'メッセージラベルを非表示にする
        lblMessage.Visible = False
    End Sub

    Private Sub frmSocketMsg_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' DoEvents and the automatic send can re-enter message handling, so the flag is set before
        ' either runs.
        If mbolShown = False Then
            mbolShown = True

            '描画を促す(しないとShownイベントが完走するまで画面が表示しない
            System.Windows.Forms.Application.DoEvents()

            ' Element 0 is the program path, so a length of 1 means no arguments were given.
            Dim args As String() = Environment.GetCommandLineArgs()

            If args.Length = 1 Then
                '引数なしは自動実行しない
                Me.Focus()
                System.Windows.Forms.Application.DoEvents()
            ElseIf args.Length = 2 Then
                '起動時引数がある時は、自動実行とする
                If args(1).ToUpper = "/S:AUTO" Then
                    ' The argument was upper-cased before the compare, so "/s:auto" matches as
                    ' well; any other single argument leaves the form in normal mode with nothing
                    ' else done.
                    mbolAutoRun = True
                End If

                If mbolAutoRun = True Then
                    Me.TopMost = False
                    Me.WindowState = FormWindowState.Minimized
                    '描画を促す(しないとShownイベントが完走するまで画面が表示しない
                    System.Windows.Forms.Application.DoEvents()

                    '待機
                    Call pSleepDoEvents(1000)
                    ' Sends the message and list already restored by Load, with no user input.
                    Call SendMessageThread()
                    Call pAppEnd()
                End If
            Else
                '不明な時
                Me.Focus()
                System.Windows.Forms.Application.DoEvents()
            End If
        End If
    End Sub
    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        '処理中なら、処理終了を待つ
        If mbolExecute = True Then Exit Sub

        Me.Close()
    End Sub
    Private Sub cmdAdd_Click(sender As Object, e As EventArgs) Handles cmdAdd.Click
        If txtIpAddressAdd.Text.Length = 0 Then
        Else
            ' The length test runs on the untrimmed text, so only a truly empty box is skipped.
            Call pAddListBoxItem(txtIpAddressAdd.Text.Trim, lstTarget, True, False, True, False, False, False, True)
        End If
        txtIpAddressAdd.Focus()
        Exit Sub
    End Sub

    Private Sub cmdAddList_Click(sender As Object, e As EventArgs) Handles cmdAddList.Click
        Call cmdAdd_Click(sender, e)
    End Sub

    Private Sub cmdDel1_Click(sender As Object, e As EventArgs) Handles cmdDel1.Click
        Dim strMsg As String = ""
        Dim eAns As MsgBoxResult = MsgBoxResult.No

        Dim strSelect As String = ""

        ' Both the empty-list and no-selection cases jump to the end, only returning focus to the
        ' list.
        If lstTarget.Items.Count = 0 Then GoTo LABEL_LENGTH_ZERO
        If lstTarget.SelectedIndex = -1 Then GoTo LABEL_LENGTH_ZERO


        strMsg = "選択を削除します."
        strSelect = lstTarget.Text
        ' MessageBox.Show returns a DialogResult, and DialogResult.No and MsgBoxResult.No share
        ' the same value, so the test at the next check works.
        eAns = MessageBox.Show(Me, strMsg, "確認",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If eAns = MsgBoxResult.No Then GoTo LABEL_LENGTH_ZERO

        ' Items are removed by their text, so with duplicate addresses the first matching entry is
        ' removed.
        lstTarget.Items.Remove(strSelect)

LABEL_LENGTH_ZERO:
        lstTarget.Focus()
        Exit Sub
    End Sub

    Private Sub cmdSendMessage_Click(sender As Object, e As EventArgs) Handles cmdSendMessage.Click
        Dim strMsg As String = ""

        If txtMessage.Text.Length = 0 Then
            strMsg = "メッセージが未設定です."
            MessageBox.Show(Me, strMsg, "確認",
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtMessage.Focus()
            Exit Sub
        End If

        '送信処理
        Call SendMessageThread()
    End Sub

    ''' <summary>
    ''' Sends one fixed test message to the single address in txtIpAddressText, synchronously on the
    ''' UI thread, with the buttons disabled meanwhile.
    ''' </summary>
    Private Sub cmdMsg_Click(sender As Object, e As EventArgs) Handles cmdMsg.Click
        Dim objSocMsg As New clsSocketMsg

        Dim strMsg As String = ""

        If txtIpAddressText.Text.Length = 0 Then
            strMsg = "送付先が未設定です."
            MessageBox.Show(Me, strMsg, "確認",
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            Call pShowMessageLabel(Me, lblMessage, True,
                                   "テスト送信中です...", 3)
            Call pEnabledCommandButton(Me, False, False, True)


            objSocMsg.pPort = mTCP_IP_PORT
            objSocMsg.pIpAddress = txtIpAddressText.Text
            objSocMsg.pMsg = "MSG@テスト"

            '通常の送付が走る
            objSocMsg.pbolMsgPut = True
            objSocMsg.pSendMessage()
            Call pShowMessageLabel(Me, lblMessage, False,
                                   "テスト送信中です...", 3)
            Call pEnabledCommandButton(Me, True, False, True)
        End If

        txtIpAddressText.Focus()
        Exit Sub
    End Sub

    ''' <summary>
    ''' 選択指定をText欄に反映する
    ''' </summary>
    Private Sub lstTarget_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstTarget.SelectedIndexChanged
        If lstTarget.Items.Count = -1 Then Exit Sub
        ' This also fires when SendMessageThread steps SelectedIndex, so the address box follows
        ' the address being dispatched.
        txtIpAddressText.Text = lstTarget.Text
    End Sub

    ''' <summary>
    ''' 画面の設定値を保存、設定値を抽出を行う
    ''' </summary>
    ''' <param name="bolGet">抽出または保存の指定</param>
    Private Sub GetSaveFormSetting(bolGet As eGetSave)
        Dim strWorkPath As String = ""

        Dim strFileName As String = ""
        Dim strFilePath As String = ""

        Dim intI As Integer = 0

        Dim strLineData As String = ""

        Dim strKeyWord As String = ""
        Dim strValue As String = ""

        'アプリケーションのフォルダーパス名を取得する
        strWorkPath = pGetAppPath()

        ' The settings file is named from pGetApp2RouteExecuteName and the form name, and sits in
        ' the application folder.
        strFileName = pGetApp2RouteExecuteName() & "_" & Me.Name & ".ini"
        strFilePath = pAdd_PathFile(strWorkPath, strFileName)

        If bolGet = eGetSave.eGet Then
            '抽出モード
            '初期化
            txtMessage.Text = ""
            txtThreadNum.Text = "20"

            ' With no file, the defaults set above stand and only the thread-limit floor is
            ' applied.
            If System.IO.File.Exists(strFilePath) = False Then GoTo LABEL_THREAD_CHECK

            Dim objFile As New System.IO.StreamReader(strFilePath,
                                                       System.Text.Encoding.GetEncoding("Shift-JIS"))
            Try
                '1行のテキストを読み取る
                Do
                    ' At end of file ReadLine returns Nothing, which VB compares equal to "", so
                    ' that pass is skipped and the loop then stops.
                    strLineData = objFile.ReadLine()

                    '>>> ここからデータ処理
                    If strLineData <> "" Then
                        intI = InStr(strLineData, ":")
                        If intI > 0 Then
                            ' The key keeps its colon and the value is everything after the first
                            ' colon, e.g. "MESSAGE:a:b" gives key "MESSAGE:" and value "a:b"; the
                            ' header lines fall to Case Else.
                            strKeyWord = Mid(strLineData, 1, intI)
                            strValue = Mid(strLineData, intI + 1)

                            Select Case strKeyWord
                                Case "MESSAGE:"
                                    txtMessage.Text = strValue
                                Case Else
                            End Select

                        End If
                    End If

                    '<<< ここまでデータ処理

                Loop Until strLineData Is Nothing

                '閉じる
                objFile.Close()
            Catch ex As Exception

            End Try

LABEL_THREAD_CHECK:
            ' Any value below 10 is raised to 10, the same floor SendMessageThread applies.
            If pIn2Number(txtThreadNum.Text) < 10 Then
                txtThreadNum.Text = "10"
            End If

        Else
            '保存モード
            If System.IO.File.Exists(strFilePath) Then
                '存在する時は、一端消去してみる
                Try
                    System.IO.File.Delete(strFilePath)
                Catch ex As Exception

                End Try

                ' If the old file could not be deleted, nothing is saved and the previous contents
                ' remain.
                If System.IO.File.Exists(strFilePath) Then
                    Exit Sub
                End If
            End If

            Dim objFile As New System.IO.StreamWriter(strFilePath, False,
                                                      System.Text.Encoding.GetEncoding("Shift-JIS"))
            Try
                objFile.WriteLine("------------------------------------------------------")
                objFile.WriteLine("# File Make Date:" & Format(Now, "yyyy/MM/dd HH:mm:ss"))
                objFile.WriteLine("------------------------------------------------------")

                ' Only the message is written; the thread limit is not stored, so Load always
                ' starts it at 20.
                objFile.WriteLine("MESSAGE:" & txtMessage.Text)

                '閉じる
                objFile.Close()
            Catch ex As Exception

            End Try

        End If
    End Sub

    ''' <summary>
    ''' IPアドレスリストの設定値を保存、設定値を抽出を行う
    ''' </summary>
    ''' <param name="bolGet">抽出または保存の指定</param>
    Private Sub GetSaveIpList(bolGet As eGetSave)
        Dim strWorkPath As String = ""
        Dim strLineData As String = ""

        Dim strFileName As String = ""
        Dim strFilePath As String = ""

        Dim intI As Integer = 0

        Dim strMsg As String = ""


        'アプリケーションのフォルダーパス名を取得する
        strWorkPath = pGetAppPath()

        ' The list file has a fixed name in the application folder, one address per line in
        ' Shift-JIS.
        strFileName = "lstIpAddress.txt"
        strFilePath = pAdd_PathFile(strWorkPath, strFileName)

        If bolGet = eGetSave.eGet Then
            '抽出モード
            '初期化
            lstTarget.Items.Clear()

            If System.IO.File.Exists(strFilePath) = False Then Exit Sub

            Dim objFile As New System.IO.StreamReader(strFilePath,
                                                       System.Text.Encoding.GetEncoding("Shift-JIS"))
            Try
                '1行のテキストを読み取る
                Do
                    strLineData = objFile.ReadLine()

                    '>>> ここからデータ処理
                    If strLineData <> "" Then
                        ' Blank lines are skipped, so a file with empty lines still loads only
                        ' real addresses.
                        pAddListBoxItem(strLineData, lstTarget, True, False, False, False, False, False, True)
                    End If

                    '<<< ここまでデータ処理

                Loop Until strLineData Is Nothing

                '閉じる
                objFile.Close()
            Catch ex As Exception
                strMsg = "GetSaveIpList、読み込みでエラーがありました."
                strMsg = strMsg & vbCrLf & " " & ex.Message
                strMsg = strMsg & vbCrLf & "のエラーがありました."
                MsgBox(strMsg, MsgBoxStyle.Critical, "確認")
            End Try
        Else
            '保存モード
            If System.IO.File.Exists(strFilePath) Then
                '存在する時は、一端消去してみる
                Try
                    System.IO.File.Delete(strFilePath)
                Catch ex As Exception

                End Try

                If System.IO.File.Exists(strFilePath) Then
                    Exit Sub
                End If
            End If

            Dim objFile As New System.IO.StreamWriter(strFilePath, False,
                                                      System.Text.Encoding.GetEncoding("Shift-JIS"))
            Try
                '書込み
                For intI = 0 To lstTarget.Items.Count - 1
                    ' Items are written in list order, which is the order Load rebuilds and the
                    ' order of dispatch.
                    objFile.WriteLine(lstTarget.Items.Item(intI).ToString)
                Next


                '閉じる
                objFile.Close()
            Catch ex As Exception
                strMsg = "GetSaveIpList、保存でエラーがありました."
                strMsg = strMsg & vbCrLf & " " & ex.Message
                strMsg = strMsg & vbCrLf & "のエラーがありました."
                MsgBox(strMsg, MsgBoxStyle.Critical, "確認")
            End Try

        End If
    End Sub

    ''' <summary>
    ''' 送信を行う
    ''' </summary>
    Private Sub SendMessage()
        ' Sends to every listed address one after another on the UI thread, reusing one
        ' clsSocketMsg with only the address changed per pass.
        Dim objSocMsg As New clsSocketMsg

        Dim intI As Integer = 0

        Call pShowMessageLabel(Me, lblMessage, True,
                       "送信中です...", 3)
        Call pEnabledCommandButton(Me, False, False, True)


        ' The message is "MSG@", the send time and a line break before the text, e.g. at 09:05
        ' with text "hi" it is "MSG@09:05" CRLF "hi".
        objSocMsg.pMsg = "MSG@" & Now.ToString("HH:mm") & vbCrLf & txtMessage.Text
        For intI = 0 To lstTarget.Items.Count - 1
            objSocMsg.pPort = mTCP_IP_PORT
            objSocMsg.pIpAddress = lstTarget.Items.Item(intI)

            objSocMsg.pSendMessage()
        Next

        Call pShowMessageLabel(Me, lblMessage, False,
                                   "送信中です...", 3)
        Call pEnabledCommandButton(Me, True, False, True)

        txtIpAddressText.Focus()
        Exit Sub
    End Sub

    Private Sub SendMessageThread()
        Dim objSocMsg As New clsSocketMsg

        Dim intI As Integer = 0
        Dim intW As Integer = 0

        ' The limit is read once, so edits to txtThreadNum during a send have no effect until the
        ' next send.
        Dim intThreadNum As Integer = CInt(pIn2Number(txtThreadNum.Text))

        '処理中は閉じない
        mbolExecute = True
        Call pShowMessageLabel(Me, lblMessage, True,
                      "送信中です...(Thread)", 3)
        Call pEnabledCommandButton(Me, False, False, True)


        'Thread起動
        objSocMsg.pMsg = "MSG@" & Now.ToString("HH:mm") & vbCrLf & txtMessage.Text

        ' A limit below 10, e.g. "5", becomes 10.
        If intThreadNum < 10 Then intThreadNum = 10

        Try
            For intI = 0 To lstTarget.Items.Count - 1
                ' Selecting each item shows progress in the list and, through
                ' SelectedIndexChanged, in the address box.
                lstTarget.SelectedIndex = intI
                Application.DoEvents()

                ' The wait ends once pIntThreadCount is at most intThreadNum. It polls every 20 ms
                ' and refreshes the label every 100 polls, about every 2 seconds.
                Do While True
                    '同時実行件数を超える時は、少し待機する
                    If clsSocketMsg.pIntThreadCount <= intThreadNum Then
                        Exit Do
                    End If

                    intW += 1
                    System.Threading.Thread.Sleep(20)
                    If intW Mod 100 = 0 Then
                        lblMessage.Text = lstTarget.Items.Item(intI) & " の処理をしています."
                        Application.DoEvents()
                    End If
                Loop
                intW = 0

                ' Each thread gets its own objSocMsg, so the next pass cannot change the address
                ' of a thread that has not read it yet.
                objSocMsg = New clsSocketMsg With {.pMsg = objSocMsg.pMsg}
                ' The new object took pMsg from the previous object before the variable was
                ' replaced, so every thread carries the message built above.
                objSocMsg.pPort = mTCP_IP_PORT
                objSocMsg.pIpAddress = lstTarget.Items.Item(intI)
                Dim objTask As New System.Threading.Thread(AddressOf objSocMsg.pSendMessage)
                ' Foreground threads keep the process alive until each send finishes, which lets
                ' the automatic run reach pAppEnd without cutting off sends still in progress.
                objTask.IsBackground = False
                objTask.Start()
                ' The short pause between starts gives the new thread time to begin before the
                ' count is checked for the next address.
                System.Threading.Thread.Sleep(20)
            Next
        Catch ex As Exception

        End Try

        ' An exception in the loop ends dispatch for the remaining addresses, but execution still
        ' reaches here and restores the form.
        lstTarget.SelectedIndex = -1

        Call pShowMessageLabel(Me, lblMessage, False,
                                   "送信中です...", 3)
        Call pEnabledCommandButton(Me, True, False, True)
        ' Cleared once all threads are started, not finished, so the form may close while sends
        ' are still running.
        mbolExecute = False

        txtIpAddressText.Focus()
        Exit Sub
    End Sub
End Class
