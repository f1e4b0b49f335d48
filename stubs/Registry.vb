' Stand-in for the Windows registry's HKEY_CURRENT_USER, compiled into each program (and the
' tests) in place of Mono's: Mono keeps a copy of its registry in each process and writes it back
' whole, so what one program stores (ChangeInterval's interval) never reaches another (the
' controller), which then overwrites it. Here a key is a folder under
' ~/.config/registry/HKEY_CURRENT_USER and each value a file in it, read again at every look-up
' and replaced whole at every change. Names are case-insensitive, as in Windows; a value reads
' back as the text it was stored as.
Imports System.IO

Namespace Global.Microsoft.Win32
    Public NotInheritable Class Registry
        Public Shared ReadOnly CurrentUser As New RegistryKey(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "registry", "HKEY_CURRENT_USER"))
    End Class

    Public NotInheritable Class RegistryKey
        Private ReadOnly folder As String

        Friend Sub New(ByVal folder As String)
            Me.folder = folder
        End Sub

        Private Function Place(ByVal name As String) As String
            Return Path.Combine(folder, LCase(name).Replace("\", "/"))
        End Function

        ''' <summary>Nothing when the key is not there.</summary>
        Public Function OpenSubKey(ByVal name As String) As RegistryKey
            Return If(Directory.Exists(Place(name)), New RegistryKey(Place(name)), Nothing)
        End Function

        Public Function CreateSubKey(ByVal name As String) As RegistryKey
            Directory.CreateDirectory(Place(name))
            Return New RegistryKey(Place(name))
        End Function

        Public Sub DeleteSubKeyTree(ByVal name As String, ByVal throwOnMissingSubKey As Boolean)
            If Directory.Exists(Place(name)) Then Directory.Delete(Place(name), True)
        End Sub

        ''' <summary>Nothing when the value is not there.</summary>
        Public Function GetValue(ByVal name As String) As Object
            Return If(File.Exists(Place(name)), File.ReadAllText(Place(name)), Nothing)
        End Function

        ''' <summary>Written beside the value, then put in its place, so a reader never sees it half written.</summary>
        Public Sub SetValue(ByVal name As String, ByVal value As Object)
            Dim written As String = Place(name) & "." & Guid.NewGuid().ToString("N")
            File.WriteAllText(written, value.ToString())
            If File.Exists(Place(name)) Then
                File.Replace(written, Place(name), Nothing)
            Else
                File.Move(written, Place(name))
            End If
        End Sub

        Public Sub DeleteValue(ByVal name As String, ByVal throwOnMissingValue As Boolean)
            File.Delete(Place(name))
        End Sub

        Public Sub Close()
        End Sub
    End Class
End Namespace
