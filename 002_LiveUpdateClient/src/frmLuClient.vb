' Builds the update-notification window of the LiveUpdate client. Construction sets the UI culture
' from the stored application language, and the Load handler then runs init. init parses
' command-line switches, gathers products from settings XML files or from the calling
' application's arguments, and asks the notification server about each product on a worker thread.
' The results go into four index-aligned buffers behind the list box. The form then either fades
' in or exits at once. A timer re-applies the language whenever the stored setting changes, and
' the buttons re-query a product, open help, settings or about, or close the window, optionally
' storing the next contact time.
Imports System.Threading
Imports System.IO
Imports Microsoft.Win32

Imports ZallanexStyleCET

''' <summary>
''' One form holds all of the client's state: parsed switches, per-product result buffers, the
''' long-lived agent, and the progress thread started when the client is launched manually.
''' </summary>
Public Class frmLuClient

    ''' <summary>
    ''' Last language code applied, set by setUICulture and compared on every timer tick to detect a
    ''' change.
    ''' </summary>
    Private strApplicationLanguage As String

    ''' <summary>
    ''' Maps the stored language code to a UI culture. The match ignores case, so "DE" and "de" both
    ''' select German. "zh" becomes "zh-CHS", and any code not listed, including an empty one, falls
    ''' back to "en".
    ''' </summary>
    Private Sub setUICulture()

        On Error GoTo Error_Handler

        ' strApplicationLanguage keeps the raw value, not the lowered one, so later exact
        ' comparisons in Timer1_Tick are made against the original spelling.
        strApplicationLanguage = modLuRegAccess.getApplicationLanguage()

        If strApplicationLanguage.ToLower.Equals("de") Then
            My.Application.ChangeUICulture("de")
            Exit Sub
        End If

        If strApplicationLanguage.ToLower.Equals("fr") Then
            My.Application.ChangeUICulture("fr")
            Exit Sub
        End If

        If strApplicationLanguage.ToLower.Equals("it") Then
            My.Application.ChangeUICulture("it")
            Exit Sub
        End If

        If strApplicationLanguage.ToLower.Equals("es") Then
            My.Application.ChangeUICulture("es")
            Exit Sub
        End If

        If strApplicationLanguage.ToLower.Equals("pt") Then
            My.Application.ChangeUICulture("pt")
            Exit Sub
        End If

        ' Added Japanese language (LUCNFR00012823) - Begin
        If strApplicationLanguage.ToLower.Equals("ja") Then
            My.Application.ChangeUICulture("ja")
            Exit Sub
        End If
        ' Added Japanese language (LUCNFR00012823) - End

        'Added Chinese Language (LUCNFR00014310) - Begin
        If strApplicationLanguage.ToLower.Equals("zh") Then
            ' Chinese is the only case whose culture name differs from the stored code.
            My.Application.ChangeUICulture("zh-CHS")
            Exit Sub
        End If
        'Added Chinese Language (LUCNFR00014310) - End

        My.Application.ChangeUICulture("en")

        Exit Sub

' Any failure while reading or applying the language still leaves the application on English, so
' the form never starts with no culture set.
Error_Handler:

        strLocation = getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name)
        debug(" ---- ERROR ---- " + Err.Description, strLocation)

        My.Application.ChangeUICulture("en")

    End Sub

    ''' <summary>
    ''' The culture is switched before InitializeComponent so it is already in place when the
    ''' controls are built.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        On Error GoTo Error_Handler
        ' Add any initialization after the InitializeComponent() call.
        setUICulture()
        Call InitializeComponent()

        Exit Sub

