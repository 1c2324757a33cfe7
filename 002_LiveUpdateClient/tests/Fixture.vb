''' <summary>
''' Fresh registry values, luSettings file and notification server folder for one test; the
''' client form as the program builds it, or the program itself in a process of its own.
''' </summary>
Module Fixture

    Public Const LU As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\"
    Public Const DESIGNER As String = "{11111111-2222-3333-4444-555555555555}"
    Public Const RUNTIME As String = "{AAAAAAAA-BBBB-CCCC-DDDD-EEEEEEEEEEEE}"
    Public Const LCID_KEY As String = "HKEY_USERS\.DEFAULT\Software\Zallanex Electric\Zallanex Electric Software Update\01.00\Language\Preferred\LCID"

    Public ReadOnly Shell As New WshShell

    ''' <summary>The luSettings file names Designer (version 2.1.0) and Runtime (its version in the registry).</summary>
    Public Function Setup(Optional ByVal designerVersion As String = "2.1.0") As String
        modLuXML.init()
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Zallanex Electric", False)
        Registry.Users.DeleteSubKeyTree(".DEFAULT\Software\Zallanex Electric", False)
        Dim dir As String = Path.Combine(Path.GetTempPath(), "luc-" & Path.GetRandomFileName())
        For Each folder As String In {"cfg", "logs", "server", "app"}
            Directory.CreateDirectory(dir & "/" & folder)
        Next
        File.WriteAllText(dir & "/cfg/luSettings_demo.xml", "<luSettings><product pc=""" & DESIGNER & """ name=""Designer"" version=""" & designerVersion & """/>" &
                          "<product pc=""" & RUNTIME & """ name=""Runtime"" version=""HKEY_LOCAL_MACHINE\SOFTWARE\Demo\Runtime\Version""/></luSettings>")
        File.WriteAllText(dir & "/server/notifications.xml",
            "<server><product code=""" & DESIGNER & """><version number=""2.1.0"">" &
            "<notification type=""update"" hidden=""0"" name=""Designer"" text=""Designer 2.2"" url=""http://127.0.0.1/d22"">Fixes for the editor.</notification>" &
            "<notification type=""info"" hidden=""0"" name=""Designer"" text=""Training"" url=""http://127.0.0.1/t"">Training dates.</notification>" &
            "<notification type=""update"" hidden=""1"" name=""Designer"" text=""Internal"" url=""http://127.0.0.1/i"">Not for customers.</notification>" &
            "</version></product><product code=""" & RUNTIME & """><version number=""5.4.3"">" &
            "<notification type=""info"" hidden=""0"" name=""Runtime"" text=""Runtime notes"" url=""http://127.0.0.1/r"">Known issues.</notification>" &
            "<notification type=""info"" hidden=""0"" name=""Runtime"" text=""Runtime FAQ"" url=""http://127.0.0.1/f"">Questions.</notification>" &
            "</version></product></server>")
        Shell.RegWrite("HKEY_LOCAL_MACHINE\SOFTWARE\Demo\Runtime\Version", "5.4.3")
        Shell.RegWrite(LU & "XMLConfigDirectory", dir & "/cfg")
        Shell.RegWrite(LU & "ApplicationDirectory", dir & "/app/")
        Shell.RegWrite(LU & "ServerURL", "file://" & dir & "/server")
        Shell.RegWrite(LU & "determinant", "01.00")
        Shell.RegWrite(LU & "ApplicationData\LoggingDirectory", dir & "/logs")
        Shell.RegWrite(LU & "ApplicationData\LogApplication", "True")
        Return dir
    End Function

    Public Function Log(ByVal dir As String) As String
        Return File.ReadAllText(dir & "/logs/LiveUpdateClient.log")
    End Function

    ''' <summary>The client as the scheduler starts it (no argument).</summary>
    Public Function OpenClient() As frmLuClient
        Dim client As New frmLuClient
        client.Show()
        Pump(200)
        Return client
    End Function

    ''' <summary>
    ''' Starts the program with the given arguments and waits up to seconds for it to end by
    ''' itself; True when it did. A program still running then is ended.
    ''' </summary>
    Public Function RunClient(ByVal seconds As Integer, ParamArray args() As String) As Boolean
        Dim exe As String = Path.Combine(Path.GetDirectoryName(GetType(Fixture).Assembly.Location), "LiveUpdateClient.exe")
        Dim start As New ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", args)) With {.UseShellExecute = False}
        Using program As Process = Process.Start(start)
            If program.WaitForExit(seconds * 1000) Then Return True
            program.Kill()
            program.WaitForExit()
            Return False
        End Using
    End Function

End Module
