<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSocketMsg
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSocketMsg))
        Me.cmdMsg = New System.Windows.Forms.Button()
        Me.txtIpAddressText = New System.Windows.Forms.TextBox()
        Me.txtMessage = New System.Windows.Forms.TextBox()
        Me.lstTarget = New System.Windows.Forms.ListBox()
        Me.txtIpAddressAdd = New System.Windows.Forms.TextBox()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdDel1 = New System.Windows.Forms.Button()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.cmdSendMessage = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmdAddList = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtThreadNum = New System.Windows.Forms.TextBox()
        Me.objToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'cmdMsg
        '
        Me.cmdMsg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdMsg.Location = New System.Drawing.Point(207, 207)
        Me.cmdMsg.Name = "cmdMsg"
        Me.cmdMsg.Size = New System.Drawing.Size(92, 23)
        Me.cmdMsg.TabIndex = 0
        Me.cmdMsg.TabStop = False
        Me.cmdMsg.Text = "Message Test"
        Me.objToolTip.SetToolTip(Me.cmdMsg, "Test Sending")
        Me.cmdMsg.UseVisualStyleBackColor = False
        '
        'txtIpAddressText
        '
        Me.txtIpAddressText.Location = New System.Drawing.Point(58, 209)
        Me.txtIpAddressText.Name = "txtIpAddressText"
        Me.txtIpAddressText.Size = New System.Drawing.Size(143, 19)
        Me.txtIpAddressText.TabIndex = 1
        Me.txtIpAddressText.TabStop = False
        Me.objToolTip.SetToolTip(Me.txtIpAddressText, "ComputerName or IpAddress")
        '
        'txtMessage
        '
        Me.txtMessage.Location = New System.Drawing.Point(58, 184)
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.Size = New System.Drawing.Size(285, 19)
        Me.txtMessage.TabIndex = 2
        Me.txtMessage.TabStop = False
        '
        'lstTarget
        '
        Me.lstTarget.FormattingEnabled = True
        Me.lstTarget.ItemHeight = 12
        Me.lstTarget.Location = New System.Drawing.Point(58, 67)
        Me.lstTarget.Name = "lstTarget"
        Me.lstTarget.Size = New System.Drawing.Size(284, 112)
        Me.lstTarget.TabIndex = 3
        Me.lstTarget.TabStop = False
        Me.objToolTip.SetToolTip(Me.lstTarget, "Sending Target")
        '
        'txtIpAddressAdd
        '
        Me.txtIpAddressAdd.Location = New System.Drawing.Point(58, 40)
        Me.txtIpAddressAdd.Name = "txtIpAddressAdd"
        Me.txtIpAddressAdd.Size = New System.Drawing.Size(174, 19)
        Me.txtIpAddressAdd.TabIndex = 4
        '
        'cmdAdd
        '
        Me.cmdAdd.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdAdd.Location = New System.Drawing.Point(238, 38)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(39, 23)
        Me.cmdAdd.TabIndex = 5
        Me.cmdAdd.TabStop = False
        Me.cmdAdd.Text = "Add"
        Me.objToolTip.SetToolTip(Me.cmdAdd, "Add List")
        Me.cmdAdd.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 12)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "ComputerName or IpAddress"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 187)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(50, 12)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Message"
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.Color.Silver
        Me.cmdClose.Location = New System.Drawing.Point(283, 9)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(59, 23)
        Me.cmdClose.TabIndex = 8
        Me.cmdClose.TabStop = False
        Me.cmdClose.Text = "Close"
        Me.objToolTip.SetToolTip(Me.cmdClose, "Close")
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'cmdDel1
        '
        Me.cmdDel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdDel1.Location = New System.Drawing.Point(5, 156)
        Me.cmdDel1.Name = "cmdDel1"
        Me.cmdDel1.Size = New System.Drawing.Size(48, 23)
        Me.cmdDel1.TabIndex = 9
        Me.cmdDel1.Text = "Delete"
        Me.objToolTip.SetToolTip(Me.cmdDel1, "Delete List")
        Me.cmdDel1.UseVisualStyleBackColor = False
        '
        'lblMessage
        '
        Me.lblMessage.BackColor = System.Drawing.Color.Yellow
        Me.lblMessage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMessage.Location = New System.Drawing.Point(45, 110)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(262, 25)
        Me.lblMessage.TabIndex = 10
        Me.lblMessage.Text = "-"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdSendMessage
        '
        Me.cmdSendMessage.BackColor = System.Drawing.Color.Yellow
        Me.cmdSendMessage.Location = New System.Drawing.Point(283, 38)
        Me.cmdSendMessage.Name = "cmdSendMessage"
        Me.cmdSendMessage.Size = New System.Drawing.Size(59, 23)
        Me.cmdSendMessage.TabIndex = 11
        Me.cmdSendMessage.TabStop = False
        Me.cmdSendMessage.Text = "Send"
        Me.objToolTip.SetToolTip(Me.cmdSendMessage, "Sending Message")
        Me.cmdSendMessage.UseVisualStyleBackColor = False
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Green
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(201, 233)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(142, 18)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = " ※ /S:AUTO で自動実行"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdAddList
        '
        Me.cmdAddList.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdAddList.Location = New System.Drawing.Point(305, 207)
        Me.cmdAddList.Name = "cmdAddList"
        Me.cmdAddList.Size = New System.Drawing.Size(39, 23)
        Me.cmdAddList.TabIndex = 13
        Me.cmdAddList.TabStop = False
        Me.cmdAddList.Text = "Add"
        Me.objToolTip.SetToolTip(Me.cmdAddList, "Add List")
        Me.cmdAddList.UseVisualStyleBackColor = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(2, 236)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(40, 12)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "Thread"
        '
        'txtThreadNum
        '
        Me.txtThreadNum.Location = New System.Drawing.Point(58, 232)
        Me.txtThreadNum.MaxLength = 2
        Me.txtThreadNum.Name = "txtThreadNum"
        Me.txtThreadNum.Size = New System.Drawing.Size(31, 19)
        Me.txtThreadNum.TabIndex = 15
        Me.txtThreadNum.TabStop = False
        Me.txtThreadNum.Text = "20"
        Me.txtThreadNum.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'frmSocketMsg
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(358, 255)
        Me.Controls.Add(Me.txtThreadNum)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cmdAddList)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmdSendMessage)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.cmdDel1)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.txtIpAddressAdd)
        Me.Controls.Add(Me.lstTarget)
        Me.Controls.Add(Me.txtMessage)
        Me.Controls.Add(Me.txtIpAddressText)
        Me.Controls.Add(Me.cmdMsg)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSocketMsg"
        Me.Text = "SocketPort ="
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdMsg As System.Windows.Forms.Button
    Friend WithEvents txtIpAddressText As System.Windows.Forms.TextBox
    Friend WithEvents txtMessage As System.Windows.Forms.TextBox
    Friend WithEvents lstTarget As System.Windows.Forms.ListBox
    Friend WithEvents txtIpAddressAdd As System.Windows.Forms.TextBox
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdDel1 As System.Windows.Forms.Button
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents cmdSendMessage As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmdAddList As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtThreadNum As System.Windows.Forms.TextBox
    Friend WithEvents objToolTip As System.Windows.Forms.ToolTip

End Class