' If setting the culture fails, the handler forces English and still builds the controls, so
' construction always yields a usable form.
Error_Handler:

        strLocation = getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name)
        debug(" ---- ERROR ---- " + Err.Description, strLocation)

        My.Application.ChangeUICulture("en")

        Call InitializeComponent()

    End Sub

    ' constants for commandline parsing
    Private Const LU_FADE_IN_ANIMATIONEFFECT As String = "fadeInAnimationEffect="
    Private Const LU_FADE_OUT_ANIMATIONEFFECT As String = "fadeOutAnimationEffect="

    ''' <summary>
    ''' Both time switches carry an integer after the "=", which is parsed directly from the
    ''' argument.
    ''' </summary>
    Private Const LU_FADE_IN_ANIMATIONTIME As String = "fadeInAnimationTime="
    Private Const LU_FADE_OUT_ANIMATIONTIME As String = "fadeOutAnimationTime="

    ''' <summary>
    ''' Direction switches end in one of the compass codes defined below, matched with EndsWith.
    ''' </summary>
    Private Const LU_FADE_IN_ANIMATIONDIRECTION As String = "fadeInWindowAnimationDirection="
    Private Const LU_FADE_OUT_ANIMATIONNDIRECTION As String = "fadeOutWindowAnimationDirection="

    ''' <summary>
    ''' Bare switch that skips all server queries and lists every configured product.
    ''' </summary>
    Private Const LU_NO_INITIAL_REQUEST As String = "noInitialRequest"

    ''' <summary>
    ''' Effect names map to the numbers 0 to 3 in declaration order and are passed to animateForm.
    ''' </summary>
    Private Const LU_DIM_FORM = "DIM_FORM"
    Private Const LU_ROLL_FORM_SIDE = "ROLL_FORM_SIDE"
    Private Const LU_ROLL_FORM_MIDLLE = "ROLL_FORM_MIDLLE"
    Private Const LU_MOVE_FORM = "MOVE_FORM"

    ''' <summary>
    ''' Direction codes map to 0 to 7 clockwise from north. East is "O" and the two eastern
    ''' diagonals use "O" as well, so "NO" is north-east and "SO" is south-east.
    ''' </summary>
    Private Const LU_NORTH = "N"
    Private Const LU_NORTH_EAST = "NO"
    Private Const LU_EAST = "O"
    Private Const LU_SOUTH_EAST = "SO"
    Private Const LU_SOUTH = "S"
    Private Const LU_SOUTH_WEST = "SW"
    Private Const LU_WEST = "W"
    Private Const LU_NORTH_WEST = "NW"

    ''' <summary>
    ''' Both spellings are accepted for the manual-start switch and set the same flag.
    ''' </summary>
    Private Const LU_STARTED_MANUALY = "startedManualy"
    Private Const LU_STARTED_MANUALLY = "startedManually"

    ''' <summary>
    ''' These three argument names are only read once startedByApplication has already been set by
    ''' an earlier argument.
    ''' </summary>
    Private Const LU_CMDLINE_GUID = "productGUID"
    Private Const LU_CMDLINE_VERSION = "productVersion"
    Private Const LU_CMDLINE_NAME = "productName"

    ''' <summary>
    ''' Marks a launch by another application, which then supplies its own product data instead of
    ''' the settings files.
    ''' </summary>
    Private Const LU_STARTED_BY_APPLICATION = "startedByApplication"

    ''' <summary>
    ''' Fallback notification server used when the registry has no ServerURL value, or while that
    ''' value is being read and fails.
    ''' </summary>
    Private Const LU_STANDARD_SERVER_URL = "https://www.update.zallanex-electric.com"

    ''' <summary>
    ''' Only XML files whose name contains this text are read as settings files.
    ''' </summary>
    Private Const LU_SETTINGS_FILENAME_PREFIX = "luSettings"

    Private Const LU_DOT = "."
    Private Const LU_JOKER = "*"
    Private Const LU_UNDERLINE = "_"
    Private Const LU_XML_FILE_EXTENSION = "xml"
    Private Const LU_XML_FILE_PATTERN = "*.xml"

    ''' <summary>
    ''' Lower-case fragment searched for in a message type by isUpdateMessage.
    ''' </summary>
    Private Const LU_UPDATE_MESSGAE = "update"

    Private Const LU_BLANK = " "

    ''' <summary>
    ''' Registry path under HKEY_LOCAL_MACHINE that holds the License and Install subkeys read by
    ''' InitEulaLicenseData.
    ''' </summary>
    Private Const LU_SOFTWARE_REGISTRY_PATH = "SOFTWARE\\Zallanex Electric\\LiveUpDate\\01.00"

    ''' <summary>
    ''' Localized text pieces, filled by translateUI from resources. They start out Nothing until it
    ''' runs.
    ''' </summary>
    Private LU_UPDATE As String
    Private LU_UPDATES As String

    Private LU_UPDATE__AND_ As String

    Private LU_UPDATE__INFORMATION As String
    Private LU_UPDATE__INFORMATIONS As String

    Private LU_ERROR_MSG As String

    Private LU_NO_CONNECTION_TO_THE_SERVER As String
    Private LU_SERACHING_FOR_NOTIFICATIONS As String

    Private LU_ONE_OF_SEVERAL As String

    ''' <summary>
    ''' Four parallel lists. Entry i in each belongs to list box item i: display text, version,
    ''' product code and tooltip text. They must always be appended together.
    ''' </summary>
    Private messageBuffer As New ArrayList
    Private versionBuffer As New ArrayList
    Private ucBuffer As New ArrayList
    Private toolTipList As New ArrayList

    ''' <summary>
    ''' Set once any server query finds no connection. The shown code never clears it, so it stays
    ''' set for the rest of the run.
    ''' </summary>
    Private bClientIsNotConnectedToTheServer = False

    ''' <summary>
    ''' Worker thread for fillApplicationList, created with the form. A Thread object can be started
    ''' only once.
    ''' </summary>
    Private fillAppList As New Thread(AddressOf fillApplicationList)

    ''' <summary>
    ''' Long-lived agent used for registering products and for showing notifications from the More
    ''' Info button.
    ''' </summary>
    Private theAgent As FNCClient11Lib.USAgent


    ''' <summary>
    ''' Directory scanned for settings XML files, read from the registry when the form is
    ''' constructed.
    ''' </summary>
    Private LU_CONFIG_FILE_DIRECTORY As String = regRead("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\XMLConfigDirectory")
    Private currentCheckedProgram As String

    ''' <summary>
    ''' Defaults when no switch is given: effect 3 is MOVE_FORM and both times are 500.
    ''' </summary>
    Private iFadeInAnimationEffect As Integer = 3
    Private iFadeOutAnimationEffect As Integer = 3
    Private iFadeInAnimationTime As Integer = 500
    Private iFadeOutAnimationTime As Integer = 500
    ''' <summary>
    ''' Default fade-in direction 0 is north and default fade-out direction 4 is south.
    ''' </summary>
    Private iFadeInWindowAnimationDirection As Integer = 0
    Private iFadeOutWindowAnimationDirection As Integer = 4

    ''' <summary>
    ''' Switches parsed in fetchCommandLineParameters and read in fillApplicationList and init.
    ''' </summary>
    Private noInitialRequest As Boolean = False

    ''' <summary>
    ''' A manual start shows the progress window and keeps the form visible even with no
    ''' notifications, as long as the server was reachable.
    ''' </summary>
    Private startedManually As Boolean = False
    Private startedByApplication As Boolean = False

    ''' <summary>
    ''' Product data passed on the command line by a calling application, forwarded to modLuXML in
    ''' place of settings files.
    ''' </summary>
    Private strNameOfCallingApplication As String
    Private strGuidOfCallingApplication As String
    Private strVersionOfCallingApplication As String

    ''' <summary>
    ''' Full argument array, including the program path as its first element.
    ''' </summary>
    Private commandLineArgs() As String

    ''' <summary>
    ''' Log location text shared by several methods. Each method overwrites it, so an error handler
    ''' may log the location of an earlier method.
    ''' </summary>
    Private strLocation As String

    'Add license ,eula and contact file paths (LUCNFR00017101)--Begin

    Dim EulaGeneralData As New System.Collections.Generic.Dictionary(Of String, String)

    ' added license and ContactSED informations (LUCNFR00012823)
    Dim EulaSpecificData As New System.Collections.Generic.Dictionary(Of String, String)

    ''' <summary>
    ''' License details shown in the About box, read from the registry by InitEulaLicenseData.
    ''' </summary>
    Dim LicenseUser As String
    Dim LicenseCompany As String
    Dim LicensePartNumber As String
    'Add license ,eula and contact file paths (LUCNFR00017101)--End

    Private StartProgressBar As System.Threading.Thread

    
    Public ReadOnly Property AssemblyCopyright() As String
        Get
            On Error GoTo Error_Handler

            Dim attributes() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes( _
                GetType(System.Reflection.AssemblyCopyrightAttribute), False)
            If attributes.Length = 0 Then
                Return ""
            End If
            Return DirectCast(attributes(0), System.Reflection.AssemblyCopyrightAttribute).Copyright

Error_Handler:
            modLuLog.debug(" ---- ERROR ---- " + Err.Description, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

        End Get
    End Property

    ''' <summary>
    ''' Product name from the assembly attribute, with the same empty and failure results as
    ''' AssemblyCopyright.
    ''' </summary>
    Public ReadOnly Property AssemblyProduct() As String
        Get
            On Error GoTo Error_Handler

            Dim attributes() As Object = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes( _
                GetType(System.Reflection.AssemblyProductAttribute), False)
            If attributes.Length = 0 Then
                Return ""
            End If
            Return DirectCast(attributes(0), System.Reflection.AssemblyProductAttribute).Product

Error_Handler:
            modLuLog.debug(" ---- ERROR ---- " + Err.Description, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

        End Get
    End Property


    ''' <summary>
    ''' Assembly version in dotted four-part form, such as 1.0.0.0.
    ''' </summary>
    Public ReadOnly Property AssemblyVersion() As String
        Get
            On Error GoTo Error_Handler

            Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString

