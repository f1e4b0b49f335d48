Imports System.IO

''' <summary>
''' Builds SMBIOS tables for the WMI stand-in and points SMBIOS_TABLE at them.
''' </summary>
Module SmbiosTable
    Function Entry(ByVal type As Byte, ByVal handle As Byte, ByVal body As Byte(), ByVal ParamArray strings As String()) As Byte()
        ' Each SMBIOS structure header holds the type, a length of 4 plus the formatted body (the
        ' string set is not counted), and a two-byte handle whose high byte is always 0.
        Dim bytes As New List(Of Byte) From {type, CByte(4 + body.Length), handle, 0}
        bytes.AddRange(body)
        For Each s In strings
            bytes.AddRange(Text.Encoding.ASCII.GetBytes(s & vbNullChar))
        Next
        ' Each string ends with its own null, and one more null closes the set. A structure with
        ' no strings needs two nulls, so an extra 0 is added.
        If strings.Length = 0 Then bytes.Add(0)
        bytes.Add(0)
        Return bytes.ToArray()
    End Function

    ''' <summary>A voltage (26) or temperature (28) probe: maximum, minimum and reading.</summary>
    Function Probe(ByVal type As Byte, ByVal id As Byte, ByVal minimum As Integer, ByVal maximum As Integer, ByVal reading As Integer) As Byte()
        ' The 18-byte body gives a structure length of 22. Maximum sits at structure offset 6,
        ' minimum at 8, and the reading at 20, all as little-endian 16-bit values. The id doubles
        ' as the handle.
        Dim body(17) As Byte
        BitConverter.GetBytes(CUShort(maximum)).CopyTo(body, 2)
        BitConverter.GetBytes(CUShort(minimum)).CopyTo(body, 4)
        BitConverter.GetBytes(CUShort(reading)).CopyTo(body, 16)
        Return Entry(type, id, body)
    End Function

    Function Fan(ByVal id As Byte, ByVal rpm As Integer) As Byte()
        ' Type 27 is a cooling device. The 11-byte body gives length 15, and the rpm goes to
        ' structure offset 12.
        Dim body(10) As Byte
        BitConverter.GetBytes(CUShort(rpm)).CopyTo(body, 8)
        Return Entry(27, id, body)
    End Function

    ''' <summary>System (1), base board (2, none for a board of Nothing) and processor (4) entries, the probes, the end.</summary>
    Sub UseTable(ByVal system As String, ByVal board As String, ByVal processor As String, ByVal ParamArray probes As Byte()())
        Dim systemBody(22) As Byte
        ' The system body points manufacturer at string 1 and product name at string 2, which is
        ' the system argument. The processor body's byte 12 (structure offset 16) makes string 1,
        ' the processor argument, its version.
        systemBody(0) = 1 : systemBody(1) = 2
        Dim processorBody(30) As Byte
        processorBody(12) = 1
        Dim table As New List(Of Byte)
        table.AddRange(Entry(1, 1, systemBody, "NORVORA", system))
        If board IsNot Nothing Then table.AddRange(Entry(2, 2, {0, 1, 0, 0}, board))
        table.AddRange(Entry(4, 3, processorBody, processor))
        For Each p In probes
            table.AddRange(p)
        Next
        ' A type 127 structure marks the end of the table.
        table.AddRange(Entry(127, 4, {}))
        UseTable(table.ToArray())
    End Sub

    ''' <summary>A table of the caller's making.</summary>
    Sub UseTable(ByVal table As Byte())
        ' A GUID in the file name gives each table its own file. SMBIOS_TABLE is set process-wide,
        ' so every monitor started afterwards reads this table.
        Dim file As String = Path.Combine(Path.GetTempPath(), "smbios-" & Guid.NewGuid().ToString())
        IO.File.WriteAllBytes(file, table)
        Environment.SetEnvironmentVariable("SMBIOS_TABLE", file)
    End Sub
End Module
