Option Explicit On

Imports System.IO.Ports
Imports Microsoft.Win32
''' <summary>
''' Registry helpers. Every path is relative to HKEY_CURRENT_USER.
''' </summary>
Module Module2

    'Register for Current User
    Public regKey As Microsoft.Win32.RegistryKey = Registry.CurrentUser

    ' Reading in from the registry - must provide a subkey and a key
    ' The subkey is the folder you are accessing and the key is the name of the element in that folder
    Public Function ReadFromRegistry(ByVal subkey, ByVal key) As String
        ' Create an array just in case there is more than one result
        Dim subkey_value(0) As String
        subkey_value(0) = ""
        ' Set the registry to the current user's registry settings and the subkey folder
        Dim regSubKey As RegistryKey = regKey.OpenSubKey(subkey)

        ' Read the value of a key and put that in the updates array for the return
        Try
            ' If the subkey is missing, regSubKey is Nothing, so this call and the one in Catch
            ' both throw. Callers must handle the exception.
            ReadFromRegistry = (regSubKey.GetValue(key))
        Catch ex As Exception
            subkey_value(0) = (regSubKey.GetValue(key))
            regSubKey.Close()
            Return subkey_value(0)
        End Try

        regSubKey.Close()
        Return ReadFromRegistry
    End Function
    ' Writing to the registry, must provide the sudbkey value, the key you want to modify and the data
    Public Sub WriteToRegistry(ByVal subkey, ByVal key, ByVal write_data)

        ' Set the registry to the current user's registry settings and the subkey folder
        Dim regSubKey As RegistryKey = regKey.CreateSubKey(subkey)

        ' Find the key and set its value with the write_data.  If the value does not exist
        ' the setValue function will add the key and assign the value and if it does exist
        ' the setValue function replaces the current value with the write_data
        regSubKey.SetValue(key, write_data)
        ' Close the key
        regSubKey.Close()

    End Sub

    Public Function RegRead(ByVal key) As String
        ' All settings live under HKCU\software\NORVORA Health. Value names there are
        ' case-insensitive.
        Return (ReadFromRegistry("software\NORVORA Health", key))
    End Function

    Public Sub RegWrite(ByVal key, ByVal write_data)
        ' CreateSubKey creates the path if it is absent, so writes also work on first run.
        WriteToRegistry("software\NORVORA Health", key, write_data)

    End Sub

    ''' <summary>
    ''' Passing False means a missing value is not an error.
    ''' </summary>
    Public Sub RegDel(ByVal subkey, ByVal key)
        ' Set the registry to the current user's registry settings and the subkey folder
        Dim regSubKey As RegistryKey = regKey.CreateSubKey(subkey)

        ' Delete a value 
        regSubKey.DeleteValue(key, False)

        ' Close the key
        regSubKey.Close()


    End Sub

End Module
