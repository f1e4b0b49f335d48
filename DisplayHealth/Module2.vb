' Wraps per-user registry access, with RegRead and RegWrite fixed to one subkey under software.
Imports Microsoft
Imports System.Windows.Forms

Module Module2

    Public regKey As Win32.RegistryKey
    Public regSubKey As Win32.RegistryKey

    Public Function ReadFromRegistry(ByVal subkey, ByVal key) As String
        Dim sReg(0) As String
        sReg(0) = ""
        Dim sReturn As String
        regKey = Win32.Registry.CurrentUser
        ' OpenSubKey opens read-only and returns Nothing when the subkey is missing; GetValue then
        ' throws in both the Try and the Catch, so the error reaches the caller, and the forms
        ' catch it.
        regSubKey = regKey.OpenSubKey(subkey)
        Try
            sReturn = regSubKey.GetValue(key)
        Catch ex As Exception
            sReg(0) = regSubKey.GetValue(key)
            regSubKey.Close()
            Return sReg(0)
        End Try
        regSubKey.Close()
        Return sReturn
    End Function
    Public Sub WriteToRegistry(ByVal subkey, ByVal key, ByVal write_data)
        regKey = Win32.Registry.CurrentUser
        ' CreateSubKey opens the subkey writable, creating it first if absent.
        regSubKey = regKey.CreateSubKey(subkey)
        regSubKey.SetValue(key, write_data)
        regSubKey.Close()
    End Sub
    Public Function RegRead(ByVal key) As String
        RegRead = ReadFromRegistry("software\NORVORA Health", key)
        Exit Function
    End Function
    Public Sub RegWrite(ByVal key, ByVal write_data)
        WriteToRegistry("software\NORVORA Health", key, write_data)
        Exit Sub
    End Sub
    Public Sub RegDel(ByVal subkey, ByVal key)
        regKey = Win32.Registry.CurrentUser
        regSubKey = regKey.CreateSubKey(subkey)
        ' False means a missing value is ignored rather than raising an error.
        regSubKey.DeleteValue(key, False)
        regSubKey.Close()
        Exit Sub
    End Sub
End Module
