Imports Microsoft.Win32

Namespace NORNERIO.Standard.BaseClasses
    ''' <summary>Reads and writes settings in the registry (emulated under Mono).</summary>
    Public Class clsRegistry
        Public Enum eRegistryType
            HKEY_CLASSES_ROOT
            HKEY_CURRENT_USER
            HKEY_LOCAL_MACHINE
            HKEY_USERS
        End Enum

        ''' <summary>
        ''' Any value not matched below, HKEY_CURRENT_USER included, gives Registry.CurrentUser.
        ''' </summary>
        Private Shared Function Root(RegistryType As eRegistryType) As RegistryKey
            Select Case RegistryType
                Case eRegistryType.HKEY_CLASSES_ROOT : Return Registry.ClassesRoot
                Case eRegistryType.HKEY_LOCAL_MACHINE : Return Registry.LocalMachine
                Case eRegistryType.HKEY_USERS : Return Registry.Users
            End Select
            Return Registry.CurrentUser
        End Function

        Public Function GetSetting(RegistryType As eRegistryType, KeyPath As String, ValueName As String, DefaultValue As String) As String
            ' OpenSubKey opens the key read-only; a missing key gives DefaultValue, and GetValue
            ' also returns DefaultValue when the key exists but the value does not.
            Using key As RegistryKey = Root(RegistryType).OpenSubKey(KeyPath)
                If key Is Nothing Then Return DefaultValue
                ' CStr turns values of other registry types, such as a DWORD number, into text.
                Return CStr(key.GetValue(ValueName, DefaultValue))
            End Using
        End Function

        Public Sub SaveSetting(RegistryType As eRegistryType, KeyPath As String, ValueName As String, Value As String)
            ' CreateSubKey opens the key for writing and creates any missing parts of the path;
            ' the value is stored as a string.
            Using key As RegistryKey = Root(RegistryType).CreateSubKey(KeyPath)
                key.SetValue(ValueName, Value)
            End Using
        End Sub

        ''' <summary>The settings key of a program of the maker: HKCU\Software\melrevik GmbH\&lt;AppTitle&gt;\&lt;Section&gt;.</summary>
        Private Shared Function AppKey(AppTitle As String, Section As String) As String
            ' For example, AppTitle "App" and Section "General" give the maker's key below
            ' Software followed by "\App\General"; an empty Section leaves a trailing backslash.
            Return "Software\melrevik GmbH\" & AppTitle & "\" & Section
        End Function

        Public Sub Save34uAppSetting(AppTitle As String, Section As String, Key As String, Value As String)
            SaveSetting(eRegistryType.HKEY_CURRENT_USER, AppKey(AppTitle, Section), Key, Value)
        End Sub

        Public Function Get34uAppSetting(AppTitle As String, Section As String, Key As String, DefaultValue As String) As String
            Return GetSetting(eRegistryType.HKEY_CURRENT_USER, AppKey(AppTitle, Section), Key, DefaultValue)
        End Function

        ''' <summary>A setting of a form or control, kept under its name below "Forms".</summary>
        Public Function Get34uFormSetting(AppTitle As String, FormName As String, Key As String, DefaultValue As String) As String
            Return GetSetting(eRegistryType.HKEY_CURRENT_USER, AppKey(AppTitle, "Forms\" & FormName), Key, DefaultValue)
        End Function

        Public Sub Save34uFormSetting(AppTitle As String, FormName As String, Key As String, Value As String)
            ' Reading and saving with the same AppTitle and FormName use the same key, so
            ' Get34uFormSetting returns what is saved here.
            SaveSetting(eRegistryType.HKEY_CURRENT_USER, AppKey(AppTitle, "Forms\" & FormName), Key, Value)
        End Sub
    End Class
End Namespace
