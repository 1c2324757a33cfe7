Imports System.Security.AccessControl.RegistryRights

Module modLuRegAccess

#Region "attributes"
    ''' <summary>
    ''' Both language methods put this value into the HKEY_USERS\.DEFAULT language path as one
    ''' subkey.
    ''' </summary>
    Private Const DETERMINANT = "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpDate\determinant"
    Public Const CONFIG_DIR_REGISTRY_KEY = "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\XMLConfigDirectory"
    Public Const DEVELOPMENTMODE_REGISTRY_KEY = "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\DevelopMode"
    Public Const DEBUG_REGISTRY_KEY = "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\DebugValue"
    Public Const APPLICATION_DIR_REGISTRY_KEY = "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationDirectory"
    Public Const LOGGING_DIR_REGISTRY_KEY = "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\LoggingDirectory"
    Public Const LOG_APPLICATION_REGISTRY_KEY = "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\LogApplication"
    Public Const LOG_SERVICE_REGISTRY_KEY = "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\LogService"
    Public Const REQUEST_FREQUENCE_REGISTRY_KEY = "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\RequestFrequence"
    Public Const ARISETIME_REGISTRY_KEY = "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\AriseTime"

    ''' <summary>
    ''' These are Windows locale IDs. They are stored as REG_DWORD and compared as decimal text when
    ''' read back.
    ''' </summary>
    Private Const ID_ENGLISH As Integer = 1033
    Private Const ID_GERMAN As Integer = 1031
    Private Const ID_FRENCH As Integer = 1036
    Private Const ID_ITALIEN As Integer = 1040
    Private Const ID_SPAIN As Integer = 1034
    Private Const ID_CHINESE As Integer = 2052

    Public Const ID_STR_ENGLISH As String = "EN"
    Public Const ID_STR_GERMAN As String = "DE"
    Public Const ID_STR_FRENCH As String = "FR"
    Public Const ID_STR_ITALIEN As String = "IT"
    Public Const ID_STR_SPAIN As String = "ES"
    Public Const ID_STR_CHINESE As String = "ZH"
#End Region

#Region "interface"

    ''' <summary>
    ''' Sets the application language for LiveUpdate <code>ID_STR_ENGLISH</code> (Englisch), <code>ID_STR_GERMAN</code> (Deutsch), <code>ID_STR_FRENCH</code> (Frensch) or <code>ID_STR_ITALIEN</code> (Italien) are allowed.
    ''' </summary>
    ''' <param name="language">one of the language IDs. else English will be assumed</param>
    Public Sub setApplicationLanguage(ByVal language As String)
        On Error GoTo ErrExit
        Dim strDeterminant As String = regRead(DETERMINANT)
        Dim lcid As Integer

        ' The comparison is case-sensitive, so "de" or Nothing fall through to English.
        If (ID_STR_ENGLISH.Equals(language)) Then
            lcid = ID_ENGLISH
        ElseIf (ID_STR_GERMAN.Equals(language)) Then
            lcid = ID_GERMAN
        ElseIf (ID_STR_FRENCH.Equals(language)) Then
            lcid = ID_FRENCH
        ElseIf (ID_STR_ITALIEN.Equals(language)) Then
            lcid = ID_ITALIEN
        ElseIf (ID_STR_SPAIN.Equals(language)) Then
            lcid = ID_SPAIN
        ElseIf (ID_STR_CHINESE.Equals(language)) Then
            lcid = ID_CHINESE
        Else
            ' else default english
            lcid = ID_ENGLISH
        End If

        ' Without a trailing backslash, RegWrite treats the last segment LCID as the value name
        ' under ...\Preferred. lcid is passed as text such as "1031".
        regWrite("HKEY_USERS\.DEFAULT\Software\Zallanex Electric\Zallanex Electric Software Update\" _
                 & strDeterminant & "\Language\Preferred\LCID", "Value", lcid, "REG_DWORD")

        Exit Sub