Error_Handler:
            modLuLog.debug(" ---- ERROR ---- " + Err.Description, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

        End Get

    End Property

    ''' <summary>
    ''' init runs the whole query synchronously before the timer starts, so language polling only
    ''' begins once the form is set up or exiting.
    ''' </summary>
    Private Sub frmLuClient_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Call init()
        ' The timer drives Timer1_Tick, which re-applies the language if the registry setting
        ' changes while the window is open.
        Timer1.Enabled = True
        Timer1.Start()
    End Sub

    ''' <summary>
    ''' Runs the startup sequence: texts, logging, switches, product queries, list box, then either
    ''' showing the form or exiting. Any error stops the sequence and closes the progress window.
    ''' </summary>
    Private Sub init()

        On Error GoTo Error_Handler

        translateUI()

        modLuLog.init()

        debug("-------------------------------------------------------------", "")
        debug("LiveUpdate-Client started...", "")
        debug("Version : " + Application.ProductVersion, "")
        debug("-------------------------------------------------------------", "")

        debug("Workingdirectory : " + System.Threading.Thread.GetDomain.BaseDirectory, "")
        debug("-------------------------------------------------------------", "")

        ' Created before the queries because getNotificationInformation and btnMoreInfo_Click
        ' register products through this one agent.
        theAgent = New FNCClient11Lib.USAgent

        ' Switches must be parsed first, because startedManually, startedByApplication and
        ' noInitialRequest steer everything below.
        fetchCommandLineParameters()

        If startedManually = True Then
            ' The progress window runs on its own thread so it keeps animating while this thread
            ' waits on the queries.
            StartProgressThread()
        End If

        ' Join blocks until every product is queried, so the buffers are complete before the list
        ' box is filled.
        fillAppList.Start()
        fillAppList.Join()

        Dim msgv As String

        For Each msgv In messageBuffer
            lstboxMessages.Items.Add(msgv)
        Next

        ' The "no notifications" text is visible only when nothing was buffered, for example on a
        ' manual start where no product returned anything.
        txtNoNotificationFound.Visible = (messageBuffer.Count = 0)

        ' Stops the progress thread now that the queries are done. If it was never started, the
        ' call does nothing.
        Call AbortProgesswindowThread()

        ' The FNC host is appended to the title only when a non-default server URL is configured.
        Dim title As String = getFncHostForTitle()

        If title.Length > 0 Then
            Me.Text += "    (FNC: " + title + ")"
        End If

        ' The form is shown when there is something to list, or when a manual start reached the
        ' server, so the user sees the empty result. An automatic start with no results, or a
        ' manual start that lost the connection, exits instead.
        If lstboxMessages.Items.Count > 0 Or (startedManually = True And Not bClientIsNotConnectedToTheServer = True) Then

            animateForm(Me, formAnimationKind.FADE_IN, iFadeInAnimationEffect, iFadeInWindowAnimationDirection, iFadeInAnimationTime)

        Else

            ' Shrinking to zero size keeps the form from appearing while the application shuts
            ' down.
            Me.Width = 0
            Me.Height = 0

            ' Application.Exit returns to this method, so the EULA and license data below are
            ' still read on the exit path.
            Application.Exit()

        End If

        'Add license ,eula and contact file paths (LUCNFR00017101)--Begin
        InitEulaLicenseData()
        'Add license ,eula and contact file paths (LUCNFR00017101)--End
        Exit Sub

' On error the progress window is closed so it does not stay on screen.
Error_Handler:

        debug(" ---- ERROR ---- " + Err.Description, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))
        Call AbortProgesswindowThread()

    End Sub

    'Add license ,eula and contact file paths (LUCNFR00017101)--Begin
    Private Sub InitEulaLicenseData()
        ' Reads the EULA folder and license owner details from the License and Install subkeys. It
        ' fills the About box dictionaries once, since adding a key twice to a Dictionary throws.
        On Error GoTo Error_Handler
        Dim EulaPath As String
        Dim User_firstname As String
        Dim User_lastname As String

        ' Opened read-only. If the key is missing, mykey is Nothing and the next line fails into
        ' the handler.
        Dim mykey As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey(LU_SOFTWARE_REGISTRY_PATH, False)

        Dim liveUpdateSubKeyKey As RegistryKey = mykey.OpenSubKey("License", False)
        ' Values missing from the registry take the defaults given to GetValue.
        LicensePartNumber = liveUpdateSubKeyKey.GetValue("PartNumber", False)
        EulaPath = liveUpdateSubKeyKey.GetValue("EulaPath", " ")

        ' Keys are language names shown in the About box, and values are HTML files under
        ' EulaPath\Language. For example, a path of C:\Eula gives C:\Eula\\Language\EULA_eng.html
        ' for English.
        EulaGeneralData.Add("English", EulaPath + "\\Language\\EULA_eng.html")
        EulaGeneralData.Add("Français", EulaPath + "\\Language\\EULA_fre.html")
        EulaGeneralData.Add("Deutsch", EulaPath + "\\Language\\EULA_ger.html")
        EulaGeneralData.Add("Italiano", EulaPath + "\\Language\\EULA_ita.html")
        EulaGeneralData.Add("Español", EulaPath + "\\Language\\EULA_spa.html")
        EulaGeneralData.Add(My.Resources.LiveUpdateClient.Chinois, EulaPath + "\\Language\\EULA_chi.html")

        ' Country-specific EULA pages, keyed by country name. The Chinese entries take their keys
        ' from localized resources.
        EulaSpecificData.Add("Australia", EulaPath + "\\Country\\au.html")
        EulaSpecificData.Add("Deutschland", EulaPath + "\\Country\\de.html")
        EulaSpecificData.Add(My.Resources.LiveUpdateClient.Chine, EulaPath + "\\Country\\cn.html")

        liveUpdateSubKeyKey.Close()


        ' added license and ContactSED informations (LUCNFR00012823)
        liveUpdateSubKeyKey = mykey.OpenSubKey("Install", False)
        ' Company and owner name come from the Install subkey. A missing first and last name gives
        ' a user string of spaces only.
        LicenseCompany = liveUpdateSubKeyKey.GetValue("Company", "Zallanex Electric")
        User_firstname = liveUpdateSubKeyKey.GetValue("OwnerFirstName", " ")
        User_lastname = liveUpdateSubKeyKey.GetValue("OwnerLastName", " ")
        ' First and last name are joined with one space, so "Ann" and "Lee" give "Ann Lee".
        LicenseUser = User_firstname + " " + User_lastname
        liveUpdateSubKeyKey.Close()
        mykey.Close()
        Exit Sub

