''' <summary>The rules the settings jobs rest on.</summary>
<Collection("registry")>
Public Class RuleTests

    ''' <summary>Seconds to number and unit when the form opens, and number and unit back to seconds on OK.</summary>
    <Theory>
    <InlineData(False, "1800", "Day(s):", 1, 2, "172800")>
    <InlineData(False, "7200", "Hour(s):", 8, 9, "32400")>
    <InlineData(False, "1209600", "Week(s):", 2, 3, "1814400")>
    <InlineData(True, "1800", "Minute(s):", 30, 45, "2700")>
    <InlineData(True, "7200", "Hour(s):", 2, 3, "10800")>
    <InlineData(True, "1209600", "Week(s):", 2, 1, "604800")>
    Public Sub FrequencyInSecondsMapsToNumberAndUnitAndBack(ByVal developMode As Boolean, ByVal stored As String, ByVal unit As String, ByVal number As Integer, ByVal chosen As Integer, ByVal written As String)
        ' In normal mode, 1800 s opens as 1 day and 7200 s as 8 hours, so smaller stored values
        ' come up raised; 1209600 / 604800 = 2 weeks. On OK, number × unit is written: 9 × 3600 =
        ' 32400 and 3 × 604800 = 1814400. In develop mode, 45 × 60 = 2700.
        Setup(stored, developMode)
        Dim form As frmLuSettings = OpenForm()
        Assert.Equal(unit, form.cmbFrequenzUnits.Text)
        Assert.Equal(CDec(number), form.iFrequenzPicker.Value)
        form.iFrequenzPicker.Value = chosen
        Answering(Function(d) DialogResult.OK, Sub() form.btnOK.PerformClick())
        Assert.Equal(written, Reg(LU_DATA & "RequestFrequence"))
    End Sub

    <Fact>
    Public Sub LanguageIsWrittenUnderTheDeterminantAndReadBack()
        Setup()
        ' Each upper-case code reads back as written. Lower-case "de" reads back as EN and leaves
        ' LCID 1033.
        For Each code As String In {"EN", "DE", "FR", "IT", "ES", "ZH"}
            modLuRegAccess.setApplicationLanguage(code)
            Assert.Equal(code, modLuRegAccess.getApplicationLanguage())
        Next
        modLuRegAccess.setApplicationLanguage("de")
        Assert.Equal("EN", modLuRegAccess.getApplicationLanguage())
        Assert.Equal(1033, Registry.GetValue("HKEY_USERS\.DEFAULT\Software\Zallanex Electric\Zallanex Electric Software Update\01.00\Language\Preferred", "LCID", Nothing))
    End Sub

    ''' <summary>
    ''' A missing value under an existing key and a missing key both read as an empty string rather
    ''' than failing.
    ''' </summary>
    <Fact>
    Public Sub MissingRegistryValueReadsEmpty()
        Setup()
        Assert.Equal("", modLuRegAccess.regRead(LU & "NoSuchValue"))
        Assert.Equal("", modLuRegAccess.regRead("HKEY_LOCAL_MACHINE\SOFTWARE\NoSuchKey\Value"))
    End Sub

End Class
