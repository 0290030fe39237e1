<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSocketServer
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

	'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
	'Windows フォーム デザイナーを使用して変更できます。  
	'コード エディターを使って変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSocketServer))
        Me.ChkStartUp = New System.Windows.Forms.CheckBox()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.cmdMin = New System.Windows.Forms.Button()
        Me.objNotifyIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.SuspendLayout()
        '
        'ChkStartUp
        '
        Me.ChkStartUp.AutoSize = True
        Me.ChkStartUp.Location = New System.Drawing.Point(3, 46)
        Me.ChkStartUp.Name = "ChkStartUp"
        Me.ChkStartUp.Size = New System.Drawing.Size(72, 16)
        Me.ChkStartUp.TabIndex = 0
        Me.ChkStartUp.Text = "自動実行"
        Me.ChkStartUp.UseVisualStyleBackColor = True
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.Navy
        Me.lblTitle.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTitle.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(3, 9)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(140, 23)
        Me.lblTitle.TabIndex = 1
        Me.lblTitle.Text = "で・ん・ご・ん・君"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdMin
        '
        Me.cmdMin.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdMin.Location = New System.Drawing.Point(87, 42)
        Me.cmdMin.Name = "cmdMin"
        Me.cmdMin.Size = New System.Drawing.Size(56, 23)
        Me.cmdMin.TabIndex = 2
        Me.cmdMin.Text = "最小化"
        Me.cmdMin.UseVisualStyleBackColor = True
        '
        'objNotifyIcon
        '
        Me.objNotifyIcon.Icon = CType(resources.GetObject("objNotifyIcon.Icon"), System.Drawing.Icon)
        Me.objNotifyIcon.Text = "でんごん君"
        Me.objNotifyIcon.Visible = True
        '
        'frmSocketServer
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(147, 74)
        Me.Controls.Add(Me.cmdMin)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.ChkStartUp)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSocketServer"
        Me.ShowInTaskbar = False
        Me.Text = "Message"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
	Friend WithEvents ChkStartUp As System.Windows.Forms.CheckBox
	Friend WithEvents lblTitle As System.Windows.Forms.Label
	Friend WithEvents cmdMin As System.Windows.Forms.Button
	Friend WithEvents objNotifyIcon As System.Windows.Forms.NotifyIcon

End Class
