<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
            ' Mono's NotifyIcon(IContainer) leaves the icon out of components; left to its finalizer,
            ' the icon hangs or crashes the program's end.
            NotifyIcon1.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.Button13 = New System.Windows.Forms.Button()
        Me.TextBoxPhoneNumber = New System.Windows.Forms.ComboBox()
        Me.TrackBarSpeaker = New System.Windows.Forms.TrackBar()
        Me.TrackBarMicrophone = New System.Windows.Forms.TrackBar()
        Me.ListBoxSIPLog = New System.Windows.Forms.ListBox()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.Button17 = New System.Windows.Forms.Button()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.SIPID = New System.Windows.Forms.Label()
        Me.Balance = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.CallTime = New System.Windows.Forms.Label()
        Me.FormSkin1 = New Skinner.FormSkin()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Button19 = New System.Windows.Forms.Button()
        Me.Button18 = New System.Windows.Forms.Button()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Button16 = New System.Windows.Forms.Button()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.ButtonHangUp = New System.Windows.Forms.Button()
        Me.ButtonDial = New System.Windows.Forms.Button()
        CType(Me.TrackBarSpeaker, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TrackBarMicrophone, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Button1.Location = New System.Drawing.Point(17, 199)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 27)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Button2.Location = New System.Drawing.Point(94, 199)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 27)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Button3.Location = New System.Drawing.Point(171, 199)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(75, 27)
        Me.Button3.TabIndex = 7
        Me.Button3.Text = "3"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Button4.Location = New System.Drawing.Point(17, 232)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(75, 27)
        Me.Button4.TabIndex = 8
        Me.Button4.Text = "4"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Button5.Location = New System.Drawing.Point(94, 232)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(75, 27)
        Me.Button5.TabIndex = 9
        Me.Button5.Text = "5"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Button6.Location = New System.Drawing.Point(171, 232)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(75, 27)
        Me.Button6.TabIndex = 10
        Me.Button6.Text = "6"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Button7.Location = New System.Drawing.Point(17, 265)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(75, 27)
        Me.Button7.TabIndex = 11
        Me.Button7.Text = "7"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Button8
        '
        Me.Button8.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Button8.Location = New System.Drawing.Point(94, 265)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(75, 27)
        Me.Button8.TabIndex = 12
        Me.Button8.Text = "8"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Button9
        '
        Me.Button9.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Button9.Location = New System.Drawing.Point(171, 265)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(75, 27)
        Me.Button9.TabIndex = 13
        Me.Button9.Text = "9"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'Button10
        '
        Me.Button10.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Button10.Location = New System.Drawing.Point(17, 298)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(75, 27)
        Me.Button10.TabIndex = 14
        Me.Button10.Text = "*"
        Me.Button10.UseVisualStyleBackColor = True
        '
        'Button11
        '
        Me.Button11.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Button11.Location = New System.Drawing.Point(94, 298)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(75, 27)
        Me.Button11.TabIndex = 15
        Me.Button11.Text = "0"
        Me.Button11.UseVisualStyleBackColor = True
        '
        'Button12
        '
        Me.Button12.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Button12.Location = New System.Drawing.Point(171, 298)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(75, 27)
        Me.Button12.TabIndex = 16
        Me.Button12.Text = "#"
        Me.Button12.UseVisualStyleBackColor = True
        '
        'Button13
        '
        Me.Button13.Location = New System.Drawing.Point(224, 128)
        Me.Button13.Name = "Button13"
        Me.Button13.Size = New System.Drawing.Size(22, 23)
        Me.Button13.TabIndex = 1
        Me.Button13.Text = "<"
        Me.Button13.UseVisualStyleBackColor = True
        '
        'TextBoxPhoneNumber
        '
        Me.TextBoxPhoneNumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.TextBoxPhoneNumber.FormattingEnabled = True
        Me.TextBoxPhoneNumber.Location = New System.Drawing.Point(18, 128)
        Me.TextBoxPhoneNumber.Name = "TextBoxPhoneNumber"
        Me.TextBoxPhoneNumber.Size = New System.Drawing.Size(202, 23)
        Me.TextBoxPhoneNumber.TabIndex = 0
        '
        'TrackBarSpeaker
        '
        Me.TrackBarSpeaker.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(229, Byte), Integer))
        Me.TrackBarSpeaker.Location = New System.Drawing.Point(31, 364)
        Me.TrackBarSpeaker.Maximum = 65535
        Me.TrackBarSpeaker.Name = "TrackBarSpeaker"
        Me.TrackBarSpeaker.Size = New System.Drawing.Size(197, 42)
        Me.TrackBarSpeaker.TabIndex = 20
        Me.TrackBarSpeaker.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'TrackBarMicrophone
        '
        Me.TrackBarMicrophone.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(229, Byte), Integer))
        Me.TrackBarMicrophone.Location = New System.Drawing.Point(31, 389)
        Me.TrackBarMicrophone.Maximum = 65535
        Me.TrackBarMicrophone.Name = "TrackBarMicrophone"
        Me.TrackBarMicrophone.Size = New System.Drawing.Size(197, 42)
        Me.TrackBarMicrophone.TabIndex = 21
        Me.TrackBarMicrophone.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'ListBoxSIPLog
        '
        Me.ListBoxSIPLog.FormattingEnabled = True
        Me.ListBoxSIPLog.Location = New System.Drawing.Point(18, 65)
        Me.ListBoxSIPLog.Name = "ListBoxSIPLog"
        Me.ListBoxSIPLog.ScrollAlwaysVisible = True
        Me.ListBoxSIPLog.Size = New System.Drawing.Size(228, 56)
        Me.ListBoxSIPLog.TabIndex = 20
        '
        'Button14
        '
        Me.Button14.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Button14.Location = New System.Drawing.Point(108, 161)
        Me.Button14.Name = "Button14"
        Me.Button14.Size = New System.Drawing.Size(48, 27)
        Me.Button14.TabIndex = 3
        Me.Button14.Text = "SMS"
        Me.Button14.UseVisualStyleBackColor = True
        '
        'Button17
        '
        Me.Button17.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Button17.Location = New System.Drawing.Point(224, 393)
        Me.Button17.Margin = New System.Windows.Forms.Padding(0)
        Me.Button17.Name = "Button17"
        Me.Button17.Size = New System.Drawing.Size(22, 19)
        Me.Button17.TabIndex = 22
        Me.Button17.Text = "X"
        Me.Button17.UseVisualStyleBackColor = True
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(229, Byte), Integer))
        Me.LinkLabel1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(229, Byte), Integer))
        Me.LinkLabel1.Location = New System.Drawing.Point(15, 412)
        Me.LinkLabel1.MinimumSize = New System.Drawing.Size(230, 0)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(230, 13)
        Me.LinkLabel1.TabIndex = 23
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "http://www.voip-provider.example"
        Me.LinkLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SIPID
        '
        Me.SIPID.AutoSize = True
        Me.SIPID.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(229, Byte), Integer))
        Me.SIPID.Location = New System.Drawing.Point(57, 45)
        Me.SIPID.Name = "SIPID"
        Me.SIPID.Size = New System.Drawing.Size(35, 13)
        Me.SIPID.TabIndex = 28
        Me.SIPID.Text = "SIPID"
        '
        'Balance
        '
        Me.Balance.AutoSize = True
        Me.Balance.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(229, Byte), Integer))
        Me.Balance.Location = New System.Drawing.Point(183, 45)
        Me.Balance.Name = "Balance"
        Me.Balance.Size = New System.Drawing.Size(56, 13)
        Me.Balance.TabIndex = 29
        Me.Balance.Text = "BALANCE"
        Me.Balance.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Timer1
        '
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(229, Byte), Integer))
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.Label1.Location = New System.Drawing.Point(211, 425)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 13)
        Me.Label1.TabIndex = 30
        Me.Label1.Text = "v. 2.02"
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Text = "NotifyIcon1"
        Me.NotifyIcon1.Visible = True
        '
        'CallTime
        '
        Me.CallTime.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(229, Byte), Integer))
        Me.CallTime.Location = New System.Drawing.Point(125, 45)
        Me.CallTime.Name = "CallTime"
        Me.CallTime.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CallTime.Size = New System.Drawing.Size(40, 13)
        Me.CallTime.TabIndex = 31
        Me.CallTime.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FormSkin1
        '
        Me.FormSkin1.BackColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(121, Byte), Integer), CType(CType(121, Byte), Integer))
        Me.FormSkin1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FormSkin1.ForeColor = System.Drawing.Color.Black
        Me.FormSkin1.Location = New System.Drawing.Point(0, 0)
        Me.FormSkin1.Name = "FormSkin1"
        Me.FormSkin1.Size = New System.Drawing.Size(258, 445)
        Me.FormSkin1.TabIndex = 0
        '
        'Timer2
        '
        '
        'Button19
        '
        Me.Button19.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Button19.Image = My.Resources.Resources.call3
        Me.Button19.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button19.Location = New System.Drawing.Point(133, 335)
        Me.Button19.Name = "Button19"
        Me.Button19.Padding = New System.Windows.Forms.Padding(3, 0, 0, 1)
        Me.Button19.Size = New System.Drawing.Size(55, 26)
        Me.Button19.TabIndex = 32
        Me.Button19.UseVisualStyleBackColor = True
        '
        'Button18
        '
        Me.Button18.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.Button18.Image = My.Resources.Resources.earth2
        Me.Button18.Location = New System.Drawing.Point(76, 335)
        Me.Button18.Name = "Button18"
        Me.Button18.Padding = New System.Windows.Forms.Padding(2, 0, 2, 3)
        Me.Button18.Size = New System.Drawing.Size(55, 26)
        Me.Button18.TabIndex = 18
        Me.Button18.UseVisualStyleBackColor = True
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(229, Byte), Integer))
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(17, 393)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(22, 19)
        Me.PictureBox2.TabIndex = 25
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(229, Byte), Integer))
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(18, 367)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(21, 20)
        Me.PictureBox1.TabIndex = 24
        Me.PictureBox1.TabStop = False
        '
        'Button16
        '
        Me.Button16.Image = My.Resources.Resources.history
        Me.Button16.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.Button16.Location = New System.Drawing.Point(190, 335)
        Me.Button16.Name = "Button16"
        Me.Button16.Size = New System.Drawing.Size(56, 26)
        Me.Button16.TabIndex = 19
        Me.Button16.UseVisualStyleBackColor = True
        '
        'Button15
        '
        Me.Button15.Image = My.Resources.Resources.nastr_fin
        Me.Button15.Location = New System.Drawing.Point(18, 335)
        Me.Button15.Name = "Button15"
        Me.Button15.Size = New System.Drawing.Size(56, 26)
        Me.Button15.TabIndex = 17
        Me.Button15.UseVisualStyleBackColor = True
        '
        'ButtonHangUp
        '
        Me.ButtonHangUp.Image = My.Resources.Resources.Hungdown_fin
        Me.ButtonHangUp.Location = New System.Drawing.Point(158, 161)
        Me.ButtonHangUp.Name = "ButtonHangUp"
        Me.ButtonHangUp.Size = New System.Drawing.Size(89, 27)
        Me.ButtonHangUp.TabIndex = 4
        Me.ButtonHangUp.UseVisualStyleBackColor = True
        '
        'ButtonDial
        '
        Me.ButtonDial.Image = My.Resources.Resources.Hungup_fin
        Me.ButtonDial.Location = New System.Drawing.Point(17, 161)
        Me.ButtonDial.Margin = New System.Windows.Forms.Padding(0)
        Me.ButtonDial.Name = "ButtonDial"
        Me.ButtonDial.Size = New System.Drawing.Size(89, 27)
        Me.ButtonDial.TabIndex = 2
        Me.ButtonDial.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(258, 445)
        Me.Controls.Add(Me.Button19)
        Me.Controls.Add(Me.CallTime)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button18)
        Me.Controls.Add(Me.Balance)
        Me.Controls.Add(Me.SIPID)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.Button17)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Button16)
        Me.Controls.Add(Me.Button15)
        Me.Controls.Add(Me.Button14)
        Me.Controls.Add(Me.ListBoxSIPLog)
        Me.Controls.Add(Me.TrackBarMicrophone)
        Me.Controls.Add(Me.TrackBarSpeaker)
        Me.Controls.Add(Me.ButtonHangUp)
        Me.Controls.Add(Me.ButtonDial)
        Me.Controls.Add(Me.TextBoxPhoneNumber)
        Me.Controls.Add(Me.Button13)
        Me.Controls.Add(Me.Button12)
        Me.Controls.Add(Me.Button11)
        Me.Controls.Add(Me.Button10)
        Me.Controls.Add(Me.Button9)
        Me.Controls.Add(Me.Button8)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.FormSkin1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "SIP-System"
        Me.TransparencyKey = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(121, Byte), Integer), CType(CType(121, Byte), Integer))
        CType(Me.TrackBarSpeaker, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TrackBarMicrophone, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend WithEvents Button13 As System.Windows.Forms.Button
    Friend WithEvents TextBoxPhoneNumber As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonDial As System.Windows.Forms.Button
    Friend WithEvents ButtonHangUp As System.Windows.Forms.Button
    Friend WithEvents TrackBarMicrophone As System.Windows.Forms.TrackBar
    Friend WithEvents ListBoxSIPLog As System.Windows.Forms.ListBox
    Friend WithEvents Button14 As System.Windows.Forms.Button
    Friend WithEvents Button15 As System.Windows.Forms.Button
    Friend WithEvents Button16 As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Button17 As System.Windows.Forms.Button
    Public WithEvents TrackBarSpeaker As System.Windows.Forms.TrackBar
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents SIPID As System.Windows.Forms.Label
    Friend WithEvents Balance As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Button18 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents CallTime As System.Windows.Forms.Label
    Friend WithEvents FormSkin1 As Skinner.FormSkin
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents Button19 As System.Windows.Forms.Button

End Class
