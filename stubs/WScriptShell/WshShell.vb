' Stand-in for the Windows Script Host object "WScript.Shell" (COM), which is not to be had here.
' Only the registry members the programs call: RegRead, RegWrite and RegDelete, handed on to
' Microsoft.Win32.Registry (under Mono kept in the folder MONO_REGISTRY_PATH names).
<System.Runtime.InteropServices.ProgId("WScript.Shell")>
Public Class WshShell

    ''' <summary>
    ''' A path ending in "\" reads the key's default value, otherwise the last segment names the
    ''' value. A missing key or value raises an error that names the path.
    ''' </summary>
    Public Function RegRead(ByVal path As String) As Object
        Using key As RegistryKey = rootKey(path).OpenSubKey(subKeyName(path))
            Dim value As Object = Nothing
            If key IsNot Nothing Then value = key.GetValue(valueName(path))
            If value Is Nothing Then Throw New ArgumentException("Unable to open registry key """ & path & """ for reading.")
            Return value
        End Using
    End Function

    ''' <summary>Writes a value of type "REG_SZ" or "REG_DWORD", creating its key.</summary>
    Public Sub RegWrite(ByVal path As String, ByVal value As Object, Optional ByVal type As String = "REG_SZ")
        Using key As RegistryKey = rootKey(path).CreateSubKey(subKeyName(path))
            Select Case type
                Case "REG_SZ"
                    key.SetValue(valueName(path), CStr(value), RegistryValueKind.String)
                Case "REG_DWORD"
                    key.SetValue(valueName(path), CInt(value), RegistryValueKind.DWord)
                Case Else
                    Throw New ArgumentException("Invalid registry type """ & type & """.")
            End Select
        End Using
    End Sub

    ''' <summary>A path ending in "\" deletes the key, otherwise the value.</summary>
    Public Sub RegDelete(ByVal path As String)
        If path.EndsWith("\") Then
            rootKey(path).DeleteSubKeyTree(subKeyName(path))
        Else
            Using key As RegistryKey = rootKey(path).OpenSubKey(subKeyName(path), True)
                If key Is Nothing Then Throw New ArgumentException("Unable to remove registry key """ & path & """.")
                key.DeleteValue(valueName(path))
            End Using
        End If
    End Sub

    Private Function rootKey(ByVal path As String) As RegistryKey
        Select Case path.Split("\"c)(0).ToUpperInvariant()
            Case "HKEY_LOCAL_MACHINE", "HKLM"
                Return Registry.LocalMachine
            Case "HKEY_CURRENT_USER", "HKCU"
                Return Registry.CurrentUser
            Case "HKEY_USERS"
                Return Registry.Users
            Case "HKEY_CLASSES_ROOT", "HKCR"
                Return Registry.ClassesRoot
        End Select
        Throw New ArgumentException("Invalid root in registry key """ & path & """.")
    End Function

    Private Function subKeyName(ByVal path As String) As String
        Dim first As Integer = path.IndexOf("\"c)
        Dim last As Integer = path.LastIndexOf("\"c)
        If first < 0 OrElse last <= first Then Return ""
        Return path.Substring(first + 1, last - first - 1)
    End Function

    Private Function valueName(ByVal path As String) As String
        Return path.Substring(path.LastIndexOf("\"c) + 1)
    End Function

End Class
