<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLuClient
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Once only: under Mono, Application.Exit in cancelNotificationWindow closes and so disposes this form again.
        Static isClosing As Boolean
        If Not isClosing Then isClosing = True : cancelNotificationWindow()

        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLuClient))
        Me.lblDays = New System.Windows.Forms.Label()
        Me.DaysUpDown = New System.Windows.Forms.NumericUpDown()
        Me.btnMoreInfo = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.lstboxMessages = New System.Windows.Forms.ListBox()
        Me.ListBoxToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.btnSettings = New System.Windows.Forms.Button()
        Me.btnAbout = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.txtRememberMe = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtNoNotificationFound = New System.Windows.Forms.TextBox()
        CType(Me.DaysUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDays
        '
        Me.lblDays.AutoSize = True
        Me.lblDays.BackColor = System.Drawing.Color.Transparent
        Me.lblDays.Location = New System.Drawing.Point(412, 89)
        Me.lblDays.Name = "lblDays"
        Me.lblDays.Size = New System.Drawing.Size(32, 13)
        Me.lblDays.TabIndex = 10
        Me.lblDays.Text = "Tage"
        '
        'DaysUpDown
        '
        Me.DaysUpDown.Location = New System.Drawing.Point(369, 84)
        Me.DaysUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.DaysUpDown.Name = "DaysUpDown"
        Me.DaysUpDown.Size = New System.Drawing.Size(44, 20)
        Me.DaysUpDown.TabIndex = 9
        Me.DaysUpDown.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'btnMoreInfo
        '
        Me.btnMoreInfo.Enabled = False
        Me.btnMoreInfo.Location = New System.Drawing.Point(6, 82)
        Me.btnMoreInfo.Name = "btnMoreInfo"
        Me.btnMoreInfo.Size = New System.Drawing.Size(90, 22)
        Me.btnMoreInfo.TabIndex = 7
        Me.btnMoreInfo.Text = "Mehr..."
        Me.btnMoreInfo.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(221, 11)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 22)
        Me.btnClose.TabIndex = 13
        Me.btnClose.Text = "OK"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'lstboxMessages
        '
        Me.lstboxMessages.BackColor = System.Drawing.Color.White
        Me.lstboxMessages.FormattingEnabled = True
        Me.lstboxMessages.Location = New System.Drawing.Point(6, 6)
        Me.lstboxMessages.Name = "lstboxMessages"
        Me.lstboxMessages.Size = New System.Drawing.Size(441, 69)
        Me.lstboxMessages.TabIndex = 14
        '
        'btnHelp
        '
        Me.btnHelp.Location = New System.Drawing.Point(301, 11)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(75, 22)
        Me.btnHelp.TabIndex = 16
        Me.btnHelp.Text = "Hilfe"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'btnSettings
        '
        Me.btnSettings.Location = New System.Drawing.Point(180, 82)
        Me.btnSettings.Name = "btnSettings"
        Me.btnSettings.Size = New System.Drawing.Size(90, 22)
        Me.btnSettings.TabIndex = 17
        Me.btnSettings.Text = "Einstellungen..."
        Me.btnSettings.UseVisualStyleBackColor = True
        '
        'btnAbout
        '
        Me.btnAbout.Location = New System.Drawing.Point(101, 82)
        Me.btnAbout.Name = "btnAbout"
        Me.btnAbout.Size = New System.Drawing.Size(74, 22)
        Me.btnAbout.TabIndex = 18
        Me.btnAbout.Text = "Info"
        Me.btnAbout.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = CType(resources.GetObject("PictureBox1.InitialImage"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(6, 149)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(80, 24)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 19
        Me.PictureBox1.TabStop = False
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'txtRememberMe
        '
        Me.txtRememberMe.Location = New System.Drawing.Point(274, 89)
        Me.txtRememberMe.Name = "txtRememberMe"
        Me.txtRememberMe.Size = New System.Drawing.Size(90, 13)
        Me.txtRememberMe.TabIndex = 20
        Me.txtRememberMe.Text = "Erneut erinnern in"
        Me.txtRememberMe.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(380, 11)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 22)
        Me.btnCancel.TabIndex = 21
        Me.btnCancel.Text = "Abbrechen"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnCancel)
        Me.GroupBox1.Controls.Add(Me.btnHelp)
        Me.GroupBox1.Controls.Add(Me.btnClose)
        Me.GroupBox1.Location = New System.Drawing.Point(-8, 104)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(466, 39)
        Me.GroupBox1.TabIndex = 22
        Me.GroupBox1.TabStop = False
        '
        'txtNoNotificationFound
        '
        Me.txtNoNotificationFound.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNoNotificationFound.Location = New System.Drawing.Point(6, 6)
        Me.txtNoNotificationFound.Multiline = True
        Me.txtNoNotificationFound.Name = "txtNoNotificationFound"
        Me.txtNoNotificationFound.ReadOnly = True
        Me.txtNoNotificationFound.Size = New System.Drawing.Size(441, 70)
        Me.txtNoNotificationFound.TabIndex = 22
        Me.txtNoNotificationFound.Text = "No notifications  found "
        '
        'frmLuClient
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(454, 177)
        Me.Controls.Add(Me.txtNoNotificationFound)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.txtRememberMe)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.btnAbout)
        Me.Controls.Add(Me.btnSettings)
        Me.Controls.Add(Me.lstboxMessages)
        Me.Controls.Add(Me.lblDays)
        Me.Controls.Add(Me.DaysUpDown)
        Me.Controls.Add(Me.btnMoreInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLuClient"
        Me.ShowInTaskbar = False
        Me.Text = "Zallanex Electric Software Update"
        CType(Me.DaysUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblDays As System.Windows.Forms.Label
    Friend WithEvents DaysUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnMoreInfo As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents lstboxMessages As System.Windows.Forms.ListBox
    Friend WithEvents ListBoxToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents btnSettings As System.Windows.Forms.Button
    Friend WithEvents btnAbout As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents txtRememberMe As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtNoNotificationFound As System.Windows.Forms.TextBox

End Class
