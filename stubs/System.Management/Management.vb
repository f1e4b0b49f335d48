' Stand-in for WMI (System.Management), which Mono does not implement: only the members that DMI
' uses. The class MSSmBios_RawSMBiosTables in root\WMI gives one object whose SMBiosData is the
' raw SMBIOS table, read from the file named by SMBIOS_TABLE (by default the one Linux shows).

''' <summary>
''' Answers the one WMI query that DMI makes.
''' </summary>
Public Class ManagementObjectSearcher
    Private ReadOnly scope As String
    Private ReadOnly query As String

    Public Sub New(ByVal scope As String, ByVal queryString As String)
        Me.scope = scope
        query = queryString
    End Sub

    Public Function [Get]() As ManagementObject()
        If LCase(scope) <> "root\wmi" OrElse Not LCase(query).EndsWith("from mssmbios_rawsmbiostables") Then
            Throw New ManagementException("Invalid class")
        End If
        Dim table As String = Environment.GetEnvironmentVariable("SMBIOS_TABLE")
        If table = "" Then table = "/sys/firmware/dmi/tables/DMI"
        Return {New ManagementObject(IO.File.ReadAllBytes(table))}
    End Function
End Class

''' <summary>
''' One instance of MSSmBios_RawSMBiosTables; its properties are read by name.
''' </summary>
Public Class ManagementObject
    Private ReadOnly smbiosData As Byte()

    Public Sub New(ByVal smbiosData As Byte())
        Me.smbiosData = smbiosData
    End Sub

    Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
        Get
            If propertyName <> "SMBiosData" Then Throw New ManagementException("Not found")
            Return smbiosData
        End Get
    End Property
End Class

Public Class ManagementException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
