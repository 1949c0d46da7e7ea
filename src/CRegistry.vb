''' <summary>
''' Writes and reads registry values chosen by a RegistryHive value; both methods map the hive to
''' its root key with the same Select Case, and both report failure through the return value or
''' ErrInfo instead of letting exceptions escape.
''' </summary>
Public Class CRegistry

    ''' <summary>
    ''' Returns True once the value is written; any exception gives False, including a hive not in
    ''' the Select, which leaves RegKey Nothing so the OpenSubKey call throws.
    ''' </summary>
    Public Shared Function WriteToRegistry(ByVal ParentKeyHive As Microsoft.Win32.RegistryHive, ByVal SubKeyName As String, ByVal ValueName As String, ByVal Value As Object) As Boolean

        Try

            Dim RegKey As Microsoft.Win32.RegistryKey

            Select Case ParentKeyHive
                Case Microsoft.Win32.RegistryHive.ClassesRoot
                    RegKey = Microsoft.Win32.Registry.ClassesRoot
                Case Microsoft.Win32.RegistryHive.CurrentConfig
                    RegKey = Microsoft.Win32.Registry.CurrentConfig
                Case Microsoft.Win32.RegistryHive.CurrentUser
                    RegKey = Microsoft.Win32.Registry.CurrentUser
                Case Microsoft.Win32.RegistryHive.DynData
                    RegKey = Microsoft.Win32.Registry.DynData
                Case Microsoft.Win32.RegistryHive.LocalMachine
                    RegKey = Microsoft.Win32.Registry.LocalMachine
                Case Microsoft.Win32.RegistryHive.PerformanceData
                    RegKey = Microsoft.Win32.Registry.PerformanceData
                Case Microsoft.Win32.RegistryHive.Users
                    RegKey = Microsoft.Win32.Registry.Users
            End Select

            ' The True argument opens the key with write access, which SetValue requires.
            Dim SubKey As Microsoft.Win32.RegistryKey = RegKey.OpenSubKey(SubKeyName, True)

            ' A missing subkey is created rather than treated as an error, so the write still
            ' succeeds for a new path.
            If SubKey Is Nothing Then SubKey = RegKey.CreateSubKey(SubKeyName)

            SubKey.SetValue(ValueName, Value)
            SubKey.Close()

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the value as a string, or Nothing when the key or value is missing; ErrInfo receives
    ''' either an exception message or a not-found message.
    ''' </summary>
    Public Shared Function RegValue(ByVal Hive As Microsoft.Win32.RegistryHive, ByVal Key As String, ByVal ValueName As String, Optional ByRef ErrInfo As String = "") As String

        Dim ThisKey As Microsoft.Win32.RegistryKey
        Select Case Hive
            Case Microsoft.Win32.RegistryHive.ClassesRoot
                ThisKey = Microsoft.Win32.Registry.ClassesRoot
            Case Microsoft.Win32.RegistryHive.CurrentConfig
                ThisKey = Microsoft.Win32.Registry.CurrentConfig
            Case Microsoft.Win32.RegistryHive.CurrentUser
                ThisKey = Microsoft.Win32.Registry.CurrentUser
            Case Microsoft.Win32.RegistryHive.DynData
                ThisKey = Microsoft.Win32.Registry.DynData
            Case Microsoft.Win32.RegistryHive.LocalMachine
                ThisKey = Microsoft.Win32.Registry.LocalMachine
            Case Microsoft.Win32.RegistryHive.PerformanceData
                ThisKey = Microsoft.Win32.Registry.PerformanceData
            Case Microsoft.Win32.RegistryHive.Users
                ThisKey = Microsoft.Win32.Registry.Users
        End Select
        Dim SubKey As Microsoft.Win32.RegistryKey

        Dim Result As String

        Try

            ' A hive not in the Select leaves ThisKey Nothing, so this throws and the message goes
            ' to ErrInfo.
            SubKey = ThisKey.OpenSubKey(Key)
            If Not SubKey Is Nothing Then
                ' CType converts non-string values such as DWORDs to text; a value that cannot
                ' convert throws and lands in the Catch.
                Result = CType(SubKey.GetValue(ValueName), String)
            End If

        Catch ex As Exception
            ErrInfo = ex.Message 'process error here
        Finally
            ' For example, if the key is absent, SubKey stays Nothing and Result stays Nothing,
            ' which VB compares equal to "", so ErrInfo becomes the not-found message.
            If Not SubKey Is Nothing Then SubKey.Close()
            'Verify results
            If ErrInfo = "" And Result = "" Then ErrInfo = "No value found for requested registry key"
        End Try

        Return Result

    End Function

End Class
