Imports System.IO
Imports System.Drawing
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Windows.Forms
Imports Xunit
Imports sollaVik

''' <summary>
''' Each test gets a fresh instance, so the constructor and Dispose together leave the folder
''' without the list or any sollaVik_frmSocketMsg.* file before and after every test; the form, the
''' files and port 65528 are shared with the program under test.
''' </summary>
Public Class SenderTests
    Implements IDisposable

    Private ReadOnly mstrFolder As String = Path.GetDirectoryName(GetType(frmSocketMsg).Assembly.Location)
    Private ReadOnly mstrList As String = Path.Combine(mstrFolder, "lstIpAddress.txt")
    Private ReadOnly mstrIni As String = Path.Combine(mstrFolder, "sollaVik_frmSocketMsg.ini")
    ''' <summary>
    ''' The list and ini are written and read as Shift-JIS, so the Japanese names and messages must
    ''' come back unchanged through the form's own loading and saving.
    ''' </summary>
    Private ReadOnly mobjShiftJis As Encoding = Encoding.GetEncoding("Shift-JIS")
    ''' <summary>
    ''' Holds the form made by the latest Start so that Dispose can dispose it; a second Start
    ''' replaces it, which is safe only once the earlier form is already disposed.
    ''' </summary>
    Private mobjForm As frmSocketMsg

    Public Sub New()
        ' The sends wait on Console.ReadLine, which returns at once without console input.
        Console.SetIn(New StringReader(""))
        ' Clearing at construction keeps files left by an earlier run from feeding saved state
        ' into this test.
        DeleteFiles()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mobjForm IsNot Nothing Then mobjForm.Dispose()
        DeleteFiles()
    End Sub

    Private Sub DeleteFiles()
        ' The pattern catches the ini and any other file with the form's prefix; File.Delete does
        ' nothing for a file that does not exist, so the appended list path may be absent.
        For Each strFile As String In Directory.GetFiles(mstrFolder, "sollaVik_frmSocketMsg.*").Concat({mstrList})
            File.Delete(strFile)
        Next
    End Sub

    Private Function Start() As frmSocketMsg
        mobjForm = New frmSocketMsg()
        mobjForm.Show()
        ' Pumping lets the Load work run, including reading the saved list and ini, before any
        ' assertion looks at the controls.
        Pump(100)
        Return mobjForm
    End Function

    Private Function Targets() As String()
        ' The Cast fails if the form ever lists an item that is not a String.
        Return mobjForm.lstTarget.Items.Cast(Of String)().ToArray()
    End Function

    ''' <summary>Listens on 127.0.0.1 while the action runs and gives back what each client sent.</summary>
    Private Function Receive(intCount As Integer, objAction As Action, Optional intMs As Integer = 20000) As List(Of String)
        ' The accept task and the test thread share this list: adds happen under SyncLock, and
        ' PumpUntil only reads Count.
        Dim lstMsg As New List(Of String)
        Dim objListener As New TcpListener(IPAddress.Loopback, 65528)
        objListener.Start()
        Task.Run(Sub()
                     Try
                         Do
                             ' Each client is read to the end, so a message is recorded only after
                             ' the sender closes its connection.
                             Using objClient As TcpClient = objListener.AcceptTcpClient(),
                                   objReader As New StreamReader(objClient.GetStream(), Encoding.UTF8)
                                 Dim strMsg As String = objReader.ReadToEnd()
                                 SyncLock lstMsg
                                     lstMsg.Add(strMsg)
                                 End SyncLock
                             End Using
                         Loop
                     Catch ex As Exception
                         ' The listener was stopped.
                     End Try
                 End Sub)
        ' The listener is already started here, so a connect made by the action finds it.
        objAction()
        ' A timeout is not a failure here; callers compare the count themselves. Stop then makes
        ' AcceptTcpClient throw, which ends the task through its Catch.
        PumpUntil(Function() lstMsg.Count >= intCount, intMs)
        objListener.Stop()
        Return lstMsg
    End Function

    Private Function StartProgram(strArgument As String) As Process
        ' The executable's path is quoted so a folder with spaces still works; the argument
        ' follows after one space.
        Dim objInfo As New ProcessStartInfo("mono", """" & Path.Combine(mstrFolder, "sollaVik.exe") & """ " & strArgument) With {
            .UseShellExecute = False, .RedirectStandardInput = True}
        Dim objProcess As Process = Process.Start(objInfo)
        ' Closing the redirected input gives the child's console reads an immediate end of input,
        ' as Console.SetIn does for this process.
        objProcess.StandardInput.Close()
        Return objProcess
    End Function

    <Fact>
    Public Sub Start_RestoresSavedTargetsAndMessage()
        ' The blank middle line must not become a target, and the Japanese name must survive the
        ' Shift-JIS round trip.
        File.WriteAllText(mstrList, "host1" & vbCrLf & vbCrLf & "サーバー" & vbCrLf, mobjShiftJis)
        ' "MESSAGE:a:b" must give "a:b", so only the first colon may split the key from the value;
        ' the "#" line must be ignored.
        File.WriteAllText(mstrIni, "# File Make Date:2026/01/01 00:00:00" & vbCrLf & "MESSAGE:a:b" & vbCrLf, mobjShiftJis)

        Dim f As frmSocketMsg = Start()

        Assert.Equal("Socket PORT : 65528", f.Text)
        Assert.Equal({"host1", "サーバー"}, Targets())
        Assert.Equal("a:b", f.txtMessage.Text)
        Assert.Equal("20", f.txtThreadNum.Text)
        Assert.False(f.lblMessage.Visible)
    End Sub

    <Fact>
    Public Sub Close_SavesPositionTargetsAndMessageForTheNextStart()
        Dim f As frmSocketMsg = Start()
        f.Location = New Point(123, 77)
        f.txtIpAddressAdd.Text = "alpha"
        f.cmdAdd.PerformClick()
        f.txtMessage.Text = "こんにちは"

        ' Closing must dispose the form and rewrite the list with exactly one line.
        f.cmdClose.PerformClick()

        Assert.True(f.IsDisposed)
        Assert.Equal({"alpha"}, File.ReadAllLines(mstrList, mobjShiftJis))
        ' The second start reads what the close saved, so position, list and message come back.
        f = Start()
        Assert.Equal(New Point(123, 77), f.Location)
        Assert.Equal({"alpha"}, Targets())
        Assert.Equal("こんにちは", f.txtMessage.Text)
    End Sub

    <Fact>
    Public Sub Add_ListsEachNameOnceSkipsEmptyAndSelectsIt()
        Dim f As frmSocketMsg = Start()

        f.txtIpAddressAdd.Text = " host1 "
        f.cmdAdd.PerformClick()
        Assert.Equal("host1", f.txtIpAddressText.Text)
        ' Whichever button listed "host1", a repeated name and empty or blank text add nothing
        ' here.
        For Each strText As String In {"host1", "", "   "}
            f.txtIpAddressAdd.Text = strText
            f.cmdAddList.PerformClick()
        Next
        Assert.Equal({"host1"}, Targets())

        f.txtIpAddressAdd.Text = "host2"
        f.cmdAddList.PerformClick()
        Assert.Equal({"host1", "host2"}, Targets())
        Assert.Equal("host2", f.txtIpAddressText.Text)

        ' Selecting a target puts it into the test-address box.
        f.lstTarget.SelectedIndex = 0
        Assert.Equal("host1", f.txtIpAddressText.Text)
    End Sub

    <Fact>
    Public Sub Delete_AsksFirstAndRemovesTheSelectedTargetOnYes()
        File.WriteAllText(mstrList, "a" & vbCrLf & "b" & vbCrLf, mobjShiftJis)
        Dim f As frmSocketMsg = Start()

        ' With nothing selected no box opens: Answer waits its second and gives back Nothing.
        Assert.Null(Answer(AddressOf f.cmdDel1.PerformClick, DialogResult.Yes))
        f.lstTarget.SelectedIndex = 1
        Assert.Equal("選択を削除します.", Answer(AddressOf f.cmdDel1.PerformClick, DialogResult.No))
        Assert.Equal({"a", "b"}, Targets())
        ' Yes removes the entry selected above, the second one, leaving the first.
        Answer(AddressOf f.cmdDel1.PerformClick, DialogResult.Yes)
        Assert.Equal({"a"}, Targets())
    End Sub

    <Fact>
    Public Sub MessageTest_SendsTheTestTextToTheAddressOrSaysWhy()
        Dim f As frmSocketMsg = Start()
        ' Without an address only the box appears; no connection is tried.
        Assert.Equal("送付先が未設定です.", Answer(AddressOf f.cmdMsg.PerformClick, DialogResult.OK))

        f.txtIpAddressText.Text = "127.0.0.1"
        ' The fixed test text arrives as one UTF-8 string ending in a bare line feed.
        Assert.Equal({"MSG@テスト" & vbLf}, Receive(1, AddressOf f.cmdMsg.PerformClick))
        Assert.True(f.cmdSendMessage.Enabled)
        Assert.False(f.lblMessage.Visible)

        ' Nobody listens now.
        Assert.StartsWith("pSendMessage.でエラーがありました.", Answer(AddressOf f.cmdMsg.PerformClick, DialogResult.OK))
    End Sub

    <Fact>
    Public Sub Send_SendsTheStampedMessageToEveryTargetOrWarns()
        File.WriteAllText(mstrList, "127.0.0.1" & vbCrLf & "localhost" & vbCrLf, mobjShiftJis)
        Dim f As frmSocketMsg = Start()
        Assert.Equal("メッセージが未設定です.", Answer(AddressOf f.cmdSendMessage.PerformClick, DialogResult.OK))

        f.txtMessage.Text = "お知らせ"
        ' The user closes the window while the send runs: it stays open.
        f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
        ' The queued Close runs while the send pumps messages, and the form must refuse it and
        ' stay open.
        Dim lstMsg As List(Of String) = Receive(2, AddressOf f.cmdSendMessage.PerformClick)

        Assert.Equal(2, lstMsg.Count)
        ' Each message is "MSG@", an hh:mm stamp, CR LF, the text and a final LF; \z forbids
        ' anything after it.
        Assert.All(lstMsg, Sub(strMsg) Assert.Matches("^MSG@\d\d:\d\d\r\nお知らせ\n\z", strMsg))
        Assert.True(f.cmdSendMessage.Enabled)
        Assert.False(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub AutoRun_SendsTheSavedMessageToTheSavedTargetsAndEndsWithoutSaving()
        File.WriteAllText(mstrList, "127.0.0.1" & vbCrLf, mobjShiftJis)
        File.WriteAllText(mstrIni, "MESSAGE:自動" & vbCrLf, mobjShiftJis)
        Dim objProcess As Process = Nothing

        ' The program starts inside the action, so the listener is up before it connects.
        Dim lstMsg As List(Of String) = Receive(1, Sub() objProcess = StartProgram("/s:auto"))

        Assert.Matches("^MSG@\d\d:\d\d\r\n自動\n\z", lstMsg.Single())
        Assert.True(objProcess.WaitForExit(20000))
        ' Auto mode must end without rewriting the ini: its content is unchanged and it is the
        ' only file with that prefix.
        Assert.Equal("MESSAGE:自動" & vbCrLf, File.ReadAllText(mstrIni, mobjShiftJis))
        Assert.Single(Directory.GetFiles(mstrFolder, "sollaVik_frmSocketMsg.*"))

        ' Any other argument leaves the program in normal mode: nothing is sent.
        Assert.Empty(Receive(1, Sub() objProcess = StartProgram("/X"), 5000))
        ' The "/X" run is still going after the five-second wait, so it is killed here to free the
        ' port and the files.
        Assert.False(objProcess.HasExited)
        objProcess.Kill()
    End Sub

End Class
