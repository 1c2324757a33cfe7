' Edits the update client's machine-wide settings in a tabbed Windows Forms dialog: the update
' check frequency, the XML config, application and log folders, the logging switches, the UI
' language and the date until which notifications are held back. New picks the UI culture before
' it builds the controls. Load runs init to fill every control from HKEY_LOCAL_MACHINE and then
' starts Timer1, which keeps polling the registry. Frequencies are kept in seconds, turned into a
' unit index plus a count for the picker, and turned back into seconds on OK. A language choice is
' written the moment it changes; the other settings are written only when OK is pressed, and
' handlers log their errors through debug rather than letting them escape.
Option Explicit On

Imports System.IO
Imports System.Threading
Imports LUUTIL_RES = LiveUpdateSettings.My.Resources.LiveUpdateSettings

Public Class frmLuSettings

#Region "---- constants ----"

    ''' <summary>
    ''' Seconds per unit: 60, 3600, 86400 and 604800. The request frequency is stored and compared
    ''' in seconds.
    ''' </summary>
    Private Const LU_SEC_PER_MINUTE As Integer = 1 * 60
    Private Const LU_SEC_PER_HOUR As Integer = LU_SEC_PER_MINUTE * 60
    Private Const LU_SEC_PER_DAY As Integer = LU_SEC_PER_HOUR * 24
    Private Const LU_SEC_PER_WEEK As Integer = LU_SEC_PER_DAY * 7
    Private Const LU_DOT As String = "."
    Private Const LU_JOKER As String = "*"
    Private Const LU_UNDERLINE As String = "_"
    Private Const LU_XML_FILE_EXTENSION As String = "xml"
    Private Const LU_SETTINGS_FILENAME_PREFIX As String = "luSettings"
    Private Const LU_SETTINGS_FILENAME_FILTER As String = "xml-config files|luSettings*.xml"
    ''' <summary>
    ''' Evaluates to "*.xml", the search pattern that getAllXMLConfigFiles passes to
    ''' Directory.GetFiles.
    ''' </summary>
    Private Const LU_XML_FILE_PATTERN As String = LU_JOKER & LU_DOT & LU_XML_FILE_EXTENSION

    Private Const LU_SETTINGS_DIALOG_OK As Integer = 1

    ''' <summary>
    ''' The member values 0 to 5 double as indices into cmbLanguages. The order of items added in
    ''' translateUI (English, German, French, Italian, Spanish, Chinese) has to stay in step with
    ''' this order.
    ''' </summary>
    Private Enum applicationLanguage
        en
        de
        fr
        it
        es
        zh
    End Enum

#End Region

#Region "---- class vaiables ----"
    ''' <summary>
    ''' translateUI refills the message and caption texts below each time the language changes, so
    ''' read them only after it has run.
    ''' </summary>
    Private LU_ALREADY_EXISTS As String
    Private LU_ASK_FOR_OVERWRITE As String
    Private LU_SETTINGS_FORM_NAME As String
    Private LU_SHOW_INSTALLED_S_SW As String
    Private LU_THE_XML_CONFIG_FILE As String
    Private LU_LIVE_UPDATE As String
    Private LU_ERROR_MSG As String
    Private LU_SETTINGS_FILENAME_DESCRIPTION As String
    ''' <summary>
    ''' The language code as last read by getApplicationLanguage. Timer1_Tick compares it with the
    ''' current value to notice a change.
    ''' </summary>
    Private strApplicationLanguage As String
    ''' <summary>
    ''' Field initializers run before the body of New, so this value is read once when the form is
    ''' created. getAllXMLConfigFiles lists the folder shown in txtConfigDir, not this one.
    ''' </summary>
    Private LU_CONFIG_FILE_DIRECTORY As String = regRead("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\XMLConfigDirectory")
    ''' <summary>
    ''' Set from the registry in init. It adds a Minutes unit to cmbFrequenzUnits, which shifts
    ''' every unit index by one, and it shows the folder buttons.
    ''' </summary>
    Private DEVELOPER_MODE As Boolean = False
    ''' <summary>
    ''' The request frequency in seconds as loaded by init. writeFrequenceTimeToRegistry uses it to
    ''' tell whether the user changed the value.
    ''' </summary>
    Private lFrequence As Long
#End Region

    ''' <summary>
    ''' setUICulture
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub setUICulture()
        ' Codes are compared in lower case, so the upper-case codes that writeLanguageToRegistry
        ' stores (such as "DE") still match. "pt" and "ja" are accepted here even though the enum
        ' has no member for them. Chinese maps to the culture name "zh-CHS", and anything unknown
        ' falls back to English.
        On Error GoTo catchException
        strApplicationLanguage = getApplicationLanguage()
        If strApplicationLanguage.ToLower.Equals(applicationLanguage.de.ToString) Then
            My.Application.ChangeUICulture(applicationLanguage.de.ToString)
        ElseIf strApplicationLanguage.ToLower.Equals(applicationLanguage.fr.ToString) Then
            My.Application.ChangeUICulture(applicationLanguage.fr.ToString)
        ElseIf strApplicationLanguage.ToLower.Equals(applicationLanguage.it.ToString) Then
            My.Application.ChangeUICulture(applicationLanguage.it.ToString)
        ElseIf strApplicationLanguage.ToLower.Equals(applicationLanguage.es.ToString) Then
            My.Application.ChangeUICulture(applicationLanguage.es.ToString)
        ElseIf strApplicationLanguage.ToLower.Equals("pt") Then
            My.Application.ChangeUICulture("pt")
        ElseIf strApplicationLanguage.ToLower.Equals("ja") Then
            My.Application.ChangeUICulture("ja")
        ElseIf strApplicationLanguage.ToLower.Equals(applicationLanguage.zh.ToString) Then
            My.Application.ChangeUICulture("zh-CHS")
        Else
            My.Application.ChangeUICulture(applicationLanguage.en.ToString)
        End If

        Exit Sub

catchException:
        ' Any failure, for example an unknown culture name, is logged, and English is forced so
        ' the form can still be built.
        Dim strLocationString As String = getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name)
        debug(" ---- ERROR ---- " & Err.Description, strLocationString)
        My.Application.ChangeUICulture(applicationLanguage.en.ToString)
    End Sub

    ''' <summary>
    ''' Create a new instance of frmLuSettings
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Logging is set up first so debug works for the later steps. The culture is changed
        ' before InitializeComponent so the localized resources it loads follow the chosen
        ' language.
        On Error GoTo catchException
        modLuLog.init()
        ' Set language
        setUICulture()
        ' creates all (possible) components
        InitializeComponent()
        Exit Sub
catchException:
        Dim strLocationString As String = getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name)
        debug(" ---- ERROR ---- " & Err.Description, strLocationString)
        ' After an error the form is still built, in English.
        My.Application.ChangeUICulture(applicationLanguage.en.ToString)
        InitializeComponent()
    End Sub

    Private Sub luSettings_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        On Error GoTo catchException
        ' init fills the controls before the timer starts, so the first tick compares against the
        ' language that init has already applied.
        init()
        Timer1.Enabled = True
        Timer1.Start()
        Exit Sub
catchException:
        Dim strLocationString As String = getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name)
        debug(" ---- ERROR ---- " & Err.Description, strLocationString)

    End Sub

    Private Sub init()
        On Error GoTo catchException
        Dim objXMLConfigDirectory, objApplicationDirectory As Object
        Dim strApplicationDirectory, strLoggingDirectory As String
        Dim strRequestFrequence, strIsApplicationLoggingEnabled As String
        Dim strIsServiceLoggingEnabled As String
        ' Developer mode must be known before translateUI runs, because translateUI uses it to
        ' decide whether the Minutes unit is listed.
        DEVELOPER_MODE = isDeveloperMode()
        translateUI()

        strLoggingDirectory = regRead("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\LoggingDirectory")
        ' The view buttons are enabled only when the log file exists. Timer1_Tick repeats this
        ' check, so the buttons follow log files created later.
        btnViewSrvLogFile.Enabled = My.Computer.FileSystem.FileExists(strLoggingDirectory & "\" & LIVE_UPDATE_SCHEDULER_LOGFILE)
        btnViewAppLogFile.Enabled = My.Computer.FileSystem.FileExists(strLoggingDirectory & "\" & LIVE_UPDATE_CLIENT_LOGFILE)
        ' add config folder
        objXMLConfigDirectory = regRead("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\XMLConfigDirectory")
        ' An empty registry value falls back to the application's base directory.
        If objXMLConfigDirectory.ToString.Length > 0 Then
            Me.txtConfigDir.Text = CStr(objXMLConfigDirectory)
        Else
            Me.txtConfigDir.Text = Thread.GetDomain().BaseDirectory
        End If
        ttConfigDir.SetToolTip(Me.txtConfigDir, txtConfigDir.Text)
        btnChooseConfigDirectory.Visible = DEVELOPER_MODE
        ' add application folder
        btnChooseApplicationDirectory.Visible = DEVELOPER_MODE
        objApplicationDirectory = regRead("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationDirectory")
        If objApplicationDirectory.ToString.Length > 0 Then
            Me.txtApplicationDirectory.Text = CStr(objApplicationDirectory)
        Else
            Me.txtApplicationDirectory.Text = ""
        End If
        ttAppDir.SetToolTip(txtApplicationDirectory, txtApplicationDirectory.Text)
        ' add loggin folder
        strApplicationDirectory = regRead("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\LoggingDirectory")
        If strApplicationDirectory.ToString.Length > 0 Then
            txtLogDirectory.Text = CStr(strApplicationDirectory)
        Else
            txtLogDirectory.Text = ""
        End If
        ttLogDir.SetToolTip(txtLogDirectory, txtLogDirectory.Text)
        ' add Logging flags
        strIsServiceLoggingEnabled = regRead("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\LogService")
        strIsApplicationLoggingEnabled = regRead("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\LogApplication")
        ' Boolean.Parse accepts only the text "true" or "false", in any case. Any other non-empty
        ' text raises an error and jumps to the handler, which skips all remaining steps.
        chkBoxLogService.Checked = CType(IIf(strIsServiceLoggingEnabled.Length > 0 AndAlso Boolean.Parse(strIsServiceLoggingEnabled), True, False), Boolean)
        chkBoxLogApplication.Checked = CType(IIf(strIsApplicationLoggingEnabled.Length > 0 AndAlso Boolean.Parse(strIsApplicationLoggingEnabled), True, False), Boolean)
        ' get the date from registry
        txtNoNotificationTill.Text = regRead("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\AriseTime")
        strRequestFrequence = regRead("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\RequestFrequence")
        ' A missing frequency defaults to one day, 86400 seconds.
        If strRequestFrequence.Length > 0 Then
            lFrequence = Long.Parse(strRequestFrequence)
        Else
            lFrequence = LU_SEC_PER_DAY
        End If
        setRequestFrequence(lFrequence)
        ' set current selected language
        If strApplicationLanguage.ToUpper.Equals(applicationLanguage.en.ToString.ToUpper) Then
            cmbLanguages.SelectedIndex = applicationLanguage.en
        ElseIf strApplicationLanguage.ToUpper.Equals(applicationLanguage.de.ToString.ToUpper) Then
            cmbLanguages.SelectedIndex = applicationLanguage.de
        ElseIf strApplicationLanguage.ToUpper.Equals(applicationLanguage.es.ToString.ToUpper) Then
            cmbLanguages.SelectedIndex = applicationLanguage.es
        ElseIf strApplicationLanguage.ToUpper.Equals(applicationLanguage.fr.ToString.ToUpper) Then
            cmbLanguages.SelectedIndex = applicationLanguage.fr
        ElseIf strApplicationLanguage.ToUpper.Equals(applicationLanguage.it.ToString.ToUpper) Then
            cmbLanguages.SelectedIndex = applicationLanguage.it
        ElseIf strApplicationLanguage.ToUpper.Equals(applicationLanguage.zh.ToString.ToUpper) Then
            cmbLanguages.SelectedIndex = applicationLanguage.zh
        End If


        ' fill luGUI
        luFillInstalledSWList()

        Exit Sub
catchException:
        ' Fallback after an error: unit index 2 with a count of 1. That is one week when Minutes
        ' is not listed, and one day in developer mode.
        Me.cmbFrequenzUnits.SelectedIndex = 2
        Me.iFrequenzPicker.Value = 1
        If Err.Description.Length > 0 Then
            debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Closes without any of the writes done by OK.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each write method has its own handler and logs its own errors, so one failing write does not
    ''' stop the next. The language is not written here, because cmbLanguages_SelectedIndexChanged
    ''' has already stored it; this is also why Cancel keeps a language change.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        On Error GoTo catchException

        writeFrequenceTimeToRegistry()
        writeConfigDirectoryToRegistry()
        writeApplicationDirectoryToRegistry()
        writeLoggingDirectoryToRegistry()
        writeLoggingSettings()
        Me.Close()
        Exit Sub
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
    End Sub

    Private Sub writeLoggingSettings()
        On Error GoTo catchException
        writeLoggingDirectoryToRegistry()
        ' Booleans are stored as "True" or "False", which Boolean.Parse in init reads back.
        regWrite("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\LogApplication", "Value", chkBoxLogApplication.Checked.ToString, "REG_SZ")
        regWrite("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\LogService", "Value", chkBoxLogService.Checked.ToString, "REG_SZ")
        Exit Sub
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
    End Sub

    Private Sub writeLoggingDirectoryToRegistry()
        On Error GoTo catchException
        regWrite("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\LoggingDirectory", "Value", CStr(txtLogDirectory.Text), "REG_SZ")
        Exit Sub
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
    End Sub


    Private Sub writeApplicationDirectoryToRegistry()
        On Error GoTo catchException
        regWrite("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationDirectory", "Value", CStr(txtApplicationDirectory.Text), "REG_SZ")
        Exit Sub
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
    End Sub

    Private Sub writeConfigDirectoryToRegistry()
        On Error GoTo catchException
        regWrite("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\XMLConfigDirectory", "Value", CStr(txtConfigDir.Text), "REG_SZ")
        Exit Sub
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
    End Sub


    Private Sub writeLanguageToRegistry()
        On Error GoTo catchException
        ' Stores the upper-case code for the selected index; for example, index 1 gives "DE". No
        ' selection (-1) stores "EN".
        Select Case cmbLanguages.SelectedIndex
            Case applicationLanguage.en
                setApplicationLanguage(applicationLanguage.en.ToString.ToUpper)
            Case applicationLanguage.de
                setApplicationLanguage(applicationLanguage.de.ToString.ToUpper)
            Case applicationLanguage.es
                setApplicationLanguage(applicationLanguage.es.ToString.ToUpper)
            Case applicationLanguage.fr
                setApplicationLanguage(applicationLanguage.fr.ToString.ToUpper)
            Case applicationLanguage.it
                setApplicationLanguage(applicationLanguage.it.ToString.ToUpper)
            Case applicationLanguage.zh
                setApplicationLanguage(applicationLanguage.zh.ToString.ToUpper)
            Case Else
                setApplicationLanguage(applicationLanguage.en.ToString.ToUpper)
        End Select
        Exit Sub
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
    End Sub

    Private Sub writeFrequenceTimeToRegistry()
        On Error GoTo catchException

        Dim lFrequenzyValue As Long

        ' The index means a different unit depending on developer mode, because Minutes is listed
        ' only there. Without developer mode, Days is index 1, so a count of 3 gives 3 * 86400 =
        ' 259200 seconds. In developer mode, index 0 with a count of 15 gives 15 * 60 = 900
        ' seconds. With no unit selected the value stays 0, and "0" is written.
        If cmbFrequenzUnits.SelectedIndex = 0 Then
            lFrequenzyValue = CType(iFrequenzPicker.Value * IIf(DEVELOPER_MODE, LU_SEC_PER_MINUTE, LU_SEC_PER_HOUR), Long)
        ElseIf cmbFrequenzUnits.SelectedIndex = 1 Then
            lFrequenzyValue = CType(iFrequenzPicker.Value * IIf(DEVELOPER_MODE, LU_SEC_PER_HOUR, LU_SEC_PER_DAY), Long)
        ElseIf cmbFrequenzUnits.SelectedIndex = 2 Then
            lFrequenzyValue = CType(iFrequenzPicker.Value * IIf(DEVELOPER_MODE, LU_SEC_PER_DAY, LU_SEC_PER_WEEK), Long)
        ElseIf cmbFrequenzUnits.SelectedIndex = 3 Then
            lFrequenzyValue = Convert.ToInt64(iFrequenzPicker.Value * LU_SEC_PER_WEEK)
        End If

        ' The message appears only when the result differs from the value read at load time. The
        ' value is written either way.
        If lFrequence <> lFrequenzyValue Then
            MessageBox.Show(LUUTIL_RES.strNewStartInformation, LUUTIL_RES.strLiveUpdate, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        regWrite("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\RequestFrequence", "Value", lFrequenzyValue.ToString, "REG_SZ")
        Exit Sub
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
    End Sub

    Private Sub btnChooseConfigDirectory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChooseConfigDirectory.Click
        On Error GoTo catchException
        FolderBrowserDialog1.SelectedPath = txtConfigDir.Text
        ' The dialog opens at the current folder, and only OK replaces the text.
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            txtConfigDir.Text = FolderBrowserDialog1.SelectedPath
        End If
        Exit Sub
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
    End Sub

    Private Sub cmbFrequenzUnits_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbFrequenzUnits.SelectedIndexChanged
        On Error GoTo catchException
        ' Without developer mode the index is shifted by one, so the cases always mean 0 =
        ' minutes, 1 = hours, 2 = days and 3 = weeks. For example, Hours is index 0 there; it
        ' becomes 1, and the picker range is set to 8 to 24.
        Dim iCurrentSelectedTimeIntervallIndex As Integer = CInt(IIf(DEVELOPER_MODE, cmbFrequenzUnits.SelectedIndex, cmbFrequenzUnits.SelectedIndex + 1))
        Select Case iCurrentSelectedTimeIntervallIndex
            Case 0
                iFrequenzPicker.Minimum = 1
                iFrequenzPicker.Maximum = 60
            Case 1
                ' Outside developer mode, at least 8 hours must be chosen.
                iFrequenzPicker.Minimum = CDec(IIf(DEVELOPER_MODE, 1, 8))
                iFrequenzPicker.Maximum = 24
            Case 2
                iFrequenzPicker.Minimum = 1
                iFrequenzPicker.Maximum = 7
            Case 3
                iFrequenzPicker.Minimum = 1
                iFrequenzPicker.Maximum = 4
        End Select
        Exit Sub
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
    End Sub

    Private Sub btnChooseApplicationDirectory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChooseApplicationDirectory.Click
        On Error GoTo catchException
        FolderBrowserDialog2.SelectedPath = txtApplicationDirectory.Text
        If FolderBrowserDialog2.ShowDialog() = DialogResult.OK Then
            txtApplicationDirectory.Text = FolderBrowserDialog2.SelectedPath
        End If
        Exit Sub
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
    End Sub

    Private Sub btnChooseLogDirectory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChooseLogDirectory.Click
        On Error GoTo catchException
        FolderBrowserDialog3.SelectedPath = txtLogDirectory.Text
        If FolderBrowserDialog3.ShowDialog() = DialogResult.OK Then
            txtLogDirectory.Text = FolderBrowserDialog3.SelectedPath
        End If
        Exit Sub
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Dim strLoggingDirectory As String

        On Error GoTo catchException
        ' Polling picks up changes made by other processes: the hold-back date, the log files and
        ' the language.
        txtNoNotificationTill.Text = regRead("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\AriseTime")
        strLoggingDirectory = regRead("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\LoggingDirectory")
        btnViewSrvLogFile.Enabled = My.Computer.FileSystem.FileExists(strLoggingDirectory & "\" & LIVE_UPDATE_SCHEDULER_LOGFILE)
        btnViewAppLogFile.Enabled = My.Computer.FileSystem.FileExists(strLoggingDirectory & "\" & LIVE_UPDATE_CLIENT_LOGFILE)
        ' update UI-Language if necessary
        If strApplicationLanguage.Equals(getApplicationLanguage) Then
            Exit Sub ' Do not re initialize UI-language
        End If
        ' Set language
        strApplicationLanguage = getApplicationLanguage()
        ' Unlike setUICulture, this branch does not handle "pt" or "ja"; they fall through to
        ' English.
        If strApplicationLanguage.ToUpper.Equals(applicationLanguage.de.ToString.ToUpper) Then
            My.Application.ChangeUICulture(applicationLanguage.de.ToString)
        ElseIf strApplicationLanguage.ToUpper.Equals(applicationLanguage.fr.ToString.ToUpper) Then
            My.Application.ChangeUICulture(applicationLanguage.fr.ToString)
        ElseIf strApplicationLanguage.ToUpper.Equals(applicationLanguage.it.ToString.ToUpper) Then
            My.Application.ChangeUICulture(applicationLanguage.it.ToString)
        ElseIf strApplicationLanguage.ToUpper.Equals(applicationLanguage.es.ToString.ToUpper) Then
            My.Application.ChangeUICulture(applicationLanguage.es.ToString)
        ElseIf strApplicationLanguage.ToUpper.Equals(applicationLanguage.zh.ToString.ToUpper) Then
            My.Application.ChangeUICulture("zh-CHS")
        Else
            My.Application.ChangeUICulture(applicationLanguage.en.ToString)
        End If
        translateUI()
        Exit Sub
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
    End Sub


    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        importXMLConfigFile()
    End Sub

    Private Sub openWithAssignedApp(ByVal strFile As String)
        Try
            ' Starting a document path opens the file with the program associated with its
            ' extension. A failure is shown to the user with the translated error caption.
            Process.Start(strFile)
        Catch ex As Exception
            MessageBox.Show(ex.Message, LU_ERROR_MSG)
        End Try
    End Sub

    Private Sub btnViewSrvLogFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewSrvLogFile.Click
        On Error GoTo catchException
        openWithAssignedApp(Me.txtLogDirectory.Text & "\" & LIVE_UPDATE_SCHEDULER_LOGFILE)
        Exit Sub
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
    End Sub

    Private Sub btnViewAppLogFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewAppLogFile.Click
        On Error GoTo catchException
        openWithAssignedApp(Me.txtLogDirectory.Text & "\" & LIVE_UPDATE_CLIENT_LOGFILE)
        Exit Sub
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
    End Sub

    Private Sub luFillInstalledSWList()
        On Error GoTo catchException
        ' Every *.xml file in the configured folder is listed, but only those whose file name
        ' contains "luSettings" (ignoring case) are read.
        Dim xmlFiles As ArrayList = getAllXMLConfigFiles()
        Dim strServiceName, strFileName, strLastInstalledVersion As String
        Dim iListCount As Integer = 0
        ' Called before XMLReader reads any file.
        modLuXML.init()
        Me.lstSwUnderLUControll.Items.Clear()
        For Each strFileName In xmlFiles
            ' The test runs on the file name, so a folder name containing the prefix does not match.
            If IO.Path.GetFileName(strFileName).ToLower.IndexOf(LU_SETTINGS_FILENAME_PREFIX.ToLower) >= 0 Then
                XMLReader(strFileName)
            End If
        Next strFileName
        ' getNameList and getVersionList are read by the same index, so entry n of each belongs to
        ' the same program. The version entry is first tried as a registry path; if that read is
        ' empty, the entry itself is shown. For example, a name "Tool" whose entry reads "2.1"
        ' from the registry is listed as "Tool - version 2.1".
        For Each strServiceName In getNameList()
            ' add to listbox
            strLastInstalledVersion = regRead(CType(getVersionList.Item(iListCount), String))
            If strLastInstalledVersion.Length = 0 Then
                strLastInstalledVersion = CType(getVersionList.Item(iListCount), String)
            End If
            Me.lstSwUnderLUControll.Items.Add(strServiceName & " - version " & strLastInstalledVersion)
            iListCount += 1
        Next strServiceName
        Exit Sub
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
    End Sub

    Private Sub importXMLConfigFile()
        On Error GoTo catchException
        Dim splitFileName() As String
        Dim XMLFilePath As String
        Dim baseDir As String = txtConfigDir.Text
        Me.OpenFileDialog1.Filter = LU_SETTINGS_FILENAME_FILTER
        If Me.OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            ' Splits on "\" and on the platform separator and keeps the last part, which is the
            ' bare file name. For example, picking C:\in\luSettingsTool.xml targets <config
            ' folder>\luSettingsTool.xml.
            splitFileName = OpenFileDialog1.FileName.Split(New Char() {CType("\", Char), Path.DirectorySeparatorChar})
            XMLFilePath = baseDir & "\" & CStr(splitFileName.GetValue(splitFileName.Length - 1))
            ' Only an existing target triggers the Yes/No prompt. Answering No leaves both the
            ' file and the list untouched.
            If My.Computer.FileSystem.FileExists(XMLFilePath) Then
                If MessageBox.Show(LU_THE_XML_CONFIG_FILE & XMLFilePath & LU_ALREADY_EXISTS & " " & _
                             LU_ASK_FOR_OVERWRITE, LU_LIVE_UPDATE, _
                             MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                    Exit Sub
                End If
            End If
            ' Overwrite is True because either the user has agreed or no file existed.
            My.Computer.FileSystem.CopyFile(OpenFileDialog1.FileName, XMLFilePath, True)
            ' refresh visual controll
            luFillInstalledSWList()
        End If
        Exit Sub
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
    End Sub


    Private Function getAllXMLConfigFiles() As ArrayList
        On Error GoTo catchException
        Dim xmlConfigFiles As ArrayList = New Collections.ArrayList
        Dim strFilePath As String
        ' Only the top folder is searched. If the folder is missing or unreadable, the error is
        ' logged and the list built so far, possibly empty, is returned.
        For Each strFilePath In IO.Directory.GetFiles(txtConfigDir.Text, LU_XML_FILE_PATTERN)
            xmlConfigFiles.Add(strFilePath)
        Next
        Return xmlConfigFiles
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
        Return xmlConfigFiles
    End Function

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        On Error GoTo catchException
        ' The help file sits in the luSettings subfolder of the application directory, and its
        ' name ends with the language code exactly as getApplicationLanguage returns it.
        Dim localeStr As Object = getApplicationLanguage()
        openWithAssignedApp(regRead("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationDirectory") & _
                            "\luSettings\" & CStr("MelteRen" + LU_UNDERLINE) + CStr(localeStr) & ".chm")
        Exit Sub
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
    End Sub

    Private Sub btnResetNotificationDate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResetNotificationDate.Click
        On Error GoTo catchException
        ' Writes the current time in the current culture's format, then reads it back so the text
        ' box shows what was stored.
        regWrite("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\AriseTime", "Value", DateTime.Now.ToString, "REG_SZ")
        txtNoNotificationTill.Text = regRead("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\AriseTime")
        Exit Sub
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
    End Sub

    Private Sub translateUI()
        On Error GoTo catchException
        LU_ALREADY_EXISTS = " " & LUUTIL_RES.strAlreadyExists
        LU_ASK_FOR_OVERWRITE = LUUTIL_RES.strAskForOverwrite
        LU_SETTINGS_FORM_NAME = LUUTIL_RES.strLiveUpdate & " " & LUUTIL_RES.strSettings
        LU_SHOW_INSTALLED_S_SW = LUUTIL_RES.strShowSWUnderLUControll & "..."
        LU_THE_XML_CONFIG_FILE = LUUTIL_RES.strTheXMLConfigFile & " "
        LU_LIVE_UPDATE = LUUTIL_RES.strLiveUpdate
        LU_ERROR_MSG = LUUTIL_RES.strError
        LU_SETTINGS_FILENAME_DESCRIPTION = LUUTIL_RES.strRequestFrequence
        Me.Text = LU_SETTINGS_FORM_NAME
        btnOK.Text = LUUTIL_RES.strOK
        btnHelp.Text = LUUTIL_RES.strHelp
        btnCancel.Text = LUUTIL_RES.strCancel
        TabPage1.Text = LUUTIL_RES.strCommon
        lblCheckFrequenz.Text = LUUTIL_RES.strCheckForUpdatesEvery
        lblBlockedTill.Text = LUUTIL_RES.strBlockedTill
        lblConfigDir.Text = LUUTIL_RES.strConfigDir
        lblProgramDir.Text = LUUTIL_RES.strApplicationDir
        lblLanguage.Text = LUUTIL_RES.strLanguage
        btnResetNotificationDate.Text = LUUTIL_RES.strReset
        ' fill uits of requestfrequnce
        Dim iSelectedIndex As Object = cmbFrequenzUnits.SelectedIndex
        cmbFrequenzUnits.Items.Clear()
        ' Minutes is listed only in developer mode, which is why every index shifts by one between
        ' the two modes.
        If DEVELOPER_MODE Then
            cmbFrequenzUnits.Items.Add(LUUTIL_RES.strMinutes)
        End If
        cmbFrequenzUnits.Items.Add(LUUTIL_RES.strHours)
        cmbFrequenzUnits.Items.Add(LUUTIL_RES.strDays)
        cmbFrequenzUnits.Items.Add(LUUTIL_RES.strWeeks)
        cmbFrequenzUnits.SelectedIndex = CType(iSelectedIndex, Integer)
        ' fill combo box for language
        iSelectedIndex = cmbLanguages.SelectedIndex
        cmbLanguages.Items.Clear()
        cmbLanguages.Items.Add(LUUTIL_RES.strEnglish)
        cmbLanguages.Items.Add(LUUTIL_RES.strGerman)
        cmbLanguages.Items.Add(LUUTIL_RES.strFrench)
        cmbLanguages.Items.Add(LUUTIL_RES.strItalien)
        cmbLanguages.Items.Add(LUUTIL_RES.strSpain)
        cmbLanguages.Items.Add(LUUTIL_RES.strChinese)
        cmbLanguages.SelectedIndex = CType(iSelectedIndex, Integer)
        TabPage2.Text = LUUTIL_RES.strShowSWUnderLUControll
        btnImport.Text = LUUTIL_RES.strImportXMLConfig

        TabPage3.Text = LUUTIL_RES.strLogging
        lblLogDir.Text = LUUTIL_RES.strLogDir
        btnViewSrvLogFile.Text = LUUTIL_RES.strView
        btnViewAppLogFile.Text = LUUTIL_RES.strView
        chkBoxLogService.Text = LUUTIL_RES.strServiceLogging
        chkBoxLogApplication.Text = LUUTIL_RES.strAppLogging

        ' Makes the form visible once the texts are set.
        Me.Show()
        Exit Sub
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
    End Sub

    Private Sub cmbLanguages_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLanguages.SelectedIndexChanged
        ' update language in registry
        On Error GoTo catchException
        ' The new code reaches the form's texts only when Timer1_Tick finds it in the registry.
        writeLanguageToRegistry()
        Exit Sub
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
    End Sub

    ''' <summary>
    ''' Set the request frequence times in the UI
    ''' </summary>
    ''' <param name="lFrequence"></param>
    ''' <remarks>Dont show seconds, onl show minutes</remarks>
    Private Sub setRequestFrequence(ByVal lFrequence As Long)
        ' Maps seconds to a unit index and a count. SelectedIndex is set first, so
        ' cmbFrequenzUnits_SelectedIndexChanged applies the picker range before Value is assigned.
        ' For example, 7200 seconds gives 2 hours in developer mode but 8 hours without it, since
        ' the range there starts at 8. 259200 seconds gives 3 days. Below 60 seconds no branch
        ' matches, and the controls stay as they were.
        On Error GoTo catchException
            ' Set min until hour
        If lFrequence >= LU_SEC_PER_MINUTE And lFrequence < LU_SEC_PER_HOUR Then
            ' Without developer mode minutes cannot be shown, and index 1 is Days, so any
            ' frequency under an hour appears as 1 day.
            If Not DEVELOPER_MODE Then
                cmbFrequenzUnits.SelectedIndex = 1
                iFrequenzPicker.Value = 1
            Else
                cmbFrequenzUnits.SelectedIndex = 0
                iFrequenzPicker.Value = CType(lFrequence / LU_SEC_PER_MINUTE, Decimal)
            End If
            ' Set hours until days 
        ElseIf lFrequence >= LU_SEC_PER_HOUR And lFrequence < LU_SEC_PER_DAY Then
            cmbFrequenzUnits.SelectedIndex = CType(IIf(DEVELOPER_MODE, 1, 0), Integer)
            iFrequenzPicker.Value = CType(IIf(DEVELOPER_MODE, lFrequence / LU_SEC_PER_HOUR, _
                                        IIf(lFrequence / LU_SEC_PER_HOUR < 8, 8, lFrequence / LU_SEC_PER_HOUR)), Decimal)
            ' Set days until weeks
        ElseIf lFrequence >= LU_SEC_PER_DAY And lFrequence < LU_SEC_PER_WEEK Then
            cmbFrequenzUnits.SelectedIndex = CType(IIf(DEVELOPER_MODE, 2, 1), Integer)
            iFrequenzPicker.Value = CType(lFrequence / LU_SEC_PER_DAY, Decimal)
            ' set weeks
        ElseIf lFrequence >= LU_SEC_PER_WEEK Then
            ' A count above the picker's maximum of 4 weeks raises an error when assigned, and the
            ' handler below logs it.
            cmbFrequenzUnits.SelectedIndex = CType(IIf(DEVELOPER_MODE, 3, 2), Integer)
            iFrequenzPicker.Value = CType(lFrequence / LU_SEC_PER_WEEK, Decimal)
        End If
        Exit Sub
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
    End Sub

    Private Function isDeveloperMode() As Boolean
        On Error GoTo catchException
        ' Matches "true" without regard to case. On error the handler returns Nothing, which is
        ' False for a Boolean.
        Return "true".Equals(regRead("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\DevelopMode").ToLower)
catchException:
        debug(" ---- ERROR ---- " & Err.Description, getLocationString(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, _
                                                        System.Reflection.MethodInfo.GetCurrentMethod().Name))
        Return Nothing
    End Function

End Class
