<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLuSettings
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLuSettings))
        Me.lblCheckFrequenz = New System.Windows.Forms.Label()
        Me.iFrequenzPicker = New System.Windows.Forms.NumericUpDown()
        Me.cmbFrequenzUnits = New System.Windows.Forms.ComboBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblConfigDir = New System.Windows.Forms.Label()
        Me.txtConfigDir = New System.Windows.Forms.TextBox()
        Me.btnChooseConfigDirectory = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.lblProgramDir = New System.Windows.Forms.Label()
        Me.btnChooseApplicationDirectory = New System.Windows.Forms.Button()
        Me.txtApplicationDirectory = New System.Windows.Forms.TextBox()
        Me.FolderBrowserDialog2 = New System.Windows.Forms.FolderBrowserDialog()
        Me.FolderBrowserDialog3 = New System.Windows.Forms.FolderBrowserDialog()
        Me.lblBlockedTill = New System.Windows.Forms.Label()
        Me.txtNoNotificationTill = New System.Windows.Forms.TextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.btnImport = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.cmbLanguages = New System.Windows.Forms.ComboBox()
        Me.lblLanguage = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.btnResetNotificationDate = New System.Windows.Forms.Button()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.lstSwUnderLUControll = New System.Windows.Forms.ListBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.lblLogDir = New System.Windows.Forms.Label()
        Me.btnViewAppLogFile = New System.Windows.Forms.Button()
        Me.txtLogDirectory = New System.Windows.Forms.TextBox()
        Me.btnViewSrvLogFile = New System.Windows.Forms.Button()
        Me.btnChooseLogDirectory = New System.Windows.Forms.Button()
        Me.chkBoxLogService = New System.Windows.Forms.CheckBox()
        Me.chkBoxLogApplication = New System.Windows.Forms.CheckBox()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.OpenFileDialog2 = New System.Windows.Forms.OpenFileDialog()
        Me.ttConfigDir = New System.Windows.Forms.ToolTip(Me.components)
        Me.ttAppDir = New System.Windows.Forms.ToolTip(Me.components)
        Me.ttLogDir = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.iFrequenzPicker, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblCheckFrequenz
        '
        Me.lblCheckFrequenz.AutoSize = True
        Me.lblCheckFrequenz.Location = New System.Drawing.Point(10, 23)
        Me.lblCheckFrequenz.Name = "lblCheckFrequenz"
        Me.lblCheckFrequenz.Size = New System.Drawing.Size(133, 13)
        Me.lblCheckFrequenz.TabIndex = 0
        Me.lblCheckFrequenz.Text = "Nach Updates suchen alle"
        '
        'iFrequenzPicker
        '
        Me.iFrequenzPicker.Location = New System.Drawing.Point(210, 16)
        Me.iFrequenzPicker.Name = "iFrequenzPicker"
        Me.iFrequenzPicker.Size = New System.Drawing.Size(38, 20)
        Me.iFrequenzPicker.TabIndex = 2
        '
        'cmbFrequenzUnits
        '
        Me.cmbFrequenzUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFrequenzUnits.FormattingEnabled = True
        Me.cmbFrequenzUnits.Location = New System.Drawing.Point(253, 16)
        Me.cmbFrequenzUnits.Name = "cmbFrequenzUnits"
        Me.cmbFrequenzUnits.Size = New System.Drawing.Size(70, 21)
        Me.cmbFrequenzUnits.TabIndex = 3
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(339, 14)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(76, 23)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(503, 14)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(76, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Abbbrechen"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblConfigDir
        '
        Me.lblConfigDir.AutoSize = True
        Me.lblConfigDir.Location = New System.Drawing.Point(10, 78)
        Me.lblConfigDir.Name = "lblConfigDir"
        Me.lblConfigDir.Size = New System.Drawing.Size(131, 13)
        Me.lblConfigDir.TabIndex = 6
        Me.lblConfigDir.Text = "Konfigarations-Verzeichnis"
        '
        'txtConfigDir
        '
        Me.txtConfigDir.AcceptsReturn = True
        Me.txtConfigDir.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtConfigDir.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.txtConfigDir.Location = New System.Drawing.Point(210, 75)
        Me.txtConfigDir.Name = "txtConfigDir"
        Me.txtConfigDir.ReadOnly = True
        Me.txtConfigDir.Size = New System.Drawing.Size(333, 20)
        Me.txtConfigDir.TabIndex = 7
        '
        'btnChooseConfigDirectory
        '
        Me.btnChooseConfigDirectory.Location = New System.Drawing.Point(179, 74)
        Me.btnChooseConfigDirectory.Name = "btnChooseConfigDirectory"
        Me.btnChooseConfigDirectory.Size = New System.Drawing.Size(25, 22)
        Me.btnChooseConfigDirectory.TabIndex = 8
        Me.btnChooseConfigDirectory.Text = "..."
        Me.btnChooseConfigDirectory.UseVisualStyleBackColor = True
        '
        'lblProgramDir
        '
        Me.lblProgramDir.AutoSize = True
        Me.lblProgramDir.Location = New System.Drawing.Point(10, 110)
        Me.lblProgramDir.Name = "lblProgramDir"
        Me.lblProgramDir.Size = New System.Drawing.Size(111, 13)
        Me.lblProgramDir.TabIndex = 9
        Me.lblProgramDir.Text = "Programm-Verzeichnis"
        '
        'btnChooseApplicationDirectory
        '
        Me.btnChooseApplicationDirectory.Location = New System.Drawing.Point(179, 105)
        Me.btnChooseApplicationDirectory.Name = "btnChooseApplicationDirectory"
        Me.btnChooseApplicationDirectory.Size = New System.Drawing.Size(25, 22)
        Me.btnChooseApplicationDirectory.TabIndex = 10
        Me.btnChooseApplicationDirectory.Text = "..."
        Me.btnChooseApplicationDirectory.UseVisualStyleBackColor = True
        '
        'txtApplicationDirectory
        '
        Me.txtApplicationDirectory.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtApplicationDirectory.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.txtApplicationDirectory.Location = New System.Drawing.Point(210, 107)
        Me.txtApplicationDirectory.Name = "txtApplicationDirectory"
        Me.txtApplicationDirectory.ReadOnly = True
        Me.txtApplicationDirectory.Size = New System.Drawing.Size(332, 20)
        Me.txtApplicationDirectory.TabIndex = 11
        '
        'lblBlockedTill
        '
        Me.lblBlockedTill.AutoSize = True
        Me.lblBlockedTill.Location = New System.Drawing.Point(10, 49)
        Me.lblBlockedTill.Name = "lblBlockedTill"
        Me.lblBlockedTill.Size = New System.Drawing.Size(136, 13)
        Me.lblBlockedTill.TabIndex = 18
        Me.lblBlockedTill.Text = "Keine Benachrichtigung bis"
        '
        'txtNoNotificationTill
        '
        Me.txtNoNotificationTill.Location = New System.Drawing.Point(210, 46)
        Me.txtNoNotificationTill.Name = "txtNoNotificationTill"
        Me.txtNoNotificationTill.ReadOnly = True
        Me.txtNoNotificationTill.Size = New System.Drawing.Size(112, 20)
        Me.txtNoNotificationTill.TabIndex = 19
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'btnImport
        '
        Me.btnImport.Location = New System.Drawing.Point(380, 18)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(171, 23)
        Me.btnImport.TabIndex = 20
        Me.btnImport.Text = "XML Konfiguration importieren..."
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.DefaultExt = LU_XML_FILE_EXTENSION
        '
        'cmbLanguages
        '
        Me.cmbLanguages.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLanguages.FormattingEnabled = True
        Me.cmbLanguages.Items.AddRange(New Object() {"Englisch", "Deutsch", "Fanzösisch", "Italienisch", "Spainisch", "Portugiesich", "Japanisch", "Chinesisch"})
        Me.cmbLanguages.Location = New System.Drawing.Point(210, 133)
        Me.cmbLanguages.Name = "cmbLanguages"
        Me.cmbLanguages.Size = New System.Drawing.Size(142, 21)
        Me.cmbLanguages.TabIndex = 25
        '
        'lblLanguage
        '
        Me.lblLanguage.AutoSize = True
        Me.lblLanguage.Location = New System.Drawing.Point(11, 141)
        Me.lblLanguage.Name = "lblLanguage"
        Me.lblLanguage.Size = New System.Drawing.Size(47, 13)
        Me.lblLanguage.TabIndex = 26
        Me.lblLanguage.Text = "Sprache"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(12, 5)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(565, 194)
        Me.TabControl1.TabIndex = 27
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.btnResetNotificationDate)
        Me.TabPage1.Controls.Add(Me.cmbFrequenzUnits)
        Me.TabPage1.Controls.Add(Me.lblCheckFrequenz)
        Me.TabPage1.Controls.Add(Me.iFrequenzPicker)
        Me.TabPage1.Controls.Add(Me.lblConfigDir)
        Me.TabPage1.Controls.Add(Me.lblLanguage)
        Me.TabPage1.Controls.Add(Me.txtConfigDir)
        Me.TabPage1.Controls.Add(Me.txtNoNotificationTill)
        Me.TabPage1.Controls.Add(Me.btnChooseConfigDirectory)
        Me.TabPage1.Controls.Add(Me.cmbLanguages)
        Me.TabPage1.Controls.Add(Me.lblProgramDir)
        Me.TabPage1.Controls.Add(Me.btnChooseApplicationDirectory)
        Me.TabPage1.Controls.Add(Me.txtApplicationDirectory)
        Me.TabPage1.Controls.Add(Me.lblBlockedTill)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(557, 168)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Common"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'btnResetNotificationDate
        '
        Me.btnResetNotificationDate.Location = New System.Drawing.Point(328, 44)
        Me.btnResetNotificationDate.Name = "btnResetNotificationDate"
        Me.btnResetNotificationDate.Size = New System.Drawing.Size(76, 22)
        Me.btnResetNotificationDate.TabIndex = 27
        Me.btnResetNotificationDate.Text = "rücksetzen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.btnResetNotificationDate.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.lstSwUnderLUControll)
        Me.TabPage2.Controls.Add(Me.btnImport)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(557, 168)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Software"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'lstSwUnderLUControll
        '
        Me.lstSwUnderLUControll.FormattingEnabled = True
        Me.lstSwUnderLUControll.Location = New System.Drawing.Point(6, 18)
        Me.lstSwUnderLUControll.Name = "lstSwUnderLUControll"
        Me.lstSwUnderLUControll.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.lstSwUnderLUControll.Size = New System.Drawing.Size(362, 134)
        Me.lstSwUnderLUControll.TabIndex = 22
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.lblLogDir)
        Me.TabPage3.Controls.Add(Me.btnViewAppLogFile)
        Me.TabPage3.Controls.Add(Me.txtLogDirectory)
        Me.TabPage3.Controls.Add(Me.btnViewSrvLogFile)
        Me.TabPage3.Controls.Add(Me.btnChooseLogDirectory)
        Me.TabPage3.Controls.Add(Me.chkBoxLogService)
        Me.TabPage3.Controls.Add(Me.chkBoxLogApplication)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(557, 168)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Logging"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'lblLogDir
        '
        Me.lblLogDir.AutoSize = True
        Me.lblLogDir.Location = New System.Drawing.Point(8, 17)
        Me.lblLogDir.Name = "lblLogDir"
        Me.lblLogDir.Size = New System.Drawing.Size(87, 13)
        Me.lblLogDir.TabIndex = 24
        Me.lblLogDir.Text = "Log Verzeichniss"
        '
        'btnViewAppLogFile
        '
        Me.btnViewAppLogFile.Location = New System.Drawing.Point(480, 68)
        Me.btnViewAppLogFile.Name = "btnViewAppLogFile"
        Me.btnViewAppLogFile.Size = New System.Drawing.Size(68, 23)
        Me.btnViewAppLogFile.TabIndex = 30
        Me.btnViewAppLogFile.Text = "anzeigen..."
        Me.btnViewAppLogFile.UseVisualStyleBackColor = True
        '
        'txtLogDirectory
        '
        Me.txtLogDirectory.AcceptsReturn = True
        Me.txtLogDirectory.Location = New System.Drawing.Point(210, 14)
        Me.txtLogDirectory.Name = "txtLogDirectory"
        Me.txtLogDirectory.ReadOnly = True
        Me.txtLogDirectory.Size = New System.Drawing.Size(269, 20)
        Me.txtLogDirectory.TabIndex = 25
        '
        'btnViewSrvLogFile
        '
        Me.btnViewSrvLogFile.Location = New System.Drawing.Point(480, 45)
        Me.btnViewSrvLogFile.Name = "btnViewSrvLogFile"
        Me.btnViewSrvLogFile.Size = New System.Drawing.Size(68, 23)
        Me.btnViewSrvLogFile.TabIndex = 29
        Me.btnViewSrvLogFile.Text = "anzeigen..."
        Me.btnViewSrvLogFile.UseVisualStyleBackColor = True
        '
        'btnChooseLogDirectory
        '
        Me.btnChooseLogDirectory.Location = New System.Drawing.Point(481, 13)
        Me.btnChooseLogDirectory.Name = "btnChooseLogDirectory"
        Me.btnChooseLogDirectory.Size = New System.Drawing.Size(68, 23)
        Me.btnChooseLogDirectory.TabIndex = 26
        Me.btnChooseLogDirectory.Text = "..."
        Me.btnChooseLogDirectory.UseVisualStyleBackColor = True
        '
        'chkBoxLogService
        '
        Me.chkBoxLogService.AutoSize = True
        Me.chkBoxLogService.Location = New System.Drawing.Point(210, 48)
        Me.chkBoxLogService.Name = "chkBoxLogService"
        Me.chkBoxLogService.Size = New System.Drawing.Size(99, 17)
        Me.chkBoxLogService.TabIndex = 27
        Me.chkBoxLogService.Text = "Service logging"
        Me.chkBoxLogService.UseVisualStyleBackColor = True
        '
        'chkBoxLogApplication
        '
        Me.chkBoxLogApplication.AutoSize = True
        Me.chkBoxLogApplication.Location = New System.Drawing.Point(210, 68)
        Me.chkBoxLogApplication.Name = "chkBoxLogApplication"
        Me.chkBoxLogApplication.Size = New System.Drawing.Size(115, 17)
        Me.chkBoxLogApplication.TabIndex = 28
        Me.chkBoxLogApplication.Text = "Applikation logging"
        Me.chkBoxLogApplication.UseVisualStyleBackColor = True
        '
        'btnHelp
        '
        Me.btnHelp.Location = New System.Drawing.Point(422, 14)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(75, 23)
        Me.btnHelp.TabIndex = 28
        Me.btnHelp.Text = "Hilfe"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnCancel)
        Me.GroupBox1.Controls.Add(Me.btnHelp)
        Me.GroupBox1.Controls.Add(Me.btnOK)
        Me.GroupBox1.Location = New System.Drawing.Point(-6, 205)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(595, 45)
        Me.GroupBox1.TabIndex = 29
        Me.GroupBox1.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 255)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(80, 24)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 30
        Me.PictureBox1.TabStop = False
        '
        'OpenFileDialog2
        '
        Me.OpenFileDialog2.FileName = "OpenFileDialog2"
        '
        'frmLuSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 282)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLuSettings"
        CType(Me.iFrequenzPicker, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblCheckFrequenz As System.Windows.Forms.Label
    Friend WithEvents iFrequenzPicker As System.Windows.Forms.NumericUpDown
    Friend WithEvents cmbFrequenzUnits As System.Windows.Forms.ComboBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblConfigDir As System.Windows.Forms.Label
    Friend WithEvents txtConfigDir As System.Windows.Forms.TextBox
    Friend WithEvents btnChooseConfigDirectory As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents lblProgramDir As System.Windows.Forms.Label
    Friend WithEvents btnChooseApplicationDirectory As System.Windows.Forms.Button
    Friend WithEvents txtApplicationDirectory As System.Windows.Forms.TextBox
    Friend WithEvents FolderBrowserDialog2 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents FolderBrowserDialog3 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents lblBlockedTill As System.Windows.Forms.Label
    Friend WithEvents txtNoNotificationTill As System.Windows.Forms.TextBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents cmbLanguages As System.Windows.Forms.ComboBox
    Friend WithEvents lblLanguage As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents lblLogDir As System.Windows.Forms.Label
    Friend WithEvents btnViewAppLogFile As System.Windows.Forms.Button
    Friend WithEvents txtLogDirectory As System.Windows.Forms.TextBox
    Friend WithEvents btnViewSrvLogFile As System.Windows.Forms.Button
    Friend WithEvents btnChooseLogDirectory As System.Windows.Forms.Button
    Friend WithEvents chkBoxLogService As System.Windows.Forms.CheckBox
    Friend WithEvents chkBoxLogApplication As System.Windows.Forms.CheckBox
    Friend WithEvents lstSwUnderLUControll As System.Windows.Forms.ListBox
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents btnResetNotificationDate As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents OpenFileDialog2 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ttConfigDir As System.Windows.Forms.ToolTip
    Friend WithEvents ttAppDir As System.Windows.Forms.ToolTip
    Friend WithEvents ttLogDir As System.Windows.Forms.ToolTip

End Class
