Partial Class FormMain
    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (Not components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    #Region "Windows Form Designer generated code"

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.txtCurrentCommand = New System.Windows.Forms.TextBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.btnSendString = New System.Windows.Forms.Button()
        Me.panel1 = New System.Windows.Forms.Panel()
        Me.listBox1 = New System.Windows.Forms.ListBox()
        Me.btnPlayLoop = New System.Windows.Forms.Button()
        Me.txtCommandLog = New System.Windows.Forms.TextBox()
        Me.lblCommandLog = New System.Windows.Forms.Label()
        Me.lblCurrentCommand = New System.Windows.Forms.Label()
        Me.timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'txtCurrentCommand
        '
        Me.txtCurrentCommand.Location = New System.Drawing.Point(15, 524)
        Me.txtCurrentCommand.Multiline = True
        Me.txtCurrentCommand.Name = "txtCurrentCommand"
        Me.txtCurrentCommand.Size = New System.Drawing.Size(283, 95)
        Me.txtCurrentCommand.TabIndex = 0
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(15, 661)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(50, 13)
        Me.lblStatus.TabIndex = 1
        Me.lblStatus.Text = " lblStatus"
        '
        'btnSendString
        '
        Me.btnSendString.Location = New System.Drawing.Point(15, 628)
        Me.btnSendString.Name = "btnSendString"
        Me.btnSendString.Size = New System.Drawing.Size(75, 20)
        Me.btnSendString.TabIndex = 2
        Me.btnSendString.Text = "Send String"
        Me.btnSendString.UseVisualStyleBackColor = True
        '
        'panel1
        '
        Me.panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panel1.Location = New System.Drawing.Point(309, 8)
        Me.panel1.Name = "panel1"
        Me.panel1.Size = New System.Drawing.Size(640, 640)
        Me.panel1.TabIndex = 3
        '
        'listBox1
        '
        Me.listBox1.FormattingEnabled = True
        Me.listBox1.Location = New System.Drawing.Point(12, 8)
        Me.listBox1.Name = "listBox1"
        Me.listBox1.Size = New System.Drawing.Size(283, 238)
        Me.listBox1.TabIndex = 4
        '
        'btnPlayLoop
        '
        Me.btnPlayLoop.Location = New System.Drawing.Point(12, 252)
        Me.btnPlayLoop.Name = "btnPlayLoop"
        Me.btnPlayLoop.Size = New System.Drawing.Size(75, 23)
        Me.btnPlayLoop.TabIndex = 5
        Me.btnPlayLoop.Text = "Play Loop"
        Me.btnPlayLoop.UseVisualStyleBackColor = True
        '
        'txtCommandLog
        '
        Me.txtCommandLog.Location = New System.Drawing.Point(15, 310)
        Me.txtCommandLog.Multiline = True
        Me.txtCommandLog.Name = "txtCommandLog"
        Me.txtCommandLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtCommandLog.Size = New System.Drawing.Size(283, 181)
        Me.txtCommandLog.TabIndex = 8
        '
        'lblCommandLog
        '
        Me.lblCommandLog.AutoSize = True
        Me.lblCommandLog.Location = New System.Drawing.Point(15, 294)
        Me.lblCommandLog.Name = "lblCommandLog"
        Me.lblCommandLog.Size = New System.Drawing.Size(75, 13)
        Me.lblCommandLog.TabIndex = 9
        Me.lblCommandLog.Text = "Command Log"
        '
        'lblCurrentCommand
        '
        Me.lblCurrentCommand.AutoSize = True
        Me.lblCurrentCommand.Location = New System.Drawing.Point(15, 508)
        Me.lblCurrentCommand.Name = "lblCurrentCommand"
        Me.lblCurrentCommand.Size = New System.Drawing.Size(91, 13)
        Me.lblCurrentCommand.TabIndex = 10
        Me.lblCurrentCommand.Text = "Current Command"
        '
        'timer1
        '
        Me.timer1.Interval = 500
        '
        'FormMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(961, 683)
        Me.Controls.Add(Me.lblCurrentCommand)
        Me.Controls.Add(Me.lblCommandLog)
        Me.Controls.Add(Me.txtCommandLog)
        Me.Controls.Add(Me.btnPlayLoop)
        Me.Controls.Add(Me.listBox1)
        Me.Controls.Add(Me.panel1)
        Me.Controls.Add(Me.btnSendString)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.txtCurrentCommand)
        Me.Name = "FormMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Fun with Video"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    #End Region

    Private txtCurrentCommand As System.Windows.Forms.TextBox
    Private lblStatus As System.Windows.Forms.Label
    Private WithEvents btnSendString As System.Windows.Forms.Button
    Private WithEvents panel1 As System.Windows.Forms.Panel
    Private listBox1 As System.Windows.Forms.ListBox
    Private WithEvents btnPlayLoop As System.Windows.Forms.Button
    Private txtCommandLog As System.Windows.Forms.TextBox
    Private lblCommandLog As System.Windows.Forms.Label
    Private lblCurrentCommand As System.Windows.Forms.Label
    Private WithEvents timer1 As System.Windows.Forms.Timer
End Class