' Closes the root key on failure. A subkey left open at that point is not closed here.
Error_Handler:
        debug(" ---- ERROR ---- " + Err.Description, strLocation)
        If mykey IsNot Nothing Then mykey.Close()
    End Sub
    'Add license ,eula and contact file paths (LUCNFR00017101)--End

    Private Sub fetchCommandLineParameters()

        ' Scans every argument for each known switch, so one argument can set more than one value
        ' and a later argument overrides an earlier one. A parse error jumps to the handler and
        ' skips all remaining arguments.
        On Error GoTo Error_Handler

        strLocation = modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name)

        ' The first element is the program path. It matches none of the switches unless it happens
        ' to contain one of the switch texts.
        commandLineArgs = System.Environment.GetCommandLineArgs()

        Dim cmdLine As String

        debug("-------------------------------------------------------------", "")
        debug("BEGIN CommandLineParameters", "")
        debug("-------------------------------------------------------------", "")

        For Each cmdLine In commandLineArgs

            ' Effect switches are found anywhere in the argument by IndexOf. The first matching
            ' effect name wins, and an unknown name keeps the previous value.
            If (cmdLine.IndexOf(LU_FADE_IN_ANIMATIONEFFECT) >= 0) Then

                If (cmdLine.IndexOf(LU_DIM_FORM) >= 0) Then
                    iFadeInAnimationEffect = 0
                ElseIf (cmdLine.IndexOf(LU_ROLL_FORM_SIDE) >= 0) Then
                    iFadeInAnimationEffect = 1
                ElseIf (cmdLine.IndexOf(LU_ROLL_FORM_MIDLLE) >= 0) Then
                    iFadeInAnimationEffect = 2
                ElseIf (cmdLine.IndexOf(LU_MOVE_FORM) >= 0) Then
                    iFadeInAnimationEffect = 3
                End If

                debug("fadeInAnimationEffect : " + iFadeInAnimationEffect.ToString, strLocation)

            End If


            If (cmdLine.IndexOf(LU_FADE_OUT_ANIMATIONEFFECT) >= 0) Then

                If (cmdLine.IndexOf(LU_DIM_FORM) >= 0) Then
                    iFadeOutAnimationEffect = 0
                ElseIf (cmdLine.IndexOf(LU_ROLL_FORM_SIDE) >= 0) Then
                    iFadeOutAnimationEffect = 1
                ElseIf (cmdLine.IndexOf(LU_ROLL_FORM_MIDLLE) >= 0) Then
                    iFadeOutAnimationEffect = 2
                ElseIf (cmdLine.IndexOf(LU_MOVE_FORM) >= 0) Then
                    iFadeOutAnimationEffect = 3
                End If

                debug("fadeOutAnimationEffect : " + iFadeOutAnimationEffect.ToString, strLocation)

            End If

            ' The number starts right after the prefix length, so the prefix must open the
            ' argument. "fadeInAnimationTime=750" gives Substring(20) = "750", and text that is
            ' not a number fails Integer.Parse and ends the parsing.
            If (cmdLine.IndexOf(LU_FADE_IN_ANIMATIONTIME) >= 0) Then
                iFadeInAnimationTime = Integer.Parse(cmdLine.Substring(LU_FADE_IN_ANIMATIONTIME.Length))
                debug("fadeInAnimationTime : " + iFadeInAnimationTime.ToString, strLocation)
            End If

            If (cmdLine.IndexOf(LU_FADE_OUT_ANIMATIONTIME) >= 0) Then
                iFadeOutAnimationTime = Integer.Parse(cmdLine.Substring(LU_FADE_OUT_ANIMATIONTIME.Length))
                debug("fadeOutAnimationTime : " + iFadeOutAnimationTime.ToString, strLocation)
            End If

            ' The direction is taken from the argument ending. "…Direction=SW" gives 5, and an
            ' ending not listed keeps the previous value.
            If (cmdLine.IndexOf(LU_FADE_IN_ANIMATIONDIRECTION) >= 0) Then

                If (cmdLine.EndsWith("=" + LU_NORTH)) Then
                    iFadeInWindowAnimationDirection = 0
                ElseIf (cmdLine.EndsWith("=" + LU_NORTH_EAST)) Then
                    iFadeInWindowAnimationDirection = 1
                ElseIf (cmdLine.EndsWith("=" + LU_EAST)) Then
                    iFadeInWindowAnimationDirection = 2
                ElseIf (cmdLine.EndsWith("=" + LU_SOUTH_EAST)) Then
                    iFadeInWindowAnimationDirection = 3
                ElseIf (cmdLine.EndsWith("=" + LU_SOUTH)) Then
                    iFadeInWindowAnimationDirection = 4
                ElseIf (cmdLine.EndsWith("=" + LU_SOUTH_WEST)) Then
                    iFadeInWindowAnimationDirection = 5
                ElseIf (cmdLine.EndsWith("=" + LU_WEST)) Then
                    iFadeInWindowAnimationDirection = 6
                ElseIf (cmdLine.EndsWith("=" + LU_NORTH_WEST)) Then
                    iFadeInWindowAnimationDirection = 7
                End If

                debug("fadeInWindowAnimationDirection : " + iFadeInWindowAnimationDirection.ToString, strLocation)

            End If

            If (cmdLine.IndexOf(LU_FADE_OUT_ANIMATIONNDIRECTION) >= 0) Then

                If (cmdLine.EndsWith("=" + LU_NORTH)) Then
                    iFadeOutWindowAnimationDirection = 0
                ElseIf (cmdLine.EndsWith("=" + LU_NORTH_EAST)) Then
                    iFadeOutWindowAnimationDirection = 1
                ElseIf (cmdLine.EndsWith("=" + LU_EAST)) Then
                    iFadeOutWindowAnimationDirection = 2
                ElseIf (cmdLine.EndsWith("=" + LU_SOUTH_EAST)) Then
                    iFadeOutWindowAnimationDirection = 3
                ElseIf (cmdLine.EndsWith("=" + LU_SOUTH)) Then
                    iFadeOutWindowAnimationDirection = 4
                ElseIf (cmdLine.EndsWith("=" + LU_SOUTH_WEST)) Then
                    iFadeOutWindowAnimationDirection = 5
                ElseIf (cmdLine.EndsWith("=" + LU_WEST)) Then
                    iFadeOutWindowAnimationDirection = 6
                ElseIf (cmdLine.EndsWith("=" + LU_NORTH_WEST)) Then
                    iFadeOutWindowAnimationDirection = 7
                End If

                debug("fadeOutWindowAnimationDirection : " + iFadeOutWindowAnimationDirection.ToString, strLocation)

            End If

            ' Bare switches must match the whole argument exactly, including letter case.
            If (cmdLine.Equals(LU_NO_INITIAL_REQUEST)) Then

                noInitialRequest = True

                debug("noInitialRequest : " + noInitialRequest.ToString, strLocation)

            End If

            ' Either spelling turns on the manual-start behaviour.
            If (cmdLine.Equals(LU_STARTED_MANUALY) Or cmdLine.Equals(LU_STARTED_MANUALLY)) Then

                startedManually = True

                debug("startedManually : " + startedManually.ToString, strLocation)

            End If

            If (cmdLine.Equals(LU_STARTED_BY_APPLICATION)) Then

                startedByApplication = True

                debug("startedByApplication : " + startedByApplication.ToString, strLocation)

            End If

            ' Because startedByApplication is checked per argument, "startedByApplication" must
            ' come before the product arguments. Earlier product arguments are ignored.
            If (startedByApplication And cmdLine.IndexOf(LU_CMDLINE_GUID) >= 0) Then

                strGuidOfCallingApplication = cmdLine.Substring(LU_CMDLINE_GUID.Length + 1)

                debug("guid : " + strGuidOfCallingApplication, strLocation)

            End If

            If (startedByApplication And cmdLine.IndexOf(LU_CMDLINE_VERSION) >= 0) Then

                strVersionOfCallingApplication = cmdLine.Substring(LU_CMDLINE_VERSION.Length + 1)

                debug("version : " + strVersionOfCallingApplication, strLocation)

            End If

            If (startedByApplication And cmdLine.IndexOf(LU_CMDLINE_NAME) >= 0) Then

                strNameOfCallingApplication = cmdLine.Substring(LU_CMDLINE_NAME.Length + 1)

                debug("name : " + strNameOfCallingApplication, strLocation)

            End If

        Next

        debug("-------------------------------------------------------------", "")
        debug("END  CommandLineParameters", "")
        debug("-------------------------------------------------------------", "")

        Exit Sub

