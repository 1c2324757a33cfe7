' Reads, writes and deletes registry values through the WScript.Shell COM object, using full paths
' such as the constants below, and maps a stored language LCID to a two-letter code. Each call
' creates its own shell object. Failures never propagate: regRead, regWrite and regDelete log
' through modLuLog.debug and return an empty string or False, while tryRegRead reports through its
' ByRef flag and does not log. modLuLog.init itself calls regRead, and until init turns debug mode
' on, those error logs write nothing.
Imports Microsoft.Win32

Module modLuRegAccess
    ''' <summary>
    ''' Holds the caller location for error logging. Each call except getApplicationLanguage
    ''' overwrites it at the start, and only that same call's handler reads it.
    ''' </summary>
    Private strLocation As String

    ''' <summary>
    ''' Registry key names are case-insensitive, so this "LiveUpDate" path refers to the same key as
    ''' the constants below.
    ''' </summary>
    Private Const DETERMINANT As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpDate\determinant"

    Public Const CONFIG_DIR_REGISTRY_KEY As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\XMLConfigDirectory"
    Public Const FLEXNET_SERVER_URL As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ServerURL"
    Public Const DEBUG_REGISTRY_KEY As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\DebugValue"
    Public Const APPLICATION_DIR_REGISTRY_KEY As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationDirectory"


    Public Const REQUEST_FREQUENCE_REGISTRY_KEY As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\RequestFrequence"
    Public Const LOGGING_DIR_REGISTRY_KEY As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\LoggingDirectory"
    Public Const LOG_APPLICATION_REGISTRY_KEY As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\LogApplication"
    Public Const LOG_SERVICE_REGISTRY_KEY As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\LogService"
    Public Const ARISETIME_REGISTRY_KEY As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Zallanex Electric\LiveUpdate\ApplicationData\AriseTime"

    ''' <summary>
    ''' Decimal LCIDs compared as text against the stored value; each one pairs by name with a code
    ''' below.
    ''' </summary>
    Private Const ID_ENGLISH As Int32 = 1033
    Private Const ID_GERMAN As Int32 = 1031
    Private Const ID_FRENCH As Int32 = 1036
    Private Const ID_ITALIEN As Int32 = 1040
    Private Const ID_SPAIN As Int32 = 1034
    Private Const ID_CHINESE As Int32 = 2052

    Private Const ID_STR_ENGLISH As String = "EN"
    Private Const ID_STR_GERMAN As String = "DE"
    Private Const ID_STR_FRENCH As String = "FR"
    Private Const ID_STR_ITALIEN As String = "IT"
    Private Const ID_STR_SPAIN As String = "ES"
    Private Const ID_STR_CHINESE As String = "ZH"

    ''' <summary>
    ''' Reads a subkey name from the determinant value, then reads the preferred LCID under that
    ''' subkey in the default user's hive, and returns the matching code. regRead does not raise, so
    ''' an unreadable or unknown LCID falls through to EN. The empty-string result in the handler
    ''' comes only from an error raised here.
    ''' </summary>
    Public Function getApplicationLanguage() As String
        On Error GoTo ErrorHandler
        Dim strPath As String
        Dim strAppLanguage As String
        strPath = regRead(DETERMINANT)
        strAppLanguage = regRead("HKEY_USERS\.DEFAULT\Software\Zallanex Electric\Zallanex Electric Software Update\" + strPath + "\Language\Preferred\LCID")

        ' Equals compares exact text, so the value must be the bare decimal digits; for example
        ' "2052" returns ZH.
        If (ID_ENGLISH.ToString().Equals(strAppLanguage)) Then
            Return ID_STR_ENGLISH
        End If

        If (ID_GERMAN.ToString().Equals(strAppLanguage)) Then
            Return ID_STR_GERMAN
        End If

        If (ID_FRENCH.ToString().Equals(strAppLanguage)) Then
            Return ID_STR_FRENCH
        End If

        If (ID_ITALIEN.ToString().Equals(strAppLanguage)) Then
            Return ID_STR_ITALIEN
        End If
        If (ID_SPAIN.ToString().Equals(strAppLanguage)) Then
            Return ID_STR_SPAIN
        End If
        If (ID_CHINESE.ToString().Equals(strAppLanguage)) Then
            Return ID_STR_CHINESE
        End If
        Return ID_STR_ENGLISH

ErrorHandler:
        ' The location is built by reflection from the declaring type and method names.
        modLuLog.debug(modLuLog.LU_ERROR + Err.Description, modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name))
        Return ""
    End Function

   
    ' description: reads value of registry key
    ' parameter: path: string: path to registry key
    ' return string: value of registry key
    ' throws: Error: if key does not exist or writing registry fails
    '
    Public Function regRead(ByVal path As String) As String
        ' Failures do not reach the caller: they are logged and become an empty string, so a
        ' missing key looks the same as an empty value. tryRegRead tells these two apart.
        On Error GoTo ErrorHandler
        strLocation = modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Dim oShell As Object
        oShell = CreateObject("WScript.Shell")
        ' WScript.Shell returns REG_DWORD values as numbers, and returning them as String turns
        ' them into decimal text.
        Return oShell.RegRead(path)

ErrorHandler:
        modLuLog.debug(modLuLog.LU_ERROR + Err.Description, strLocation)
        Return ""
    End Function

    ''' <summary>
    ''' Performs the same read as regRead but stays silent. succeeded is False with an empty string
    ''' when the read fails, and True when the value exists, even if it is empty.
    ''' </summary>
    Public Function tryRegRead(ByVal path As String, ByRef succeeded As Boolean) As String
        On Error GoTo ErrorHandler
        strLocation = modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Dim oShell As Object
        oShell = CreateObject("WScript.Shell")
        tryRegRead = oShell.RegRead(path)
        succeeded = True
        Exit Function

ErrorHandler:
        tryRegRead = ""
        succeeded = False
    End Function
    ' description: writes value into registry
    ' parameter: path: string: path to registry key where value should be written into
    ' parameter: typ: string: datatype of value (REG_SZ, REG_DWORD, REG_BINARY)
    ' return bool: true if it suceeded, false if it failed
    ' throws: Error: if key does not exist or writing registry fails
    '
    Public Function regWrite(ByVal path As String, ByVal valueName As String, ByVal value As String, Optional ByVal typ As String = "REG_SZ") As Boolean
        On Error GoTo ErrorHandler
        strLocation = modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Dim oShell As Object
        oShell = CreateObject("WScript.Shell")
        ' Only path, value and typ reach RegWrite, so the target comes from path alone: a trailing
        ' backslash writes the key's default value, and anything else writes the named value.
        oShell.RegWrite(path, value, typ)
        Return True

ErrorHandler:
        modLuLog.debug(modLuLog.LU_ERROR + Err.Description, strLocation)
        Return False
    End Function

    ' description: deletes key form registry
    ' parameter: path: string: path to registry key which should be deleted
    ' throws: Error: if key does not exist or deleting registry fails
    '
    Public Function regDelete(ByVal Path As String) As Boolean
        On Error GoTo ErrorHandler
        strLocation = modLuLog.getLocationString(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Dim oShell As Object
        oShell = CreateObject("WScript.Shell")
        ' A trailing backslash on Path deletes a key; without one, a value is deleted.
        oShell.RegDelete(Path)
        Return True

ErrorHandler:
        modLuLog.debug(modLuLog.LU_ERROR + Err.Description, strLocation)
        Return False
    End Function
End Module
