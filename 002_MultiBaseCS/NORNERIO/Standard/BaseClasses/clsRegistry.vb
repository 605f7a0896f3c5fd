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

        Private Shared Function Root(RegistryType As eRegistryType) As RegistryKey
            Select Case RegistryType
                Case eRegistryType.HKEY_CLASSES_ROOT : Return Registry.ClassesRoot
                Case eRegistryType.HKEY_LOCAL_MACHINE : Return Registry.LocalMachine
                Case eRegistryType.HKEY_USERS : Return Registry.Users
            End Select
            Return Registry.CurrentUser
        End Function

        Public Function GetSetting(RegistryType As eRegistryType, KeyPath As String, ValueName As String, DefaultValue As String) As String
            Using key As RegistryKey = Root(RegistryType).OpenSubKey(KeyPath)
                If key Is Nothing Then Return DefaultValue
                Return CStr(key.GetValue(ValueName, DefaultValue))
            End Using
        End Function

        Public Sub SaveSetting(RegistryType As eRegistryType, KeyPath As String, ValueName As String, Value As String)
            Using key As RegistryKey = Root(RegistryType).CreateSubKey(KeyPath)
                key.SetValue(ValueName, Value)
            End Using
        End Sub
    End Class
End Namespace
