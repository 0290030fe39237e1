Imports System.Drawing
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit
Imports norsaTia

''' <summary>
''' Each test starts and ends without the ini and without the HKCU Run value named norsaTia; the
''' receiver listens on port 65528 and, by the assertions below, also registers that value and
''' writes the ini.
''' </summary>
Public Class ReceiverTests
    Implements IDisposable

    ''' <summary>
    ''' CreateSubKey opens the key when it exists and creates it otherwise, so every use below gets
    ''' a key, never Nothing.
    ''' </summary>
    Private Const mRUN As String = "Software\Microsoft\Windows\CurrentVersion\Run"
    Private ReadOnly mstrExe As String = GetType(frmSocketServer).Assembly.Location
    Private ReadOnly mstrIni As String = Path.Combine(Path.GetDirectoryName(mstrExe), "norsaTia_frmSocketServer.ini")
    Private mobjForm As frmSocketServer

    Public Sub New()
        ' The sender's sends wait on Console.ReadLine, which returns at once without console input.
        Console.SetIn(New StringReader(""))
        ' In the constructor mobjForm is still Nothing, so only the file and registry cleanup run.
        Dispose()
    End Sub

    ''' <summary>Closes the receiver, which stops its server, and leaves no ini and no Run entry.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' A test that ends the receiver itself leaves the form disposed, and closing it again is
        ' skipped.
        If mobjForm IsNot Nothing AndAlso Not mobjForm.IsDisposed Then mobjForm.Close()
        File.Delete(mstrIni)
        Using objKey As RegistryKey = Registry.CurrentUser.CreateSubKey(mRUN)
            ' Passing False lets a missing value pass without an exception.
            objKey.DeleteValue("norsaTia", False)
        End Using
    End Sub

    Private Function RunEntry() As Object
        Using objKey As RegistryKey = Registry.CurrentUser.CreateSubKey(mRUN)
            Return objKey.GetValue("norsaTia")
        End Using
    End Function

    ''' <summary>Starts the receiver with the given STARTUP line, and with or without its Run entry.</summary>
    Private Function Start(bolStartUp As Boolean, bolRunEntry As Boolean) As frmSocketServer
        ' Concatenating a Boolean writes "True" or "False", the form read back by the receiver.
        File.WriteAllText(mstrIni, "STARTUP:" & bolStartUp & vbCrLf)
        If bolRunEntry Then
            Using objKey As RegistryKey = Registry.CurrentUser.CreateSubKey(mRUN)
                objKey.SetValue("norsaTia", mstrExe)
            End Using
        End If
        mobjForm = New frmSocketServer()
        mobjForm.Show()
        ' Pumping lets Load run, which may hide the form and start the server before the caller
        ' looks.
        Pump(200)
        Return mobjForm
    End Function

    Private Function Listening() As Boolean
        Try
            ' The probe is itself a client that connects and closes at once, so the server has to
            ' take it before it can listen again.
            Using New TcpClient("127.0.0.1", 65528)
            End Using
            Return True
        Catch ex As SocketException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the text once the server listens, and gives it time to take the text before the next
    ''' (it serves one client at a time and stops listening between them).
    ''' </summary>
    Private Sub Send(strAddress As String, strText As String)
        ' Connect failures are retried for ten seconds while the server comes back between
        ' clients.
        Dim dtmEnd As Date = Now.AddSeconds(10)
        Do
            Try
                Using objClient As New TcpClient(strAddress, 65528)
                    Dim bytData As Byte() = Encoding.UTF8.GetBytes(strText)
                    objClient.GetStream().Write(bytData, 0, bytData.Length)
                End Using
                ' The pause lets the server read, show the dialog and listen again before the next
                ' send.
                Pump(500)
                Exit Sub
            Catch ex As Exception When Now < dtmEnd
                Pump(50)
            End Try
        Loop
    End Sub

    ''' <summary>The message dialog that the server thread shows.</summary>
    Private Function WaitMessage() As frmMSG
        Dim objMsg As frmMSG = Nothing
        ' The lambda sets objMsg on each poll, so it holds the dialog found when the condition
        ' first holds; PumpUntil's default ten seconds bound the wait.
        Assert.True(PumpUntil(Function()
                                  objMsg = Application.OpenForms.OfType(Of frmMSG)().FirstOrDefault()
                                  Return objMsg IsNot Nothing
                              End Function))
        Return objMsg
    End Function

    Private Sub CloseMessage(objMsg As frmMSG)
        ' Invoke runs the click on the thread that owns the dialog, as its controls require.
        objMsg.Invoke(New MethodInvoker(AddressOf objMsg.cmdClose.PerformClick))
        Assert.True(PumpUntil(Function() Not Application.OpenForms.OfType(Of frmMSG)().Any()))
    End Sub

    <Fact>
    Public Sub LaterStart_FollowsTheAutostartEntry()
        Dim f As frmSocketServer = Start(False, False)
        Assert.Equal("PORT : 65528", f.Text)
        Assert.False(f.ChkStartUp.Checked)
        Assert.True(f.Visible)
        Dim objArea As Rectangle = Screen.GetWorkingArea(f)
        ' The form sits in the working area's bottom right corner: a working area ending at 1920
        ' by 1040 with a 300 by 200 form gives 1620 by 840.
        Assert.Equal(New Point(objArea.Right - f.Width, objArea.Bottom - f.Height), f.Location)
        Assert.False(Listening())
        f.Close()

        ' With STARTUP:True and the Run entry, the receiver starts checked, hidden and listening.
        f = Start(True, True)
        Assert.True(f.ChkStartUp.Checked)
        Assert.False(f.Visible)
        Assert.True(PumpUntil(AddressOf Listening))
    End Sub

    <Fact>
    Public Sub FirstStart_RegistersSavesStartsAndHides()
        mobjForm = New frmSocketServer()
        ' With no ini and no Run entry, showing the form opens the first-start box; the assertions
        ' after it show that one Show registers, saves, hides and starts the server.
        Assert.Equal("でんごん君の初期設定が完了しました.", Answer(AddressOf mobjForm.Show, DialogResult.OK))

        Assert.Equal(mstrExe, RunEntry())
        Assert.Contains("STARTUP:True", File.ReadAllText(mstrIni))
        Assert.False(mobjForm.Visible)
        Assert.True(PumpUntil(AddressOf Listening))
    End Sub

    <Fact>
    Public Sub AutostartBox_RegistersAndStarts_UncheckingAsksBeforeDeleting()
        Dim f As frmSocketServer = Start(False, False)

        Assert.StartsWith("自動実行に登録し", Answer(Sub() f.ChkStartUp.Checked = True, DialogResult.OK))
        Assert.Equal(mstrExe, RunEntry())
        Assert.False(f.Visible)
        Assert.True(PumpUntil(AddressOf Listening))

        ' Answering No to the question keeps the box checked and the Run entry in place.
        Assert.Equal("自動起動を解除します." & vbCrLf & "よろしいですか?", Answer(Sub() f.ChkStartUp.Checked = False, DialogResult.No))
        Assert.True(f.ChkStartUp.Checked)
        Assert.NotNull(RunEntry())
        Answer(Sub() f.ChkStartUp.Checked = False, DialogResult.Yes)
        Assert.False(f.ChkStartUp.Checked)
        Assert.Null(RunEntry())
    End Sub

    <Fact>
    Public Sub TrayIconShowsOrHidesAndMinimizeHides()
        Dim f As frmSocketServer = Start(False, False)

        f.cmdMin.PerformClick()
        Assert.False(f.Visible)
        ' Raise calls the icon's non-public OnClick, as a real click does; each click toggles
        ' visibility, and showing also sets TopMost.
        Raise(f.objNotifyIcon, "OnClick")
        Assert.True(f.Visible)
        Assert.True(f.TopMost)
        Raise(f.objNotifyIcon, "OnClick")
        Assert.False(f.Visible)
    End Sub

    <Fact>
    Public Sub TitleDoubleClick_AsksThenSavesStopsTheServerAndEnds()
        Dim f As frmSocketServer = Start(True, True)
        Assert.True(PumpUntil(AddressOf Listening))

        Assert.Equal("でんごん君を終了します." & vbCrLf & "よろしいですか?", Answer(Sub() Raise(f.lblTitle, "OnDoubleClick"), DialogResult.No))
        Assert.False(f.IsDisposed)
        ' Deleting the ini here means the ini found later can only come from the save made while
        ' ending.
        File.Delete(mstrIni)
        Pump(200)
        Answer(Sub() Raise(f.lblTitle, "OnDoubleClick"), DialogResult.Yes)

        Assert.True(f.IsDisposed)
        Assert.Contains("STARTUP:True", File.ReadAllText(mstrIni))
        Assert.False(Listening())
    End Sub

    <Fact>
    Public Sub Receive_ShowsMarkedMessagesAndListensAgain()
        Start(True, True)
        ' A client that sends no line end and stays connected is dropped when its read times out.
        Assert.True(PumpUntil(AddressOf Listening))
        Pump(500)
        ' The client sends one byte, "A", with no line end and holds the connection for eleven
        ' seconds; the send after it must still be shown, so the server recovers from that client.
        Using objClient As New TcpClient("127.0.0.1", 65528)
            objClient.GetStream().WriteByte(65)
            Pump(11000)
        End Using

        ' The "MSG@" marker and the line end are not shown; only the text after the marker is.
        Send("127.0.0.1", "MSG@こんにちは" & vbLf)
        Dim objMsg As frmMSG = WaitMessage()
        Assert.Equal("こんにちは", objMsg.txtMsg.Text)
        Assert.True(objMsg.TopMost)
        CloseMessage(objMsg)

        ' Text without the marker, and the marker alone, show nothing.
        Send("::1", "no marker" & vbLf)
        Send("::1", "MSG@" & vbLf)
        ' Both sends go to the IPv6 loopback, so the server must accept IPv6 clients; the dialog
        ' found must be the "v6" one, since the two sends before it show none.
        Send("::1", "MSG@v6" & vbLf)
        objMsg = WaitMessage()
        Assert.Equal("v6", objMsg.txtMsg.Text)
        CloseMessage(objMsg)
    End Sub

    <Fact>
    Public Sub MessageDialog_FlashesAndClosesItselfAfter30Seconds()
        Dim objMsg As New frmMSG()
        Dim lstColor As New HashSet(Of Color)
        Dim dtmStart As Date = Now
        objMsg.Show()

        Assert.True(PumpUntil(Function()
                                  ' Background colours are sampled on every poll until the dialog
                                  ' disposes itself, to catch both flashing colours.
                                  If Not objMsg.IsDisposed Then lstColor.Add(objMsg.txtMsg.BackColor)
                                  Return objMsg.IsDisposed
                              End Function, 35000))

        ' The dialog must close itself between 29 and 33 seconds after Show; the 35-second limit
        ' leaves room for that.
        Assert.InRange((Now - dtmStart).TotalSeconds, 29, 33)
        Assert.Contains(Color.LightPink, lstColor)
        Assert.Contains(Color.LightBlue, lstColor)
    End Sub

    <Fact>
    Public Sub SecondCopy_EndsItselfAndTheFirstKeepsRunning()
        ' STARTUP:False keeps the separate processes from registering the Run entry.
        File.WriteAllText(mstrIni, "STARTUP:False" & vbCrLf)
        Dim objFirst As Process = Process.Start("mono", """" & mstrExe & """")
        Try
            ' Five seconds give the first copy time to start before the second is launched.
            Threading.Thread.Sleep(5000)
            Dim objSecond As Process = Process.Start("mono", """" & mstrExe & """")

            Assert.True(objSecond.WaitForExit(20000))
            Assert.False(objFirst.HasExited)
        Finally
            ' Finally kills the first copy even when an assertion fails, freeing the port for the
            ' following tests.
            objFirst.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub SendersSend_ShowsTheMessageAtTheReceiver()
        Start(True, True)
        Dim objSender As New sollaVik.frmSocketMsg()
        objSender.Show()
        ' The target is added to the list directly, without the sender's add buttons.
        objSender.lstTarget.Items.Add("localhost")
        objSender.txtMessage.Text = "end to end"

        ' The sender's send must reach the receiver in this same process, and its console waits
        ' return at once because of the constructor's SetIn.
        objSender.cmdSendMessage.PerformClick()

        Dim objMsg As frmMSG = WaitMessage()
        ' The receiver shows the sender's hh:mm stamp, CR LF and the text, without the "MSG@"
        ' marker.
        Assert.Matches("^\d\d:\d\d\r\nend to end$", objMsg.txtMsg.Text)
        CloseMessage(objMsg)
        objSender.Dispose()
    End Sub

End Class
