Option Explicit On
Imports VB = Microsoft.VisualBasic
Public Class frmMSG
    ''' <summary>
    ''' Holds the pIn2Number result for the end time formatted as HHmmss, shown only in the hidden
    ''' lblEndTime.
    ''' </summary>
    Dim mlngStartHMS As Long = 0
    Dim mintCount As Integer = 0
    Dim mdtmEnd As Date
    Private Sub frmMSG_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblEndTime.Visible = False
        ' One-second ticks drive both the colour blink and the automatic close.
        objTimer.Interval = 1000
        objTimer.Start()

        ' Loaded at 14:05:10, the form closes on the first tick after 14:05:40.
        mdtmEnd = DateAdd(DateInterval.Second, 30, Now)
        mlngStartHMS = pIn2Number(mdtmEnd.ToString("HHmmss"))
        lblEndTime.Text = mlngStartHMS.ToString

    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub objTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles objTimer.Tick
        If Now > mdtmEnd Then
            objTimer.Stop()
            Me.Close()
        Else
            mintCount += 1
            ' Odd counts give LightBlue and even counts LightPink, so the colour swaps every tick.
            If mintCount Mod 2 = 0 Then
                txtMsg.BackColor = Color.LightPink
            Else
                txtMsg.BackColor = Color.LightBlue
            End If
        End If
    End Sub
End Class
