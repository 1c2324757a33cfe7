' Stand-in for the maker's about-dialog library ZallanexStyleCET, which is not to be had here.
' Only what the LiveUpdate client calls: AboutBox.InitData and ButtonStatus.CLOSE_AND_EULA.
Imports System.Collections.Generic

Namespace Global.ZallanexStyleCET

    ''' <summary>
    ''' The buttons the about dialog shows.
    ''' </summary>
    Public Enum ButtonStatus
        CLOSE_AND_EULA
    End Enum

    ''' <summary>
    ''' About dialog: product, version, logo, copyright, license data and the EULA files of each
    ''' language and country as links that open them.
    ''' </summary>
    Public Class AboutBox
        Inherits Form

        Private ReadOnly layout As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True}
        Private ReadOnly logo As New PictureBox With {.SizeMode = PictureBoxSizeMode.AutoSize}
        Private ReadOnly buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 35}
        Private ReadOnly btnClose As New Button With {.Text = "Close", .DialogResult = DialogResult.OK}
        Private ReadOnly btnEula As New Button With {.Text = "EULA"}
        Private eulaFiles As New List(Of String)

        Public Sub New()
            Text = "About"
            Size = New Size(420, 460)
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            Controls.Add(layout)
            Controls.Add(buttons)
            layout.Controls.Add(logo)
            AcceptButton = btnClose
            AddHandler btnEula.Click, Sub() openFile(eulaFiles(0))
        End Sub

        ''' <summary>
        ''' Fills the dialog. Arguments given as Nothing or empty are not shown.
        ''' </summary>
        Public Sub InitData(ByVal product As String, ByVal version As String, ByVal productLogo As Image, ByVal copyright As String,
                            ByVal description As String, ByVal info6 As Object, ByVal info7 As Object, ByVal info8 As Object,
                            ByVal licensedUser As String, ByVal company As String, ByVal info11 As Object, ByVal partNumber As String,
                            ByVal info13 As Object, ByVal info14 As Object, ByVal info15 As Object,
                            ByVal eulaGeneral As Dictionary(Of String, String), ByVal eulaSpecific As Dictionary(Of String, String),
                            ByVal status As ButtonStatus)
            Text = "About " & product
            logo.Image = productLogo
            addLine(product)
            addLine("Version " & version)
            addLine(copyright)
            addLine(description)
            addLine("Licensed to: " & licensedUser)
            addLine("Company: " & company)
            addLine("Part number: " & partNumber)
            eulaFiles = New List(Of String)
            For Each eulas As Dictionary(Of String, String) In {eulaGeneral, eulaSpecific}
                If eulas Is Nothing Then Continue For
                For Each entry As KeyValuePair(Of String, String) In eulas
                    Dim file As String = entry.Value
                    Dim link As New LinkLabel With {.Text = "EULA " & entry.Key, .AutoSize = True}
                    AddHandler link.LinkClicked, Sub() openFile(file)
                    layout.Controls.Add(link)
                    eulaFiles.Add(file)
                Next
            Next
            buttons.Controls.Clear()
            If status = ButtonStatus.CLOSE_AND_EULA Then
                buttons.Controls.Add(btnClose)
                buttons.Controls.Add(btnEula)
                btnEula.Enabled = eulaFiles.Count > 0
            End If
        End Sub

        Private Sub addLine(ByVal line As String)
            If String.IsNullOrEmpty(line) Then Return
            layout.Controls.Add(New Label With {.Text = line, .AutoSize = True})
        End Sub

        Private Sub openFile(ByVal file As String)
            Try
                Process.Start(file)
            Catch ex As Exception
                MessageBox.Show(ex.Message, Text)
            End Try
        End Sub

    End Class

End Namespace