ErrExit:
        debug(LU_ERROR + Err.Description, modLuLog.getLocationString( _
        System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, _
        System.Reflection.MethodInfo.GetCurrentMethod.Name))
    End Sub

    ''' <summary>
    ''' Returns the applications language as String. result can be one of <code>ID_STR_ENGLISH</code>, <code>ID_STR_GERMAN</code>, <code>ID_STR_FRENCH</code> and <code>ID_STR_ITALIEN</code>.
    ''' </summary>
    ''' <returns>one of the above specified values. English, if the language cannot be defined</returns>
    Public Function getApplicationLanguage() As String
        On Error GoTo ErrExit
        Dim strDeterminant As String = regRead(DETERMINANT)
        ' The DWORD comes back as a number and converts to decimal text, so 1031 becomes "1031",
        ' which the comparisons below match.
        Dim lcid As String = regRead("HKEY_USERS\.DEFAULT\Software\Zallanex Electric\Zallanex Electric Software Update\" _
                                     & strDeterminant & "\Language\Preferred\LCID")

        If (ID_ENGLISH.ToString.Equals(lcid)) Then
            Return ID_STR_ENGLISH
        ElseIf (ID_GERMAN.ToString.Equals(lcid)) Then
            Return ID_STR_GERMAN
        ElseIf (ID_FRENCH.ToString.Equals(lcid)) Then
            Return ID_STR_FRENCH
        ElseIf (ID_ITALIEN.ToString.Equals(lcid)) Then
            Return ID_STR_ITALIEN
        ElseIf (ID_SPAIN.ToString.Equals(lcid)) Then
            Return ID_STR_SPAIN
        ElseIf (ID_CHINESE.ToString.Equals(lcid)) Then
            Return ID_STR_CHINESE
        End If

        ' A missing LCID reads as "", which matches nothing and also lands here.
        Return ID_STR_ENGLISH
ErrExit:
        debug(LU_ERROR + Err.Description, modLuLog.getLocationString( _
       System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, _
       System.Reflection.MethodInfo.GetCurrentMethod.Name))
        Return ID_STR_ENGLISH
    End Function

    ''' <summary>
    ''' Reads a given value from registry
    ''' </summary>
    ''' <param name="path">path to the key which has to be read. (with leading value e.g. HKEY_LOCAL_MACHINE\SOFTWARE\Classes\CLSID)</param>
    ''' <returns>the found value or an empty string if the value does not exist</returns>
    Public Function regRead(ByVal path As String) As String
        On Error GoTo ErrExit

        ' This is a late-bound WScript.Shell call. A path ending in a backslash reads the key's
        ' default value; otherwise the last segment is the value name.
        Return CreateObject("WScript.Shell").RegRead(path)

' Every failure, including a missing value, returns "", so callers cannot tell a missing value
' from an empty one.
ErrExit:
        ' do not disturb, if DEVELOPMENTMODE_REGISTRY_KEY
        ' is called without it's existence
        If (Not Err.Description.Contains(DEVELOPMENTMODE_REGISTRY_KEY)) Then
            debug(LU_ERROR + Err.Description, modLuLog.getLocationString( _
           System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, _
           System.Reflection.MethodInfo.GetCurrentMethod.Name))
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Creates any given path and it's value with type "REG_SZ" or "REG_DWORD"
    ''' </summary>
    ''' <param name="path">path name e.g. HKEY_LOCAL_MACHINE\SOFTWARE\Classes\CLSID or HKEY_LOCAL_MACHINE\SOFTWARE\Classes\CLSID\ValueName </param>
    ''' <param name="value">value which has to be set</param>
    ''' <param name="typ">"REG_SZ" or "REG_DWORD"</param>
    ''' <returns>TRUE if the value was written, else FALSE</returns>
    Public Function regWrite(ByVal path As String, ByVal valueName As String, ByVal value As String, Optional ByVal typ As String = "REG_SZ") As Boolean
        On Error GoTo ErrExit

        ' typ must be a type name RegWrite accepts, such as "REG_SZ" or "REG_DWORD". A failure is
        ' logged and returns False.
        CreateObject("WScript.Shell").RegWrite(path, value, typ)
        Return True

ErrExit:
        debug(LU_ERROR + Err.Description, modLuLog.getLocationString( _
      System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, _
      System.Reflection.MethodInfo.GetCurrentMethod.Name))
        Return False

    End Function

#End Region

#Region "private"

    ''' <summary>
    ''' Removes the prefix length without checking the text, so "HKEY_USERS\.DEFAULT\X" gives
    ''' ".DEFAULT\X" and a shorter string throws.
    ''' </summary>
    Private Function removeHKUsers(ByVal key As String) As String
        Return key.Remove(0, "HKEY_USERS\".Length)
    End Function

    Private Function removeHKLM(ByVal key As String) As String
        Return key.Remove(0, "HKEY_LOCAL_MACHINE\".Length)
    End Function

    ''' <summary>
    ''' Splits at the last backslash, so "HKEY_LOCAL_MACHINE\A\B" gives "HKEY_LOCAL_MACHINE\A".
    ''' Without a backslash, Substring(0, -1) throws.
    ''' </summary>
    Private Function getKey(ByVal key As String) As String
        Return key.Substring(0, key.LastIndexOf("\"))
    End Function

    ''' <summary>
    ''' "HKEY_LOCAL_MACHINE\A\B" gives "B". Without a backslash, LastIndexOf returns -1, so the
    ''' whole string is returned.
    ''' </summary>
    Private Function getValue(ByVal key As String) As String
        Return key.Substring(key.LastIndexOf("\") + 1)
    End Function

#End Region

End Module