' A failure during parsing leaves the flags set so far in place and the rest at their defaults.
Error_Handler:

        debug(" ---- ERROR ---- " + Err.Description, strLocation)

    End Sub

    ''' <summary>
    ''' Runs on the fillAppList thread. It loads the product lists into modLuXML, queries each
    ''' product, and appends matching entries to the four buffers. It also updates
    ''' currentCheckedProgram, which the progress thread displays.
    ''' </summary>
    Public Sub fillApplicationList()

        On Error GoTo Error_Handler

        strLocation = modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name)

        Dim iIndex As Integer = 0
        Dim numOfActiveProducts As Integer
        Dim requestResult As Integer

        Dim codeUpgradeList As ArrayList

        ' The directory is scanned even when the product comes from the command line, though the
        ' list is then not used.
        codeUpgradeList = getAllXMLConfigFiles()

        ' A calling application supplies exactly one product through its arguments, and no
        ' settings file is read in that case.
        If startedByApplication = True Then

            ' read no config file, because the settings are passed by commandline args

            modLuXML.setInvokingProduct(strGuidOfCallingApplication, strVersionOfCallingApplication, strNameOfCallingApplication)

        Else

            'read configfile

            Dim xmlFileName As String

            ' Every settings file found is passed to modLuXML.XMLReader, which fills the shared
            ' name, code and version lists read below.
            For Each xmlFileName In codeUpgradeList
                ' Only XML files whose name contains "luSettings" are read as settings.
                If IO.Path.GetFileName(xmlFileName).IndexOf(LU_SETTINGS_FILENAME_PREFIX) >= 0 Then
                    'read settingsxml

                    modLuXML.XMLReader(xmlFileName)

                    debug("LiveUpdate Settings-File read: " + xmlFileName, strLocation)

                End If
            Next

        End If

        Dim appName As String
        Dim productName As String
        Dim uc As String
        Dim version As String
        Dim versionFromAppRegistry As String
        Dim interimMsg As String
        Dim detailInfo As String

        ' iIndex walks the parallel lists in modLuXML alongside appName, so all those lists must
        ' have the same length and order.
        For Each appName In modLuXML.getNameList

            ' productName is read by index from the same list as appName, so both hold the same
            ' text.
            productName = CType(modLuXML.getNameList().Item(iIndex), String)

            debug("loop " + iIndex.ToString + " checking product '" + productName + "'", strLocation)

            uc = CType(modLuXML.getPcList.Item(iIndex), String)

            Dim bGetFromRegistry As Boolean = False

            ' The configured version is first treated as a registry path. When tryRegRead finds
            ' it, the registry value is the version, and otherwise the configured text itself is
            ' used as the version.
            versionFromAppRegistry = tryRegRead(CType(modLuXML.getVersionList.Item(iIndex), String), bGetFromRegistry)

            If (bGetFromRegistry) Then
                debug("version: " + versionFromAppRegistry + " read via registry key: " + modLuXML.getVersionList.Item(iIndex), strLocation)
            Else
                versionFromAppRegistry = CType(modLuXML.getVersionList.Item(iIndex), String)
                debug("version: " + versionFromAppRegistry + " directly given in config file", strLocation)
            End If

            version = versionFromAppRegistry

            debug("upgradeCode: " + modLuXML.getPcList.Item(iIndex).ToString + " / version: " + version, strLocation)

            detailInfo = String.Empty
            interimMsg = String.Empty

            ' Text for the progress window, built from a localized format with two arguments. The
            ' third of five products passes "3" and "5", followed by its name and version.
            currentCheckedProgram = String.Format(LU_ONE_OF_SEVERAL, (iIndex + 1).ToString, modLuXML.getNameList().Count.ToString) + " " + productName + " - Version " + version

            ' With noInitialRequest set, no server is contacted, requestResult stays 0 and every
            ' product is listed below with empty tooltip text.
            If noInitialRequest = False Then

                ' requestResult carries two counts packed into one integer, and detailInfo
                ' collects notification content for the tooltip.
                requestResult = getNotificationInformation(uc, version, detailInfo)

                ' Only a manual start reports a lost connection. It closes the progress window,
                ' shows the server URL and stops checking further products.
                If startedManually = True And bClientIsNotConnectedToTheServer = True Then

                    Dim serverURL As String = getServerURL()

                    Call AbortProgesswindowThread()

                    MessageBox.Show(LU_NO_CONNECTION_TO_THE_SERVER + " (" + serverURL + ")", _
                                        " ---- ERROR ---- ", _
                                        MessageBoxButtons.OK, _
                                        MessageBoxIcon.Information)

                    Exit For

                End If

                ' The upper 16 bits hold the count of non-update notifications. A result of 131075
                ' gives (131075 And &HFFFF0000) >> 16 = 2.
                numOfActiveProducts = (requestResult And &HFFFF0000) >> 16

                ' The lower 16 bits hold the update count. 131075 And &HFFFF gives 3.
                Dim numOfImportantNotifies = requestResult And &HFFFF

                Dim updateString As String
                Dim info As String

                ' The count selects the singular or plural word, so 1 uses LU_UPDATE and 0 or 2 or
                ' more use LU_UPDATES.
                updateString = CType(IIf(numOfImportantNotifies = 1, LU_UPDATE, LU_UPDATES), String)

                info = CType(IIf(numOfActiveProducts = 1, LU_UPDATE__INFORMATION, LU_UPDATE__INFORMATIONS), String)

                ' With 3 updates and 2 information notices, the text is "3", the plural update
                ' word, the "and" piece, "2", then the plural information word. The spaces come
                ' from the pieces built in translateUI.
                If (numOfImportantNotifies > 0 And numOfActiveProducts > 0) Then
                    interimMsg = numOfImportantNotifies.ToString & updateString & LU_UPDATE__AND_ & numOfActiveProducts.ToString & info
                ElseIf (numOfImportantNotifies > 0) Then
                    interimMsg = numOfImportantNotifies.ToString & updateString
                ElseIf (numOfActiveProducts > 0) Then
                    interimMsg = numOfActiveProducts.ToString & info
                End If


            End If


            ' A product is listed when any counted notification exists or when querying is
            ' switched off. All four buffers get one entry each, keeping them aligned with the
            ' list box.
            If requestResult > 0 Or noInitialRequest = True Then

                messageBuffer.Add(appName + " - Version " + version)
                versionBuffer.Add(version)
                ucBuffer.Add(uc)
                toolTipList.Add(interimMsg + detailInfo)

            End If

            iIndex += 1
        Next appName

        debug("All requests done, method finished", strLocation)

        Exit Sub

' The handler logs the stack trace and source as well. Entries buffered before the failure are
' kept and still shown.
Error_Handler:

        debug(" ---- ERROR ---- " + Err.GetException.StackTrace + " / " + Err.Source + " / " + Err.Description, strLocation)

    End Sub

    ''' <summary>
    ''' Returns the full paths of all "*.xml" files in the configured directory.
    ''' </summary>
    Private Function getAllXMLConfigFiles() As ArrayList

        On Error GoTo Error_Handler

        '-------------------------------

        Dim configFiles As New ArrayList
        Dim fileName As String

        ' A missing directory or a registry value that could not be read makes GetFiles throw, and
        ' the handler then returns the empty list.
        For Each fileName In Directory.GetFiles(LU_CONFIG_FILE_DIRECTORY, LU_XML_FILE_PATTERN)

            configFiles.Add(fileName)

        Next

        Return configFiles

' configFiles was created before the scan, so callers always get a list, never Nothing.
Error_Handler:

        debug(" ---- ERROR ---- " + Err.Description, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

        Return configFiles

    End Function


    ''' <summary>
    ''' Stores the next time the client should contact the server: now plus the days chosen in
    ''' DaysUpDown.
    ''' </summary>
    Private Sub writeAriseTime()

        On Error GoTo Error_Handler

        strLocation = modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name)

        Dim ariseTime As DateTime = DateTime.Now
        ' Choosing 3 days at 10:00 on a Monday stores 10:00 on Thursday.
        Dim nextContactToTheServer As DateTime = ariseTime.AddDays(Convert.ToDouble(DaysUpDown.Value))

        ' The date is written as text in the current culture's format, under the
        ' ApplicationData\AriseTime key as a REG_SZ value.
        regWrite("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\AriseTime", "Value", nextContactToTheServer.ToString(), "REG_SZ")
        debug("next arisetime for the lu-client is " + nextContactToTheServer.ToString, strLocation)

        Exit Sub

Error_Handler:

        debug(" ---- ERROR ---- " + Err.Description, strLocation)

    End Sub

    ''' <summary>
    ''' Closing via this button also saves the next contact time, unlike Cancel.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click

        On Error GoTo Error_Handler

        Call closeNotificationWindow()

        Exit Sub

Error_Handler:

        debug(" ---- ERROR ---- " + Err.Description, strLocation)

    End Sub


    ''' <summary>
    ''' Used by Cancel: it fades out and exits without writing the next contact time, so the stored
    ''' time stays unchanged.
    ''' </summary>
    Private Sub cancelNotificationWindow()

        On Error GoTo Error_Handler

        strLocation = modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name)

        debug("LiveUpdate client will be closed...", strLocation)

        animateForm(Me, formAnimationKind.FADE_OUT, iFadeOutAnimationEffect, iFadeOutWindowAnimationDirection, iFadeOutAnimationTime)

        Application.Exit()

        Exit Sub

