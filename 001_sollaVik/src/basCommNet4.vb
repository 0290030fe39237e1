''' <summary>
''' Shared helpers for a Windows Forms program: timed waits that keep the UI responsive, URL
''' decoding, text-to-number conversion, the executable's folder and name, and small form and
''' control utilities. pGetSaveFormSetting uses the path helpers and pIn2Number to keep a form's
''' left and top position in a per-form text file beside the executable. A save call writes the
''' file, and a later get call restores the position from it. pSleepDoEvents and pShowMessageLabel
''' both pump the message queue, so the calling form's event handlers may run during them.
''' </summary>
Module basCommNet4

    Public Sub pSleepDoEvents(ByVal mSec As Long)
        Dim lngCnt As Long

        ' Waits in 10 ms steps, so 25 gives 30 ms; zero or less skips waiting.
        For lngCnt = 0 To mSec - 1 Step 10
            Threading.Thread.Sleep(10)
            ' Pumping messages between sleeps keeps the window painting, but it also lets clicks
            ' and other handlers run in the middle of the wait.
            System.Windows.Forms.Application.DoEvents()
        Next lngCnt

    End Sub

    Public Function pURLDecode(ByVal strIn As String) As String
        ' Stays the result if decoding throws.
        pURLDecode = strIn

        Try
            ' Turns "+" into a space and %xx escapes into characters, so "a+b%21" gives "a b!".
            pURLDecode = System.Net.WebUtility.UrlDecode(strIn)
        Catch ex As Exception
            Exit Function
        End Try

    End Function

    Public Enum eGetSave
        eGet
        eSave
    End Enum

    Public Function pGetAppPath() As String
        ' This is the running assembly's folder, not the working directory, so the files placed
        ' there do not depend on where the program was started.
        pGetAppPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    Public Function pGetApp2RouteExecuteName() As String
        ' Gives the name with no folder and no extension, e.g. "Tool" for Tool.exe, and it
        ' prefixes the .pos file names.
        pGetApp2RouteExecuteName = System.IO.Path.GetFileNameWithoutExtension(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    Public Function pAdd_PathFile(ByVal strPath As String, ByVal strFile As String) As String
        pAdd_PathFile = System.IO.Path.Combine(strPath, strFile)
    End Function

    Public Function pIn2Number(ByVal strIn As String) As Double
        ' A text that holds no number gives 0.
        pIn2Number = 0
        ' IsNumeric and CDbl both follow the current culture, so "12.5" gives 12.5 where the dot
        ' is the decimal mark, while "abc" or an empty text gives 0.
        If IsNumeric(strIn) Then pIn2Number = CDbl(strIn)
    End Function

    Public Sub pGetSaveFormSetting(ByVal eMode As eGetSave, ByVal objForm As System.Windows.Forms.Form,
                                   ByVal bolSize As Boolean, ByVal bolWindowState As Boolean, ByVal bolLocation As Boolean,
                                   ByVal bolFont As Boolean, ByVal bolColor As Boolean, ByVal bolTopMost As Boolean,
                                   ByVal bolOpacity As Boolean)
        Dim strLineData As String
        Dim intI As Integer

        ' Kept apart from the form's own ini, which the form deletes and writes again itself.
        Dim strFilePath As String = pAdd_PathFile(pGetAppPath(), pGetApp2RouteExecuteName() & "_" & objForm.Name & ".pos")

        If eMode = eGetSave.eSave Then
            ' Saving ignores every flag and overwrites the file with two lines, e.g. "LEFT:120"
            ' and "TOP:80".
            System.IO.File.WriteAllLines(strFilePath, New String() {"LEFT:" & objForm.Left, "TOP:" & objForm.Top})
            Exit Sub
        End If

        ' If no file exists yet, as before the first save, the form keeps its current position.
        If System.IO.File.Exists(strFilePath) = False Then Exit Sub

        For Each strLineData In System.IO.File.ReadAllLines(strFilePath)
            intI = InStr(strLineData, ":")
            If bolLocation = True And intI > 0 Then
                ' The key runs up to and including the first colon, so "LEFT:120" gives intI 5,
                ' key "LEFT:" and value "120". Lines with another key or no colon are skipped, and
                ' a value that holds no number moves the form to 0.
                Select Case Mid(strLineData, 1, intI)
                    Case "LEFT:"
                        objForm.Left = CInt(pIn2Number(Mid(strLineData, intI + 1)))
                    Case "TOP:"
                        objForm.Top = CInt(pIn2Number(Mid(strLineData, intI + 1)))
                End Select
            End If
        Next

    End Sub

    Public Sub pAddListBoxItem(ByVal strItem As String, ByVal objList As System.Windows.Forms.ListBox,
                               ByVal bolNoDouble As Boolean, ByVal bolSort As Boolean, ByVal bolSelect As Boolean,
                               ByVal bolUpper As Boolean, ByVal bolLower As Boolean, ByVal bolTop As Boolean,
                               ByVal bolNoEmpty As Boolean)
        If bolNoEmpty = True And strItem.Length = 0 Then Exit Sub
        ' Contains compares with the strings' Equals, so "abc" and "ABC" are both added.
        If bolNoDouble = True And objList.Items.Contains(strItem) Then Exit Sub

        objList.Items.Add(strItem)

        ' Selecting raises SelectedIndexChanged on the form.
        If bolSelect = True Then
            ' This runs after Add, so Count - 1 is the index of the new item.
            objList.SelectedIndex = objList.Items.Count - 1
        End If
    End Sub

    Public Sub pShowMessageLabel(ByVal objForm As System.Windows.Forms.Form, ByVal objLabel As System.Windows.Forms.Label,
                                 ByVal bolShow As Boolean, ByVal strMsg As String, ByVal intCount As Integer)
        Dim intI As Integer

        If bolShow = True Then
            objLabel.Text = strMsg
            objLabel.Visible = True
            objLabel.BringToFront()
            ' Painted now, as the work that follows holds the form's thread.
            objForm.Refresh()
        Else
            objLabel.Visible = False
        End If

        ' Each pass lets queued messages run, and an intCount of zero or less runs none.
        For intI = 1 To intCount
            System.Windows.Forms.Application.DoEvents()
        Next intI
    End Sub

    Public Sub pEnabledCommandButton(ByVal objForm As System.Windows.Forms.Form, ByVal bolEnabled As Boolean,
                                      ByVal bolTextBox As Boolean, ByVal bolButton As Boolean)
        Dim objCtrl As System.Windows.Forms.Control

        ' Only the form's direct children are visited, so text boxes and buttons inside panels or
        ' group boxes keep their state.
        For Each objCtrl In objForm.Controls
            If (bolTextBox = True And TypeOf objCtrl Is System.Windows.Forms.TextBox) Or
               (bolButton = True And TypeOf objCtrl Is System.Windows.Forms.Button) Then
                objCtrl.Enabled = bolEnabled
            End If
        Next objCtrl
    End Sub

    Public Sub pAppEnd()
        ' Like closing the program: the Closing handlers run and foreground threads finish.
        System.Windows.Forms.Application.Exit()
    End Sub

End Module
