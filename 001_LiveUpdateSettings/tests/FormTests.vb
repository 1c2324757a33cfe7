''' <summary>The jobs of the settings window, through frmLuSettings as the program builds it.</summary>
<Collection("registry")>
Public Class FormTests

    ''' <summary>
    ''' Only the two products of luSettings_demo.xml are expected; the product in other.xml is not
    ''' listed. The stored 172800 seconds open as 2 Day(s), the FR code set beforehand opens as
    ''' French, and with DevelopMode false the config-directory button stays hidden.
    ''' </summary>
    <Fact>
    Public Sub StartShowsTheRegistryValuesAndTheProductsOfTheConfigFiles()
        Dim dir As String = Setup()
        modLuRegAccess.setApplicationLanguage("FR")
        Call New WshShell().RegWrite("HKEY_LOCAL_MACHINE\SOFTWARE\Demo\Runtime\Version", "5.4.3")
        ' A version attribute may hold a registry path instead of a number: Runtime's version is
        ' read from the key written above, so Runtime lists as 5.4.3.
        File.WriteAllText(dir & "/cfg/luSettings_demo.xml", "<luSettings><product pc=""{1}"" name=""Designer"" version=""2.1.0""/>" &
                          "<product pc=""{2}"" name=""Runtime"" version=""HKEY_LOCAL_MACHINE\SOFTWARE\Demo\Runtime\Version""/></luSettings>")
        File.WriteAllText(dir & "/cfg/other.xml", "<x><product pc=""{3}"" name=""Other"" version=""1""/></x>")
        Using form As frmLuSettings = OpenForm()
            Assert.Equal("LiveUpdate Settings Settings", form.Text)
            Assert.Equal(dir & "/cfg", form.txtConfigDir.Text)
            Assert.Equal(dir & "/app", form.txtApplicationDirectory.Text)
            Assert.Equal(dir & "/logs", form.txtLogDirectory.Text)
            Assert.True(form.chkBoxLogApplication.Checked)
            Assert.False(form.chkBoxLogService.Checked)
            Assert.Equal("12/01/2026 10:00:00", form.txtNoNotificationTill.Text)
            Assert.Equal(2D, form.iFrequenzPicker.Value)
            Assert.Equal("Day(s):", form.cmbFrequenzUnits.Text)
            Assert.Equal("French", form.cmbLanguages.Text)
            Assert.False(form.btnChooseConfigDirectory.Visible)
            Assert.Equal({"Designer - version 2.1.0", "Runtime - version 5.4.3"}, form.lstSwUnderLUControll.Items.Cast(Of String))
        End Using
        ' The log file is expected in the LoggingDirectory that Setup wrote.
        Assert.True(File.Exists(dir & "/logs/LiveUpdateClient.log"))
    End Sub

    ''' <summary>
    ''' Setup has already removed the HKEY_USERS tree, so every value here is missing and reads as
    ''' empty. This DeleteSubKeyTree call omits False, so it throws if Setup did not create the
    ''' tree.
    ''' </summary>
    <Fact>
    Public Sub StartWithEmptyRegistryFallsBackToProgramFolderOneDayAndEnglish()
        Setup()
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Zallanex Electric")
        Using form As frmLuSettings = OpenForm()
            Assert.Equal(AppDomain.CurrentDomain.BaseDirectory, form.txtConfigDir.Text)
            Assert.Equal("", form.txtLogDirectory.Text)
            Assert.Equal(1D, form.iFrequenzPicker.Value)
            Assert.Equal("Day(s):", form.cmbFrequenzUnits.Text)
            Assert.Equal("English", form.cmbLanguages.Text)
        End Using
    End Sub

    ''' <summary>
    ''' Three days makes 3 × 86400 = 259200 seconds. Because the frequency changed, OK brings up
    ''' exactly one message box, which Answering closes with OK. The values left untouched are
    ''' written back unchanged.
    ''' </summary>
    <Fact>
    Public Sub OkWritesTheSettingsAndCancelWritesNothing()
        Dim dir As String = Setup()
        Dim form As frmLuSettings = OpenForm()
        form.iFrequenzPicker.Value = 3
        form.txtLogDirectory.Text = dir & "/other"
        form.chkBoxLogService.Checked = True
        Dim seen As List(Of String) = Answering(Function(d) DialogResult.OK, Sub() form.btnOK.PerformClick())
        Assert.Equal(1, seen.Count)
        ' seen(0) starts with the window title, followed by the message box text.
        Assert.StartsWith("LiveUpdate Settings|Modified Settings need to be applied.", seen(0))
        Assert.True(form.IsDisposed)
        Assert.Equal("259200", Reg(LU_DATA & "RequestFrequence"))
        Assert.Equal(dir & "/other", Reg(LU_DATA & "LoggingDirectory"))
        Assert.Equal("True", Reg(LU_DATA & "LogService"))
        Assert.Equal("True", Reg(LU_DATA & "LogApplication"))
        Assert.Equal(dir & "/cfg", Reg(LU & "XMLConfigDirectory"))
        Assert.Equal(dir & "/app", Reg(LU & "ApplicationDirectory"))

        ' The new form opens on the values OK wrote (259200 s, so 3 days). Cancel must close it
        ' without any dialog and must leave both changed values unwritten.
        form = OpenForm()
        form.iFrequenzPicker.Value = 1
        form.txtConfigDir.Text = "elsewhere"
        seen = Answering(Function(d) DialogResult.OK, Sub() form.btnCancel.PerformClick())
        Assert.Empty(seen)
        Assert.True(form.IsDisposed)
        Assert.Equal("259200", Reg(LU_DATA & "RequestFrequence"))
        Assert.Equal(dir & "/cfg", Reg(LU & "XMLConfigDirectory"))
    End Sub

    ''' <summary>
    ''' With nothing changed, OK shows no message box and still writes the stored 172800 back.
    ''' </summary>
    <Fact>
    Public Sub UnchangedFrequencyIsWrittenWithoutTheMessage()
        Setup()
        Dim form As frmLuSettings = OpenForm()
        Dim seen As List(Of String) = Answering(Function(d) DialogResult.OK, Sub() form.btnOK.PerformClick())
        Assert.Empty(seen)
        Assert.Equal("172800", Reg(LU_DATA & "RequestFrequence"))
    End Sub

    ''' <summary>
    ''' Index 1 is German. Its LCID 1031 lands under the 01.00 determinant from Setup as soon as the
    ''' index changes. The UI culture only follows on a later tick, hence the 1.5 s pump.
    ''' </summary>
    <Fact>
    Public Sub ChosenLanguageIsWrittenAtOnceAndTheNextTickSwitchesTheCulture()
        Setup()
        Using form As frmLuSettings = OpenForm()
            form.cmbLanguages.SelectedIndex = 1
            Assert.Equal(1031, Registry.GetValue("HKEY_USERS\.DEFAULT\Software\Zallanex Electric\Zallanex Electric Software Update\01.00\Language\Preferred", "LCID", Nothing))
            Pump(1500)
            Assert.StartsWith("de", Threading.Thread.CurrentThread.CurrentUICulture.Name)
            Assert.Equal("German", form.cmbLanguages.Text)
        End Using
    End Sub

    ''' <summary>
    ''' The one-minute window allows for the test's own run time, and the text box must show the
    ''' very string stored.
    ''' </summary>
    <Fact>
    Public Sub ResetWritesAndShowsTheCurrentTime()
        Setup()
        Using form As frmLuSettings = OpenForm()
            form.btnResetNotificationDate.PerformClick()
            Dim written As Date = Date.Parse(Reg(LU_DATA & "AriseTime"))
            Assert.InRange(written, Date.Now.AddMinutes(-1), Date.Now)
            Assert.Equal(Reg(LU_DATA & "AriseTime"), form.txtNoNotificationTill.Text)
        End Using
    End Sub

    ''' <summary>
    ''' On the first import only the file dialog opens, and the file is copied into cfg. On the
    ''' second import of the same name a second dialog asks before overwriting; answered No, the cfg
    ''' copy keeps 1.0. The third import, answered Yes, lists Newer 2.0.
    ''' </summary>
    <Fact>
    Public Sub ImportCopiesTheConfigFileAndAsksBeforeOverwriting()
        Dim dir As String = Setup()
        File.WriteAllText(dir & "/luSettings_new.xml", "<x><product pc=""{1}"" name=""New"" version=""1.0""/></x>")
        Using form As frmLuSettings = OpenForm()
            ' PerformClick does nothing for a button that cannot be selected, so the tab holding
            ' btnImport is shown first.
            form.TabControl1.SelectedTab = form.TabPage2
            Dim seen As List(Of String) = Answering(ChooseFile(dir & "/luSettings_new.xml", DialogResult.No), Sub() form.btnImport.PerformClick())
            Assert.Single(seen)
            Assert.Equal({"New - version 1.0"}, form.lstSwUnderLUControll.Items.Cast(Of String))

            File.WriteAllText(dir & "/luSettings_new.xml", "<x><product pc=""{1}"" name=""Newer"" version=""2.0""/></x>")
            seen = Answering(ChooseFile(dir & "/luSettings_new.xml", DialogResult.No), Sub() form.btnImport.PerformClick())
            Assert.Equal(2, seen.Count)
            ' seen(1) is the overwrite question; seen(0) was the file dialog.
            Assert.StartsWith("LiveUpdate Settings|The new operationframe-directory selected is not empty! Please clean it to get a correct operationframe! " & dir & "/cfg\luSettings_new.xml A Registry key", seen(1))
            Assert.Contains("1.0", File.ReadAllText(dir & "/cfg/luSettings_new.xml"))

            Answering(ChooseFile(dir & "/luSettings_new.xml", DialogResult.Yes), Sub() form.btnImport.PerformClick())
            Assert.Equal({"Newer - version 2.0"}, form.lstSwUnderLUControll.Items.Cast(Of String))
        End Using
    End Sub

    ''' <summary>
    ''' With DevelopMode true the choose buttons are visible. The answer sets all three
    ''' FolderBrowserDialog paths before returning OK, so whichever dialog a button opened yields
    ''' its own path.
    ''' </summary>
    <Fact>
    Public Sub DirectoriesAreChosenThroughTheFolderDialogsInDeveloperMode()
        Dim dir As String = Setup(developMode:=True)
        Using form As frmLuSettings = OpenForm()
            Assert.True(form.btnChooseConfigDirectory.Visible)
            Assert.True(form.btnChooseApplicationDirectory.Visible)
            Dim choose As Func(Of Form, DialogResult) = Function(d)
                                                            form.FolderBrowserDialog1.SelectedPath = dir & "/c"
                                                            form.FolderBrowserDialog2.SelectedPath = dir & "/a"
                                                            form.FolderBrowserDialog3.SelectedPath = dir & "/l"
                                                            Return DialogResult.OK
                                                        End Function
            Answering(choose, Sub() form.btnChooseConfigDirectory.PerformClick())
            Answering(choose, Sub() form.btnChooseApplicationDirectory.PerformClick())
            ' The log-directory button sits on TabPage3, which must be selected for PerformClick
            ' to act.
            form.TabControl1.SelectedTab = form.TabPage3
            Answering(choose, Sub() form.btnChooseLogDirectory.PerformClick())
            Assert.Equal(dir & "/c", form.txtConfigDir.Text)
            Assert.Equal(dir & "/a", form.txtApplicationDirectory.Text)
            Assert.Equal(dir & "/l", form.txtLogDirectory.Text)
        End Using
    End Sub

End Class
