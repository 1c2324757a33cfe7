''' <summary>
''' Fresh registry values and folders for one test, the form as the program builds it, and a
''' watcher that answers the dialogs the form opens.
''' </summary>
Module Fixture

    ''' <summary>
    ''' The hive name is spelled out and the path ends in a backslash, so a value name can be
    ''' appended directly for WshShell.RegWrite and modLuRegAccess.regRead.
    ''' </summary>
    Public Const LU As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\"
    Public Const LU_DATA As String = LU & "ApplicationData\"

    ''' <summary>
    ''' Deletes both registry trees, then writes every value the form reads, pointing them at a new
    ''' temp folder. The frequency is in seconds: the default 172800 is 172800 / 86400 = 2 days. The
    ''' app folder is only named, not created.
    ''' </summary>
    Public Function Setup(Optional ByVal frequency As String = "172800", Optional ByVal developMode As Boolean = False) As String
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Zallanex Electric", False)
        Registry.Users.DeleteSubKeyTree(".DEFAULT\Software\Zallanex Electric", False)
        ' A random folder name gives each test its own config folder, so config files written by
        ' other tests are not in it.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "lu-" & Path.GetRandomFileName())
        Directory.CreateDirectory(dir & "/cfg")
        Directory.CreateDirectory(dir & "/logs")
        Dim shell As New WshShell
        shell.RegWrite(LU & "XMLConfigDirectory", dir & "/cfg")
        shell.RegWrite(LU & "ApplicationDirectory", dir & "/app")
        shell.RegWrite(LU & "determinant", "01.00")
        ' Boolean.ToString gives "True" or "False", so the value is written lower-case.
        shell.RegWrite(LU & "DevelopMode", developMode.ToString.ToLower)
        shell.RegWrite(LU_DATA & "LoggingDirectory", dir & "/logs")
        shell.RegWrite(LU_DATA & "LogApplication", "True")
        shell.RegWrite(LU_DATA & "LogService", "False")
        shell.RegWrite(LU_DATA & "AriseTime", "12/01/2026 10:00:00")
        shell.RegWrite(LU_DATA & "RequestFrequence", frequency)
        Return dir
    End Function

    ''' <summary>Answers a file dialog with the given file, any other dialog with other.</summary>
    Public Function ChooseFile(ByVal fileName As String, ByVal other As DialogResult) As Func(Of Form, DialogResult)
        ' Spots a file dialog by a control reading "File name:". It types the name into the last
        ' control whose type is exactly ComboBox, then clicks Open, and returns None so that
        ' Answering leaves the closing to that click.
        Return Function(dialog)
                   Dim all As List(Of Control) = AllControls(dialog)
                   If Not all.Any(Function(c) c.Text = "File name:") Then Return other
                   all.OfType(Of ComboBox).Last(Function(c) c.GetType() Is GetType(ComboBox)).Text = fileName
                   all.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                   Return DialogResult.None
               End Function
    End Function

    Public Function Reg(ByVal path As String) As String
        Return modLuRegAccess.regRead(path)
    End Function

    ''' <summary>
    ''' Pumping messages for 100 ms lets the form's load and first messages run before a test reads
    ''' it.
    ''' </summary>
    Public Function OpenForm() As frmLuSettings
        Dim form As New frmLuSettings
        form.Show()
        Pump(100)
        Return form
    End Function

End Module
