''' <summary>The jobs of the notification client, against the stand-in server on this machine.</summary>
<Collection("registry")>
Public Class ClientTests

    ''' <summary>
    ''' Designer has two updates, but one is hidden="1". Its tooltip therefore counts 1 Update and 1
    ''' Information and lists only the visible contents, one per line; Runtime's two infos take the
    ''' plural. The log, read after the form is disposed, names where each version came from.
    ''' </summary>
    <Fact>
    Public Sub ListsTheProductsWithVisibleNotificationsAndTheirCountsAndContents()
        Dim dir As String = Setup()
        Using client As frmLuClient = OpenClient()
            Assert.Equal({"Designer - Version 2.1.0", "Runtime - Version 5.4.3"}, client.lstboxMessages.Items.Cast(Of String))
            Assert.False(client.txtNoNotificationFound.Visible)
            client.lstboxMessages.SelectedIndex = 0
            Assert.True(client.btnMoreInfo.Enabled)
            Assert.Equal("1 Update and 1 Information" & Environment.NewLine & "Fixes for the editor." & Environment.NewLine & "Training dates.",
                         client.ListBoxToolTip.GetToolTip(client.lstboxMessages))
            client.lstboxMessages.SelectedIndex = 1
            Assert.Equal("2 Informations" & Environment.NewLine & "Known issues." & Environment.NewLine & "Questions.", client.ListBoxToolTip.GetToolTip(client.lstboxMessages))
            Assert.Equal("Zallanex Electric Software Update", client.Text)
        End Using
        Assert.Contains("LiveUpdate-Client started...", Log(dir))
        Assert.Contains("version: 5.4.3 read via registry key: HKEY_LOCAL_MACHINE\SOFTWARE\Demo\Runtime\Version", Log(dir))
        Assert.Contains("version: 2.1.0 directly given in config file", Log(dir))
    End Sub

    ''' <summary>
    ''' RunClient returns False when the program was still running after 8 s and had to be killed,
    ''' so a manual start stays open. The second run points ServerURL at a folder that does not
    ''' exist, and the log must name that URL.
    ''' </summary>
    <Fact>
    Public Sub ManualStartAsksForEachProductAndStaysOpenAndNamesAMissingServer()
        Dim dir As String = Setup()
        Assert.False(RunClient(8, "startedManually"))
        Assert.Contains("loop 1 checking product 'Runtime'", Log(dir))
        Assert.Contains("getUpdateAndInfoCount=2", Log(dir))
        Shell.RegWrite(LU & "ServerURL", "file://" & dir & "/nowhere")
        RunClient(8, "startedManualy")
        Assert.Contains("Client is not connected to the server (file://" & dir & "/nowhere)", Log(dir))
    End Sub

    ''' <summary>
    ''' Designer 9.9 has no version element on the server, which gives 13003. Runtime's code is
    ''' swapped out of notifications.xml, so the product lookup fails with 13001 before its changed
    ''' version 5.4.4 is ever compared. That leaves nothing to list.
    ''' </summary>
    <Fact>
    Public Sub NothingFoundShowsTheNoNotificationsTextAndLogsTheServerErrors()
        Dim dir As String = Setup(designerVersion:="9.9")
        Shell.RegWrite("HKEY_LOCAL_MACHINE\SOFTWARE\Demo\Runtime\Version", "5.4.4")
        File.WriteAllText(dir & "/server/notifications.xml", File.ReadAllText(dir & "/server/notifications.xml").Replace(RUNTIME, "{other}"))
        Using client As frmLuClient = OpenClient()
            Assert.Empty(client.lstboxMessages.Items)
            Assert.True(client.txtNoNotificationFound.Visible)
            Assert.Equal("No Notifications found", client.txtNoNotificationFound.Text)
        End Using
        Assert.Contains("relative error number is 13003 -> version not registered at FNC server", Log(dir))
        Assert.Contains("relative error number is 13001 -> product not registered at FNC server", Log(dir))
    End Sub

    ''' <summary>
    ''' Runs without arguments, as the scheduler does. With notifications found, the program is
    ''' still running after 8 s; with an unreachable server, it must end by itself within 30 s.
    ''' </summary>
    <Fact>
    Public Sub ScheduledStartEndsWhenNothingIsFoundAndStaysWhenSomethingIs()
        Dim dir As String = Setup()
        Assert.False(RunClient(8))
        Assert.Contains("All requests done", Log(dir))
        Shell.RegWrite(LU & "ServerURL", "file://" & dir & "/nowhere")
        Assert.True(RunClient(30))
    End Sub

    <Fact>
    Public Sub StartedByApplicationAsksForThatProductOnlyAndReadsTheOptions()
        Dim dir As String = Setup()
        ' With the product given on the command line, only that product is checked (loop 0, never
        ' loop 1) and the luSettings file is not read. The animation option names appear in the
        ' log as numbers.
        RunClient(8, "startedByApplication", "productGUID=" & RUNTIME, "productVersion=5.4.3", "productName=Runtime",
                  "fadeInAnimationEffect=DIM_FORM", "fadeOutAnimationTime=800", "fadeInWindowAnimationDirection=SW")
        Dim text As String = Log(dir)
        Assert.Contains("guid : " & RUNTIME, text)
        Assert.Contains("loop 0 checking product 'Runtime'", text)
        Assert.DoesNotContain("loop 1", text)
        Assert.DoesNotContain("Settings-File read", text)
        Assert.Contains("fadeInAnimationEffect : 0", text)
        Assert.Contains("fadeOutAnimationTime : 800", text)
        Assert.Contains("fadeInWindowAnimationDirection : 5", text)

        ' The log now holds both runs. With noInitialRequest the config products are checked, and
        ' neither run logged a product registration.
        RunClient(8, "noInitialRequest")
        text = Log(dir)
        Assert.Contains("noInitialRequest : True", text)
        Assert.Contains("loop 1 checking product 'Runtime'", text)
        Assert.DoesNotContain("register product", text)
    End Sub

    <Fact>
    Public Sub TitleNamesAnotherServerReachedOverHttp()
        Dim dir As String = Setup()
        ' The upper bound of Random.Next is exclusive, so the port lies between 20000 and 39999.
        Dim port As Integer = New Random().Next(20000, 40000)
        Using server As New Net.HttpListener
            server.Prefixes.Add("http://127.0.0.1:" & port & "/")
            server.Start()
            server.BeginGetContext(AddressOf serve, New Object() {server, dir})
            Shell.RegWrite(LU & "ServerURL", "http://127.0.0.1:" & port)
            Using client As frmLuClient = OpenClient()
                ' An http server URL adds its host to the title, after four spaces.
                Assert.Equal("Zallanex Electric Software Update    (FNC: 127.0.0.1)", client.Text)
                Assert.Equal(2, client.lstboxMessages.Items.Count)
            End Using
        End Using
    End Sub

    ''' <summary>Serves notifications.xml of the server folder to every request.</summary>
    Private Sub serve(ByVal result As IAsyncResult)
        Dim state() As Object = result.AsyncState
        Dim server As Net.HttpListener = state(0)
        ' Once the Using block has ended, the listener no longer listens, and the callback returns
        ' without answering.
        If Not server.IsListening Then Return
        Dim context As Net.HttpListenerContext = server.EndGetContext(result)
        ' Listening again before answering lets the next request in. Every request gets the same
        ' file, whatever its path.
        server.BeginGetContext(AddressOf serve, state)
        Dim body() As Byte = File.ReadAllBytes(state(1) & "/server/notifications.xml")
        context.Response.OutputStream.Write(body, 0, body.Length)
        context.Response.Close()
    End Sub

    ''' <summary>
    ''' ShowNotifications titles its window with the product code, so DESIGNER finds it, and the
    ''' hidden Internal entry is left out. The window is not modal, so it is closed by hand.
    ''' </summary>
    <Fact>
    Public Sub MoreInfoShowsTheNotificationsOfTheSelectedProduct()
        Setup()
        Using client As frmLuClient = OpenClient()
            client.lstboxMessages.SelectedIndex = 0
            client.btnMoreInfo.PerformClick()
            Pump(100)
            Dim window As Form = Application.OpenForms.Cast(Of Form).Single(Function(f) f.Text = DESIGNER)
            Assert.Equal({"Designer 2.2 - http://127.0.0.1/d22", "Training - http://127.0.0.1/t"}, window.Controls.OfType(Of ListBox).Single().Items.Cast(Of String))
            window.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Setup writes no AriseTime, so an empty value after Cancel means Cancel wrote none. The days
    ''' label starts at "3 days available" and turns singular at 1. Close then stores now plus the
    ''' chosen 2 days, checked within a minute. Neither path may log an ERROR line.
    ''' </summary>
    <Fact>
    Public Sub CloseWritesTheNextReminderAndCancelDoesNotBothFadingOutToTheEnd()
        Dim dir As String = Setup()
        OpenClient().btnCancel.PerformClick()
        Assert.Equal("", modLuRegAccess.regRead(LU & "ApplicationData\AriseTime"))
        Assert.Contains("cancelNotificationWindow >    LiveUpdate client will be closed...", Log(dir))
        Assert.DoesNotContain("cancelNotificationWindow >     ---- ERROR", Log(dir))
        Dim client As frmLuClient = OpenClient()
        Assert.Equal("3 days available", client.lblDays.Text)
        client.DaysUpDown.Value = 1
        Assert.Equal("Day available", client.lblDays.Text)
        client.DaysUpDown.Value = 2
        Assert.Equal("2 days available", client.lblDays.Text)
        client.btnClose.PerformClick()
        Assert.InRange(Date.Parse(modLuRegAccess.regRead(LU & "ApplicationData\AriseTime")), Date.Now.AddDays(2).AddMinutes(-1), Date.Now.AddDays(2))
        Assert.Contains("closeNotificationWindow >    LiveUpdate client will be closed...", Log(dir))
        Assert.DoesNotContain("closeNotificationWindow >     ---- ERROR", Log(dir))
    End Sub

    <Fact>
    Public Sub AboutShowsProductLicenseAndEulaLinks()
        Dim dir As String = Setup()
        ' A small PNG is saved under the logo name in the application folder that Setup wrote.
        Call New Bitmap(8, 8).Save(dir & "/app/luLogo128.png", Imaging.ImageFormat.Png)
        ' The license and owner values sit under the 01.00 determinant, and the owner's first and
        ' last names are shown joined by a space.
        Shell.RegWrite("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpDate\01.00\License\PartNumber", "PN-7")
        Shell.RegWrite("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpDate\01.00\License\EulaPath", dir & "/eula")
        Shell.RegWrite("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpDate\01.00\Install\OwnerFirstName", "Ada")
        Shell.RegWrite("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpDate\01.00\Install\OwnerLastName", "King")
        Using client As frmLuClient = OpenClient()
            ' The About box is the only modal form. Its control texts, joined by "|", must include
            ' the license lines and the EULA links.
            Dim seen As List(Of String) = Answering(Function(d) DialogResult.OK, Sub() client.btnAbout.PerformClick())
            Assert.Equal(1, seen.Count)
            Assert.Contains("Licensed to: Ada King|Company: Zallanex Electric|Part number: PN-7|EULA English|", seen(0))
            Assert.Contains("|EULA 中文|", seen(0))
            Assert.Contains("|EULA 中国|", seen(0))
        End Using
    End Sub

    <Fact>
    Public Sub SettingsWithoutTheSettingsProgramLeavesTheClientOpen()
        Setup()
        Using client As frmLuClient = OpenClient()
            ' The app folder holds no settings program, and the client must stay visible after the
            ' click.
            client.btnSettings.PerformClick()
            Assert.True(client.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub LanguageChangedInTheRegistrySwitchesOnTheNextTick()
        Setup()
        Using client As frmLuClient = OpenClient()
            ' 1036 is written as a REG_DWORD; after a tick within the 1.5 s pump, the UI culture
            ' must be French.
            Shell.RegWrite(LCID_KEY, 1036, "REG_DWORD")
            Pump(1500)
            Assert.StartsWith("fr", Threading.Thread.CurrentThread.CurrentUICulture.Name)
        End Using
    End Sub

    <Fact>
    Public Sub AMissingRegistryValueReadsEmptyAndTryRegReadSaysSo()
        Setup()
        Dim found As Boolean = True
        ' For a missing value, tryRegRead returns an empty string and sets found to False; it sets
        ' found back to True when the value exists.
        Assert.Equal("", modLuRegAccess.tryRegRead(LU & "NoSuchValue", found))
        Assert.False(found)
        Assert.Equal("", modLuRegAccess.regRead("HKEY_LOCAL_MACHINE\SOFTWARE\NoSuchKey\Value"))
        Assert.Equal("01.00", modLuRegAccess.tryRegRead(LU & "determinant", found))
        Assert.True(found)
    End Sub

End Class