Error_Handler:

        debug(" ---- ERROR ---- " + Err.Description, strLocation)

    End Sub

    ''' <summary>
    ''' Used by Close: it writes the next contact time first, then fades out and exits.
    ''' </summary>
    Private Sub closeNotificationWindow()

        On Error GoTo Error_Handler

        strLocation = modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name)

        debug("LiveUpdate client will be closed...", strLocation)

        ' The time is written before the animation so it is saved even though Application.Exit
        ' follows.
        writeAriseTime()

        animateForm(Me, formAnimationKind.FADE_OUT, iFadeOutAnimationEffect, iFadeOutWindowAnimationDirection, iFadeOutAnimationTime)

        Application.Exit()

        Exit Sub

Error_Handler:

        debug(" ---- ERROR ---- " + Err.Description, strLocation)

    End Sub

    ''' <summary>
    ''' Registers the product, checks the connection and counts the product's notifications. It
    ''' returns (information count &lt;&lt; 16) Or update count, or 0 when not connected or on any
    ''' error.
    ''' </summary>
    Private Function getNotificationInformation(ByVal uc As String, ByVal version As String, ByRef detailInfo As String) As Integer

        On Error GoTo Error_Handler

        ' A second agent instance handles the server URL, connection check and notification fetch,
        ' while theAgent handles registration.
        Dim agent As New FNCClient11Lib.USAgent

        Dim numOfimportantNotifies As Integer
        Dim numOfActiveProducts As Integer

        Dim errNumber_REL As Integer

        Dim errDescription As String
        Dim errNumber As Integer

        Dim exceptionText As String

        Dim nc As FNCClient11Lib.NotificationCollection

        Dim Notif As FNCClient11Lib.Notification

        ' Each call reads the server URL again, so a registry change takes effect for the next
        ' product.
        Dim serverURL As Object = getServerURL()

        Dim strNotPublic As String = 0

        debug("register product / uc = " + uc + " / version = " + version, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

        ' Registration uses US English as the language code, whatever the UI culture.
        theAgent.Register(uc, version, FNCClient11Lib.LanguageCode.LANGUAGE_CODE_EN_US, serverURL, "Default", True, "")

        debug("product registered / uc = " + uc + " / version = " + version, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

        debug("Agt.SetNotificationServerURL(uc, " + serverURL + ")", modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

        ' The server URL is set per product code.
        agent.SetNotificationServerURL(uc, serverURL)

        debug("NotificationServerURL set", modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))
        debug("before Agt.IsConnectedToNotificationServer(PC)", modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

        ' When not connected, the else branch sets bClientIsNotConnectedToTheServer, which
        ' fillApplicationList checks right after this call.
        If agent.IsConnectedToNotificationServer(uc) Then

            debug("after Agt.IsConnectedToNotificationServer(PC)", modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))
            debug("before NC = Agt.GetNotificationCollection(PC)", modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

            nc = agent.GetNotificationCollection(uc)

            debug("after NC = Agt.GetNotificationCollection(PC)", modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

            ' The collection is indexed from 1 to Count inclusive, and an empty collection skips
            ' the loop.
            For i As Integer = 1 To CType(nc.Count, Integer)

                debug("before Notif = NC.Item(index)", modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

                Notif = CType(nc.Item(i), FNCClient11Lib.Notification)

                debug("after Notif = NC.Item(index)", modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

                ' Only notifications whose property 28 reads "0" are counted. All others are
                ' logged as hidden and do not affect the result or the tooltip.
                strNotPublic = Notif.GetProperty(28)

                If (strNotPublic.ToString() = "0") Then

                    ' Updates raise the low-half count and everything else raises the high-half
                    ' count.
                    If (Notif.IsUpdate() = True) Then

                        numOfimportantNotifies += 1

                        debug("-----------------------------------------------", modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))
                        debug("-----------------------------------------------", modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))
                        debug("Update Nr." + numOfimportantNotifies.ToString, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))
                        debug("-----------------------------------------------", modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))
                        debug("ProductName: " + Notif.GetProperty(FNCClient11Lib.NotificationProperty.NOTIFICATION_PROPERTY_PRODUCT_NAME), modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))
                        debug("Product Version: " + Notif.GetProperty(FNCClient11Lib.NotificationProperty.NOTIFICATION_PROPERTY_PRODUCT_VERSION), modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))
                        debug("Description: " + Notif.GetProperty(FNCClient11Lib.NotificationProperty.NOTIFICATION_PROPERTY_TEXT), modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))
                        debug("Download URL: " + Notif.GetProperty(FNCClient11Lib.NotificationProperty.NOTIFICATION_PROPERTY_URL), modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))
                        debug("-----------------------------------------------", modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

                    Else

                        numOfActiveProducts += 1

                    End If

                    ' Each counted notification adds a new line plus its content text to the
                    ' tooltip text.
                    detailInfo += Environment.NewLine + Notif.GetProperty(FNCClient11Lib.NotificationProperty.NOTIFICATION_PROPERTY_CONTENT)

                Else

                    debug("-----------------------------------------------", modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))
                    debug("            Hidden Notification                ", modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))
                    debug("-----------------------------------------------", modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))
                    debug("ProductName: " + Notif.GetProperty(FNCClient11Lib.NotificationProperty.NOTIFICATION_PROPERTY_PRODUCT_NAME), modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))
                    debug("Product Version: " + Notif.GetProperty(FNCClient11Lib.NotificationProperty.NOTIFICATION_PROPERTY_PRODUCT_VERSION), modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))
                    debug("-----------------------------------------------", modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

                End If

            Next i

        Else

            ' Returns 0 right away, so a lost connection leaves no entry for this product unless
            ' noInitialRequest is set.
            debug("Client is not connected to the server (" + serverURL + ")", modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

            getNotificationInformation = 0
            ' The flag is checked by fillApplicationList and by init to decide whether to report
            ' the error and whether to show the form.
            bClientIsNotConnectedToTheServer = True

            Exit Function

        End If

        ' Shift binds tighter than Or, so 2 information notices and 3 updates give (2 << 16) Or 3
        ' = 131075.
        getNotificationInformation = numOfActiveProducts << 16 Or numOfimportantNotifies

        debug("getUpdateAndInfoCount=" + (numOfActiveProducts + numOfimportantNotifies).ToString, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

        Exit Function

' Any error returns 0, so the product is treated as having nothing to show.
Error_Handler:

        getNotificationInformation = 0

        errNumber = Err.Number
        errDescription = Err.Description

        Dim strLocation As Object = modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name)

        exceptionText = String.Format(" ---- ERROR ---- Exception in getNotificationInformation, description='" + errDescription + "', errNumber = {0} = 0x{0:x}", errNumber)
        debug(exceptionText, strLocation)

        ' The error number is reduced by a fixed base to a small relative number, which is logged
        ' with a matching explanation.
        errNumber_REL = errNumber - &H80040000

        ' Three relative numbers have explanations of their own, and every other number gets a
        ' general hint in the log.
        Select Case errNumber_REL
            Case 13001
                exceptionText = "product not registered at FNC server"
            Case 13003
                exceptionText = "version not registered at FNC server"
            Case 13033
                exceptionText = "FNC server digitally signed its response with an untrusted certificate"
            Case Else
                exceptionText = "please check FNC documentation for this error number"
        End Select

        debug("relative error number is " + errNumber_REL.ToString + " -> " + exceptionText, strLocation)

    End Function

    ''' <summary>
    ''' True when the message type text contains "update" in any letter case. "SoftwareUpdate"
    ''' matches, "Info" does not.
    ''' </summary>
    Private Function isUpdateMessage(ByVal msg As FNCClient11Lib.Message) As Boolean

        On Error GoTo Error_Handler

        Dim msgType As Object = msg.Type

        ' If reading the type fails, the handler returns False, the default Boolean.
        Return (msgType.ToString.ToLower.IndexOf(LU_UPDATE_MESSGAE) >= 0)

Error_Handler:

        debug(" ---- ERROR ---- " + Err.Description, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

    End Function

    ''' <summary>
    ''' Enables More Info only while an item is selected and shows that item's tooltip text from
    ''' toolTipList.
    ''' </summary>
    Private Sub lstboxMessages_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstboxMessages.SelectedIndexChanged

        On Error GoTo Error_Handler

        btnMoreInfo.Enabled = (lstboxMessages.SelectedIndex >= 0)
        ' The list box index is used directly in toolTipList, relying on the buffers staying
        ' aligned with the items. When the selection is cleared the index is -1, Item throws and
        ' the handler only logs.
        ListBoxToolTip.SetToolTip(lstboxMessages, CType(toolTipList.Item(lstboxMessages.SelectedIndex), String))

        Exit Sub

Error_Handler:

        debug(" ---- ERROR ---- " + Err.Description, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

    End Sub

    ''' <summary>
    ''' A double click acts the same as pressing More Info for the selected item.
    ''' </summary>
    Private Sub lstboxMessages_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstboxMessages.DoubleClick

        On Error GoTo Error_Handler

        btnMoreInfo.PerformClick()

        Exit Sub

Error_Handler:

        debug(" ---- ERROR ---- " + Err.Description, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

    End Sub

    ''' <summary>
    ''' Registers the selected product again with theAgent and lets the agent show that product's
    ''' notifications in its own UI.
    ''' </summary>
    Private Sub btnMoreInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoreInfo.Click

        On Error GoTo Error_Handler

        Dim defaultCursor As Cursor = Cursor.Current

        ' Code and version come from the buffers at the list index. With no selection the index is
        ' -1, Item throws, and the handler restores the cursor.
        Dim uc As String = CType(ucBuffer.Item(lstboxMessages.SelectedIndex), String)
        Dim version As String = CType(versionBuffer.Item(lstboxMessages.SelectedIndex), String)

        Dim serverURL As Object = getServerURL()

        ' The wait cursor covers registration, the connection check and the two-second pause
        ' below.
        Cursor.Current = Cursors.WaitCursor

        debug("re-registering product / uc = " + uc + " / version = " + version, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

        theAgent.Register(uc, version, FNCClient11Lib.LanguageCode.LANGUAGE_CODE_EN_US, serverURL, "Default", True, "")

        debug("re-setting serverURL to " + serverURL, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

        theAgent.SetNotificationServerURL(uc, serverURL)

        If theAgent.IsConnectedToNotificationServer(uc) Then

            debug("calling ShowNotifications / uc = " + uc + " / version = " + version, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

            theAgent.ShowNotifications(uc, FNCClient11Lib.ApplicationContext.APP_CONTEXT_AGENT)

            debug("returned from ShowNotifications, now waiting 2s to let Agent start", modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

            ' The pause holds this UI thread for two seconds after ShowNotifications returns, as
            ' the log line before it states.
            System.Threading.Thread.Sleep(2000)

        End If

        ' The cursor saved at the start is restored on both the normal path and the error path.
        Cursor.Current = defaultCursor

        Exit Sub

Error_Handler:

        debug(" ---- ERROR ---- " + Err.Description, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))
        Cursor.Current = defaultCursor

    End Sub

    ''' <summary>
    ''' Returns the product code at the given position in ucBuffer by walking its enumerator. An
    ''' index past the end, or a negative one, returns an empty string.
    ''' </summary>
    Private Function getUC(ByVal index As Integer) As String

        On Error GoTo Error_Handler

        Dim counter As Integer = 0
        Dim it As IEnumerator = ucBuffer.GetEnumerator

        Dim ucBack As String = ""

        ' Counts positions from 0, so index 2 returns the third code.
        While it.MoveNext()

            If counter = index Then

                Return CType(it.Current, String)

            End If

            counter += 1

        End While

        ' Reached only when the index was not found.
        Return ucBack

Error_Handler:

        debug(" ---- ERROR ---- " + Err.Description, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

    End Function

    ''' <summary>
    ''' Starts the settings program from the luSettings folder under the application directory read
    ''' from the registry.
    ''' </summary>
    Private Sub btnSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSettings.Click

        Try
            ' Any failure to read the directory or start the program is ignored, so the button
            ' then does nothing.
            System.Diagnostics.Process.Start(IO.Path.Combine(regRead("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationDirectory"), "luSettings", "LiveUpdateSettings.exe"))

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns the first running process with the given name, or Nothing when none runs. The name
    ''' is given without the ".exe" ending.
    ''' </summary>
    Private Function getProcessHandle(ByVal strProcessName As String) As System.Diagnostics.Process

        On Error GoTo Error_Handler

        Dim CurrentProcess As System.Diagnostics.Process
        Dim processes() As System.Diagnostics.Process

        processes = System.Diagnostics.Process.GetProcessesByName(strProcessName)

        ' Only the first match is returned when several processes share the name.
        For Each CurrentProcess In processes
            Return CurrentProcess
        Next

        getProcessHandle = Nothing
        debug(" ---- Information ---- No running process with name '" + strProcessName + "' found", modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

        Exit Function

Error_Handler:

        debug(" ---- ERROR ---- " + Err.Description, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

    End Function


    ' opens the help file in the current application language
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click

        ' The help file name carries the language code, so "de" opens SESWUpdt_de.chm in the
        ' luSettings folder.
        On Error GoTo Error_Handler

        Dim strUiLanguage As Object = getApplicationLanguage()

        ' The application directory is joined without a separator check, so its registry value
        ' must fit the "\luSettings\" text that follows.
        openWithAssignedApp(regRead("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationDirectory") + "\luSettings\" + "SESWUpdt_" + strUiLanguage + ".chm")

        Exit Sub

Error_Handler:

        debug(" ---- ERROR ---- " + Err.Description, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

    End Sub

    ' starts a PDF-File, an URL, etc. with its associated program
    Private Sub openWithAssignedApp(ByVal strFile As String)

        ' Process.Start opens the file with the program registered for its type, and failures are
        ' shown in a message box under the localized error title.
        Try
            System.Diagnostics.Process.Start(strFile)
        Catch ex As Exception
            MessageBox.Show(ex.Message, LU_ERROR_MSG)
        End Try

    End Sub

    ''' <summary>
    ''' Loads every visible text and the message pieces from resources for the current UI culture.
    ''' It runs at startup and again after each language change.
    ''' </summary>
    Private Sub translateUI()
        On Error GoTo Error_Handler

        btnMoreInfo.Text = My.Resources.LiveUpdateClient.strButtonMoreInfo

        txtRememberMe.Text = My.Resources.LiveUpdateClient.strButtonRememberMe
        lblDays.Text = String.Format(My.Resources.LiveUpdateClient.strLabelDays, DaysUpDown.Value)

        btnAbout.Text = My.Resources.LiveUpdateClient.strButtonAbout
        btnHelp.Text = My.Resources.LiveUpdateClient.strButtonHelp
        btnSettings.Text = My.Resources.LiveUpdateClient.strButtonSettings
        btnClose.Text = My.Resources.LiveUpdateClient.strButtonClose
        btnCancel.Text = My.Resources.LiveUpdateClient.strCancel
        txtNoNotificationFound.Text = My.Resources.LiveUpdateClient.strNoNotificationsFound

        ' Leading spaces keep each word apart from the number before it, and the "and" piece is
        ' padded on both sides, giving for example "3 updates and 2 informations".
        LU_UPDATE = " " & My.Resources.LiveUpdateClient.strUpdate
        LU_UPDATES = " " & My.Resources.LiveUpdateClient.strUpdates
        LU_UPDATE__AND_ = " " & My.Resources.LiveUpdateClient.strAnd & " "
        LU_UPDATE__INFORMATION = " " & My.Resources.LiveUpdateClient.strInformation
        LU_UPDATE__INFORMATIONS = " " & My.Resources.LiveUpdateClient.strInformations
        LU_ERROR_MSG = My.Resources.LiveUpdateClient.strError
        LU_NO_CONNECTION_TO_THE_SERVER = My.Resources.LiveUpdateClient.strNoServerConnection
        LU_SERACHING_FOR_NOTIFICATIONS = My.Resources.LiveUpdateClient.strSearchingForNotifications
        LU_ONE_OF_SEVERAL = My.Resources.LiveUpdateClient.strOneOfSeveral

        Exit Sub

Error_Handler:

        debug(" ---- ERROR ---- " + Err.Description, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

    End Sub

    ''' <summary>
    ''' Returns the configured ServerURL from the registry, or the default when that value is empty
    ''' or missing. Any failure also gives the default.
    ''' </summary>
    Private Function getServerURL() As String

        On Error GoTo Error_Handler

        ' Static keeps this flag across calls, so the "not found" message is logged only once per
        ' run.
        Static hasBeenLogged As Object = False
        Dim isFoundInRegistry As Boolean

        Dim serverUrlFromRegistry As String = tryRegRead("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ServerURL", isFoundInRegistry)
        ' An empty registry value counts as unset and selects the default.
        Dim serverURL As String = CType(IIf(serverUrlFromRegistry.Length > 0, serverUrlFromRegistry, LU_STANDARD_SERVER_URL), String)

        ' Only the missing-key case is logged, not a key that exists but is empty.
        If isFoundInRegistry = False And hasBeenLogged = False Then
            debug("registry key ServerURL not found, using default " + serverURL, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))
            hasBeenLogged = True
        End If

        Return serverURL
' Reached only on an error, because the normal path returns above.
Error_Handler:

        serverURL = LU_STANDARD_SERVER_URL
        debug(" ---- ERROR ---- " + Err.Description, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

        Return serverURL

    End Function

    ''' <summary>
    ''' Returns the host of a custom server URL for window titles. It is empty when no URL is
    ''' configured, when it equals the default, or when it is not a valid URI.
    ''' </summary>
    Private Function getFncHostForTitle() As String
        On Error GoTo Error_Handler

        ' The result is set to empty first, so a failed Uri parse that jumps to the handler still
        ' returns "".
        getFncHostForTitle = ""

        Dim is_found_in_registry As Boolean
        Dim serverUrlFromRegistry As String = tryRegRead("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ServerURL", is_found_in_registry)
        If serverUrlFromRegistry.Length > 0 And serverUrlFromRegistry <> LU_STANDARD_SERVER_URL Then
            Dim uri As New System.Uri(serverUrlFromRegistry)
            getFncHostForTitle = uri.Host
        End If

' The handler only ends the function, so errors are not logged here.
Error_Handler:
    End Function


    ''' <summary>
    ''' Keeps the days label grammatical: the singular text for 1, and otherwise the plural format
    ''' with the number filled in.
    ''' </summary>
    Private Sub DaysUpDown_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DaysUpDown.ValueChanged

        On Error GoTo Error_Handler

        ' Value 1 uses a fixed singular label, and any other value is formatted, so 5 gives the
        ' plural text with 5.
        If DaysUpDown.Value = 1 Then
            lblDays.Text = My.Resources.LiveUpdateClient.strLabelDay
        Else
            lblDays.Text = String.Format(My.Resources.LiveUpdateClient.strLabelDays, DaysUpDown.Value)
        End If

        Exit Sub

Error_Handler:

        debug(" ---- ERROR ---- " + Err.Description, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

    End Sub

    ''' <summary>
    ''' Polls the stored language on each tick. If it differs, it switches the UI culture with the
    ''' same mapping as setUICulture and reloads all texts.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error GoTo Error_Handler

        Dim strNewApplicationLanguage As Object

        ' The value is re-read from the registry on every tick.
        strNewApplicationLanguage = modLuRegAccess.getApplicationLanguage()

        ' The comparison is exact, so a change only in letter case still counts as a change and
        ' reloads the texts.
        If strApplicationLanguage.Equals(strNewApplicationLanguage) Then

            Exit Sub

        Else

            strApplicationLanguage = strNewApplicationLanguage

            If strApplicationLanguage.ToLower.Equals("de") Then
                My.Application.ChangeUICulture("de")

            ElseIf strApplicationLanguage.ToLower.Equals("fr") Then
                My.Application.ChangeUICulture("fr")

            ElseIf strApplicationLanguage.ToLower.Equals("it") Then
                My.Application.ChangeUICulture("it")

            ElseIf strApplicationLanguage.ToLower.Equals("es") Then
                My.Application.ChangeUICulture("es")

            ElseIf strApplicationLanguage.ToLower.Equals("pt") Then
                My.Application.ChangeUICulture("pt")

                ' Added Japanese language (LUCNFR00012823) - Begin
            ElseIf strApplicationLanguage.ToLower.Equals("ja") Then
                My.Application.ChangeUICulture("ja")
                ' Added Japanese language (LUCNFR00012823) - End

                'Added Chinese Language (LUCNFR00014310) - Begin
            ElseIf strApplicationLanguage.ToLower.Equals("zh") Then
                ' As in setUICulture, "zh" maps to "zh-CHS", and codes not listed fall back to
                ' English.
                My.Application.ChangeUICulture("zh-CHS")
                'Added Chinese Language (LUCNFR00014310) - End

            Else
                My.Application.ChangeUICulture("en")

            End If

        End If

        ' Reached only after a change, because the unchanged case exits above.
        Call translateUI()

        Exit Sub

Error_Handler:

        debug(" ---- ERROR ---- " + Err.Description, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

    End Sub
    ''' <summary>
    ''' Opens the About box with assembly details, the logo and the license and EULA data collected
    ''' by InitEulaLicenseData.
    ''' </summary>
    Private Sub btnAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbout.Click
        On Error GoTo Error_Handler

        ' The logo file name is appended straight to the application directory value, and a
        ' missing image makes Image.FromFile fail into the handler.
        Dim LicenseImagePath As String = regRead("HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationDirectory") + "luLogo128.png"

        ' added license and ContactSED informations (LUCNFR00012823) - Begin
        Using dlg As New ZallanexStyleCET.AboutBox()
            ' Dictionaries and license strings are passed as they are. If InitEulaLicenseData
            ' failed partway, they may be empty or Nothing.
            dlg.InitData(Me.AssemblyProduct, AssemblyVersion, Image.FromFile(LicenseImagePath), AssemblyCopyright, String.Empty, Nothing, Nothing, Nothing, LicenseUser, LicenseCompany, Nothing, LicensePartNumber, Nothing, Nothing, Nothing, EulaGeneralData, EulaSpecificData, ZallanexStyleCET.ButtonStatus.CLOSE_AND_EULA)
            dlg.ShowDialog()
        End Using
        ' added license and ContactSED informations (LUCNFR00012823) - End


        Exit Sub

Error_Handler:

        debug(" ---- ERROR ---- " + Err.Description, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

    End Sub

    ''' <summary>
    ''' Leaves without saving the next contact time, see cancelNotificationWindow.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        On Error GoTo Error_Handler


        Call cancelNotificationWindow()

        Exit Sub

Error_Handler:

        debug(" ---- ERROR ---- " + Err.Description, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

    End Sub


    ''' <summary>
    ''' Runs on the progress thread started by StartProgressThread. It shows the progress form and
    ''' cycles its bar while mirroring currentCheckedProgram, which the query thread updates.
    ''' </summary>
    Public Sub ShowProgressWindow()

        On Error GoTo Error_Handler


        ' frmLuProgress is the default form instance, shown and updated from this worker thread.
        frmLuProgress.Show()

        frmLuProgress.Text = LU_SERACHING_FOR_NOTIFICATIONS
        Dim title As String = getFncHostForTitle()

        If title.Length > 0 Then
            frmLuProgress.Text += "  (FNC: " + title + ")"
        End If

        frmLuProgress.labCurrentCheckedProgram.Text = currentCheckedProgram

        Application.DoEvents()

        Dim counter As Integer

        ' The outer loop has no exit. The window keeps running until AbortProgesswindowThread
        ' aborts this thread.
        Do While True

            counter = 1
            Do While counter <= 100

                ' When the query thread moves on to another product, the label is updated and the
                ' bar restarts from 1.
                If frmLuProgress.labCurrentCheckedProgram.Text <> currentCheckedProgram Then

                    frmLuProgress.labCurrentCheckedProgram.Text = currentCheckedProgram
                    Application.DoEvents()
                    counter = 1

                End If

                ' Each step waits 100, so one pass from 1 to 100 takes about ten seconds before
                ' the counter starts over.
                Thread.Sleep(100)
                frmLuProgress.ProgressBar1.Value = counter
                frmLuProgress.Show()
                counter += 1
            Loop

        Loop

        Exit Sub

Error_Handler:

        debug(" ---- ERROR ---- " + Err.Description, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

    End Sub

    ''' <summary>
    ''' Creates a new thread for ShowProgressWindow each time, storing it in StartProgressBar so it
    ''' can be aborted later.
    ''' </summary>
    Public Sub StartProgressThread()

        On Error GoTo Error_Handler

        StartProgressBar = New System.Threading.Thread(AddressOf ShowProgressWindow)
        StartProgressBar.Start()

        Exit Sub

Error_Handler:

        debug(" ---- ERROR ---- " + Err.Description, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name))

    End Sub
    ''' <summary>
    ''' Aborts the progress thread. When it was never started, StartProgressBar is Nothing and the
    ''' exception is caught, so callers can use this on any path.
    ''' </summary>
    Private Sub AbortProgesswindowThread()
        Try
            StartProgressBar.Abort()
        Catch ex As Exception

        End Try

    End Sub

End Class
