''' <summary>
''' Writes timestamped debug lines to the client log file, but only when the registry's application
''' logging flag is true. init must run first. It reads that flag and the logging directory through
''' modLuRegAccess.regRead, which returns an empty string on failure. It then keeps both in module
''' state that debug and logFile use. Callers in other modules pass the result of getLocationString
''' as the method tag.
''' </summary>
Module modLuLog

#Region "attributes"

    Public Const LU_ERROR As String = " ---- ERROR ---- "

    Public LIVE_UPDATE_SCHEDULER_LOGFILE = "LiveUpdateScheduler.log"
    Public LIVE_UPDATE_CLIENT_LOGFILE = "LiveUpdateClient.log"

    Private strLoggingDirectory As String

    Private IS_DEBUG_MODE As Boolean = False

#End Region


#Region "interface function"

    ''' <summary>
    ''' Initializes the logging. reads the logging directory which should be used and 
    ''' stores it into a variable for later use.
    ''' </summary>
    Public Sub init()
        On Error GoTo ErrExit

        Dim strApplicationLogging As String = modLuRegAccess.regRead(LOG_APPLICATION_REGISTRY_KEY)
        ' A value that Boolean.Parse rejects, such as "yes", raises an error and jumps to ErrExit,
        ' leaving debug mode off and strLoggingDirectory unset.
        IS_DEBUG_MODE = CBool(IIf(strApplicationLogging.Length > 0 And Boolean.Parse(strApplicationLogging), True, False))

        strLoggingDirectory = modLuRegAccess.regRead(LOGGING_DIR_REGISTRY_KEY)

        ' An empty directory falls back to the application's base directory. A configured one gets
        ' a trailing backslash so the file name can be joined to it directly.
        If (strLoggingDirectory.Length = 0) Then
            strLoggingDirectory = Threading.Thread.GetDomain.BaseDirectory
        Else
            strLoggingDirectory = strLoggingDirectory & "\"
        End If

        Exit Sub
ErrExit:
        IS_DEBUG_MODE = False
    End Sub

    Public Sub debug(ByVal debugMsg As String, ByVal method As String)
        On Error GoTo ErrExit

        ' Any error while writing is swallowed, so logging never stops the caller.
        If (IS_DEBUG_MODE) Then
            logFile(debugMsg, method)
        End If

ErrExit:
    End Sub

    Public Function isDebugMode() As Boolean
        Return IS_DEBUG_MODE
    End Function

#End Region

#Region "private interface"

    Private Sub logFile(ByVal strEvent As String, ByVal strMethod As String)
        On Error GoTo ErrExit

        If (strMethod.Length > 0) Then
            ' Appends to the file rather than overwriting it. For example, method
            ' "modLuXML::XMLReader" yields a line "<time> < modLuXML::XMLReader >    <message>".
            My.Computer.FileSystem.WriteAllText(strLoggingDirectory + LIVE_UPDATE_CLIENT_LOGFILE, Date.Now.ToString + " < " + strMethod + " >    " _
                + strEvent + vbNewLine, True)
        Else
            My.Computer.FileSystem.WriteAllText(strLoggingDirectory + LIVE_UPDATE_CLIENT_LOGFILE, Date.Now.ToString + " " _
                + strEvent + vbNewLine, True)
        End If

ErrExit:
        ' cannot use debug (recursive calling)
    End Sub

    ''' <summary>
    ''' Returns the location for error message. used for debug
    ''' </summary>
    ''' <param name="strModule">module name</param>
    ''' <param name="strMethod">method name</param>
    ''' <returns>string <code>Module::Method</code></returns>
    Public Function getLocationString(ByVal strModule As String, ByVal strMethod As String) As String
        On Error GoTo ErrExit

        ' For "modLuXML" and "XMLReader" this returns "modLuXML::XMLReader".
        Return strModule + "::" + strMethod
ErrExit:
    End Function

#End Region

End Module
