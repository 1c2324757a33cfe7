' Writes timestamped debug lines to LiveUpdateClient.log, but only when the LogApplication
' registry value parses as True. init must run first: it reads that flag and the logging directory
' through regRead and deletes any old log, so each debug run starts with an empty file. Every
' routine swallows its own errors, and a failing init leaves debug mode off.
Imports Microsoft.Win32
Module modLuLog
    Private Const LIVE_UPDATE_CLIENT_LOGFILE As String = "LiveUpdateClient.log"
    Dim strLoggingDirectory As String

    Public Const LU_ERROR As String = " ---- ERROR ---- "
    Private IS_DEBUG_MODE As Boolean = False

    Sub init()
        On Error GoTo ErrorHandler
        Dim strLogApplication As String = regRead(LOG_APPLICATION_REGISTRY_KEY)
        ' IIf and And evaluate every operand, so an empty value still reaches Boolean.Parse; that
        ' call throws, and the handler leaves debug mode off.
        IS_DEBUG_MODE = IIf(strLogApplication.Length() > 0 And Boolean.Parse(strLogApplication), True, False)
        ' regRead returns an empty string when it fails, so a missing key selects the application
        ' domain's base directory. A configured path gets a backslash appended before the file
        ' name.
        strLoggingDirectory = IIf(regRead(LOGGING_DIR_REGISTRY_KEY).Length > 0, regRead(LOGGING_DIR_REGISTRY_KEY) + "\", Threading.Thread.GetDomain().BaseDirectory)
        If (IS_DEBUG_MODE AndAlso _
            My.Computer.FileSystem.FileExists(strLoggingDirectory + LIVE_UPDATE_CLIENT_LOGFILE)) Then
            My.Computer.FileSystem.DeleteFile(strLoggingDirectory + LIVE_UPDATE_CLIENT_LOGFILE)
        End If
        Exit Sub
ErrorHandler:
        IS_DEBUG_MODE = False
    End Sub
    ''' <summary>
    ''' Writes only in debug mode, and any write error is discarded.
    ''' </summary>
    Sub debug(ByVal debugMsg As String, ByVal method As String)
        On Error GoTo ErrorHandler
        If (IS_DEBUG_MODE) Then
            logFile(debugMsg, method)
        End If
        Exit Sub
ErrorHandler:
    End Sub
    Function isDebugMode() As Boolean
        isDebugMode = IS_DEBUG_MODE
    End Function

    ''' <summary>
    ''' With a method name, a line reads "timestamp &lt; method &gt;    message"; without one, it
    ''' reads "timestamp message". Each line is appended to the file.
    ''' </summary>
    Private Sub logFile(ByVal strEvent As String, ByVal strMethod As String)
        On Error GoTo ErrorHandler
        If (strMethod.Length() > 0) Then
            My.Computer.FileSystem.WriteAllText(strLoggingDirectory + _
                                                LIVE_UPDATE_CLIENT_LOGFILE, _
                                        DateTime.Now.ToString() + " < " + strMethod + " >    " + strEvent + vbCrLf, True)
        Else
            My.Computer.FileSystem.WriteAllText(strLoggingDirectory + _
                                                LIVE_UPDATE_CLIENT_LOGFILE, _
                                        DateTime.Now.ToString() + " " + strEvent + vbCrLf, True)
        End If

        Exit Sub
ErrorHandler:
    End Sub
    ''' <summary>
    ''' Joins the two names, for example modLuRegAccess::regRead.
    ''' </summary>
    Public Function getLocationString(ByVal strModule As String, ByVal strMethod As String) As String
        On Error GoTo ErrorHandler
        getLocationString = strModule + "::" + strMethod
        Exit Function
ErrorHandler:
    End Function

End Module
