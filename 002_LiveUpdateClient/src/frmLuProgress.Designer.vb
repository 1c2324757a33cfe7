<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLuProgress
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLuProgress))
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.pbxProgressIcon = New System.Windows.Forms.PictureBox()
        Me.labCurrentCheckedProgram = New System.Windows.Forms.Label()
        CType(Me.pbxProgressIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(5, 7)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(448, 16)
        Me.ProgressBar1.TabIndex = 0
        Me.ProgressBar1.UseWaitCursor = True
        '
        'pbxProgressIcon
        '
        Me.pbxProgressIcon.Image = CType(resources.GetObject("pbxProgressIcon.Image"), System.Drawing.Image)
        Me.pbxProgressIcon.Location = New System.Drawing.Point(5, 26)
        Me.pbxProgressIcon.Name = "pbxProgressIcon"
        Me.pbxProgressIcon.Size = New System.Drawing.Size(35, 34)
        Me.pbxProgressIcon.TabIndex = 1
        Me.pbxProgressIcon.TabStop = False
        '
        'labCurrentCheckedProgram
        '
        Me.labCurrentCheckedProgram.AutoEllipsis = True
        Me.labCurrentCheckedProgram.Location = New System.Drawing.Point(47, 35)
        Me.labCurrentCheckedProgram.Name = "labCurrentCheckedProgram"
        Me.labCurrentCheckedProgram.Size = New System.Drawing.Size(404, 17)
        Me.labCurrentCheckedProgram.TabIndex = 2
        Me.labCurrentCheckedProgram.Text = "Label1"
        '
        'frmLuProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(457, 60)
        Me.ControlBox = False
        Me.Controls.Add(Me.labCurrentCheckedProgram)
        Me.Controls.Add(Me.pbxProgressIcon)
        Me.Controls.Add(Me.ProgressBar1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmLuProgress"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Software Update is searching for notifications..."
        Me.TopMost = True
        Me.UseWaitCursor = True
        CType(Me.pbxProgressIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents pbxProgressIcon As System.Windows.Forms.PictureBox
    Friend WithEvents labCurrentCheckedProgram As System.Windows.Forms.Label
End Class
