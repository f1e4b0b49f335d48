Imports System.Threading.Thread
Imports System.Runtime.InteropServices
Imports System.Management
Public Class DMI
    Dim smbiosdata As Byte()

    Public Declare Function Inp Lib "inpout32.dll" Alias "Inp32" (ByVal PortAddress As Integer) As Integer
    Public Declare Sub Outp Lib "inpout32.dll" Alias "Out32" (ByVal PortAddress As Integer, ByVal Value As Integer)
    Dim ParsedData As String
    Dim pointer As Integer = 0
    Dim data As String = ""
    Dim data1 As String = ""
    Dim bsize As Integer
    Dim p As Integer

    Dim AtEnd As Boolean = False
    Dim BBIType2 As String = ""
    Dim PIType4 As String = ""
    Dim SIType1 As String = ""
    Dim Type26 As New ArrayList
    Dim Type27 As New ArrayList
    Dim Type28 As New ArrayList
    Dim sarray As New ArrayList
    Dim sn As Integer
    Dim pn As String
    Public Function GetModel() As String
        Return getmodelnumber()
    End Function
    Public Function GetVoltage() As ArrayList
        GetData()
        Return Type26
    End Function
    Public Function GetFanSpeed() As ArrayList
        GetData()
        Return Type27
    End Function
    Public Function GetTemperature() As ArrayList
        GetData()
        Return Type28
    End Function
    ''' <summary>
    ''' The first match wins. Board product names are checked first, then the system product name,
    ''' then the processor version, and "650" is returned when nothing matches. LCase makes every
    ''' test case-insensitive. The substring tests are loose, for example any system name containing
    ''' "lc" gives "225", so the order of the branches decides the result.
    ''' </summary>
    Private Function getmodelnumber() As String
        GetData()
        ' BBIType2, SIType1 and PIType4 are never cleared. If an entry type is missing on a later
        ' call, the value from an earlier call is still tested here.
        Dim modelnumber As String
        If LCase(BBIType2).Contains("c94") Then
            modelnumber = "225"
        ElseIf LCase(BBIType2).Contains("c92") Then
            modelnumber = "680"
        ElseIf LCase(BBIType2).Contains("i852") Then
            modelnumber = "580"
        ElseIf LCase(BBIType2).Contains("cn700-8237") Then
            modelnumber = "520"
        ElseIf LCase(BBIType2).Contains("945gse") Then
            modelnumber = "615"
        ElseIf LCase(BBIType2).Contains("cn700-8237") Then
            modelnumber = "560"
        ElseIf LCase(SIType1).Contains("680") Then
            modelnumber = "680"
        ElseIf LCase(SIType1).Contains("480") Then
            modelnumber = "680"
        ElseIf LCase(SIType1).Contains("485") Then
            modelnumber = "680"
        ElseIf LCase(SIType1).Contains("225") Then
            modelnumber = "225"
        ElseIf LCase(SIType1).Contains("lc") Then
            modelnumber = "225"
        ElseIf LCase(SIType1).Contains("425") Then
            modelnumber = "225"
        ElseIf LCase(SIType1).Contains("625") Then
            modelnumber = "225"
        ElseIf LCase(PIType4).Contains("atom") Then
            modelnumber = "630"
        Else
            modelnumber = "650"
        End If

        Return modelnumber
    End Function
#Region "Data Extraction Procedures"
    Private Sub GetData()

        GetSMBios()
        If smbiosdata IsNot Nothing Then ExtractParseData()

    End Sub
    Private Sub GetSMBios()
        data = tabz(4) + "SMI BIOS Information" + vbCrLf
        ' Each public getter clears and refills the same ArrayList objects and then returns them.
        ' A list handed out earlier therefore changes contents on the next call of any getter.
        Type26.Clear()
        Type27.Clear()
        Type28.Clear()
        Try
            ' Writes a byte to an I/O port through inpout32.dll before the query. If the DLL
            ' cannot be loaded or the call fails, the error is shown and the query still runs.
            Outp(&HB2, &H77)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        data = data & vbCrLf
        Try
            ' If several instances are returned, the data from the last one is kept. Only a
            ' ManagementException is caught here.
            smbiosdata = Nothing
            Dim objCL As New ManagementObjectSearcher("root\WMI", "SELECT * FROM MSSmBios_RawSMBiosTables")
            For Each objMC As ManagementObject In objCL.Get()
                ' Exits leaving smbiosdata Nothing, so GetData parses nothing.
                If objMC("SMBiosData") Is Nothing Then
                    ' MsgBox shows a modal box and blocks the calling thread until it is closed.
                    MsgBox("Error getting SMBios Data", MsgBoxStyle.Critical)
                    Exit Sub
                End If
                smbiosdata = objMC("SMBiosData")
                bsize = smbiosdata.Length
            Next
        Catch err As ManagementException
            MsgBox("An error occurred while querying for WMI data: " & err.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Each entry starts with a type byte and a length byte, and the handle begins at offset 2. The
    ''' length covers only the formatted area. After that area comes a set of zero-terminated
    ''' strings, closed by one more zero. p keeps the entry start, so every field offset below is
    ''' counted from p, while pointer walks forward through the strings.
    ''' </summary>
    Private Sub ParseData(ByVal type) ' This Procedure parses the raw data into text 
        ' Pauses 5 ms for every entry parsed, so a full parse takes longer as the table grows.
        Sleep(5)
        p = pointer
        Select Case type
            Case 0
                data = data & "[BIOS Information] (Type 0)" & vbCrLf
                GetRaw()
                ' After this step pointer is at the first byte of the string set, and GetSarray
                ' reads from there.
                pointer = pointer + smbiosdata(pointer + 1)
                GetSarray()
                sn = smbiosdata(p + 4)
                If (sn <> 0) Then data = data & "  BIOS Vendor" & tabz(4) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                sn = smbiosdata(p + 5)
                If (sn <> 0) Then data = data & "  BIOS Version" & tabz(4) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                sn = smbiosdata(p + 8)
                If (sn <> 0) Then data = data & "  Release Date" & tabz(4) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                ' When the entry has no strings, its string set is just two zeros and GetSarray
                ' leaves pointer on the first one. This step moves to the second zero, so the step
                ' at the end of ParseData lands on the next type byte.
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse type 0
            Case 1
                data = data & "[System Information] (Type 1)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                GetSarray()
                sn = smbiosdata(p + 4)
                If (sn <> 0) Then data = data & "  Manufacturer" & tabz(4) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                sn = smbiosdata(p + 5)
                If (sn <> 0) Then
                    data = data & "  Product Name" & tabz(4) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                    SIType1 = sarray(sn)
                End If
                sn = smbiosdata(p + 6)
                If (sn <> 0) Then data = data & "  Version" & tabz(5) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                sn = smbiosdata(p + 7)
                If (sn <> 0) Then data = data & "  Serial Number" & tabz(4) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                ' Bytes 25 and 26 are used only where the entry's length byte covers them.
                sn = smbiosdata(p + 25)
                If (sn <> 0 And smbiosdata(p + 1) > 25) Then data = data & "  SKU Number" & tabz(4) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                sn = smbiosdata(p + 26)
                If (sn <> 0 And smbiosdata(p + 1) > 26) Then data = data & "  Family" & tabz(5) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                ' GetUUID reads its bytes from offset 8 relative to p, not from pointer.
                data = data & "  UUID" & tabz(5) & GetUUID() & vbCrLf
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse type 1
            Case 2
                data = data & "[Base Board Information] (Type 2)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                GetSarray()
                sn = smbiosdata(p + 4)
                If (sn <> 0) Then data = data & "  Manufacturer" & tabz(4) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                sn = smbiosdata(p + 5)
                If (sn <> 0) Then
                    data = data & "  Product" & tabz(5) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                    pn = sarray(sn)
                    ' pn and BBIType2 both get the board product name. BBIType2 is the one that
                    ' getmodelnumber tests.
                    BBIType2 = sarray(sn)
                End If
                sn = smbiosdata(p + 6)
                If (sn <> 0) Then data = data & "  Version" & tabz(5) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                sn = smbiosdata(p + 7)
                If (sn <> 0) Then data = data & "  Serial Number" & tabz(4) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse type 2
            Case 3
                data = data & "[System Enclosure] (Type 3)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                GetSarray()
                sn = smbiosdata(p + 4)
                If (sn <> 0) Then data = data & "  Manufacturer" & tabz(4) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                sn = smbiosdata(p + 6)
                If (sn <> 0) Then data = data & "  Version" & tabz(5) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                sn = smbiosdata(p + 7)
                If (sn <> 0) Then data = data & "  Serial Number" & tabz(4) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                sn = smbiosdata(p + 8)
                If (sn <> 0) Then data = data & "  Asset Tag" & tabz(4) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse type 3
            Case 4
                data = data & "[Processor Information] (Type 4)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                GetSarray()
                sn = smbiosdata(p + 4)
                If (sn <> 0) Then data = data & "  Socket Designation" & tabz(3) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                sn = smbiosdata(p + 7)
                If (sn <> 0) Then data = data & "  Processor Manufacturer" & tabz(3) & "String" & sn & " -" & """" & sarray(sn) & """" & vbCrLf
                sn = smbiosdata(p + 16)
                If (sn <> 0) Then
                    data = data & "  Processor Version" & tabz(4) & "String" & sn & " -" & """" & sarray(sn) & """" & vbCrLf
                    ' The processor version is saved for the processor test in getmodelnumber.
                    PIType4 = sarray(sn)
                End If
                sn = smbiosdata(p + 32)
                If (sn <> 0) Then data = data & "  Serial Number" & tabz(4) & "String" & sn & " -" & """" & sarray(sn) & """" & vbCrLf
                sn = smbiosdata(p + 33)
                If (sn <> 0) Then data = data & "  Asset Tag" & tabz(4) & "String" & sn & " -" & """" & sarray(sn) & """" & vbCrLf
                sn = smbiosdata(p + 34)
                If (sn <> 0) Then data = data & "  Part Number" & tabz(4) & "String" & sn & " -" & """" & sarray(sn) & """" & vbCrLf
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1
                data = data & vbCrLf
                'exit data parse type 4
            Case 5
                data = data & "[Memory Controller Info] (Type 5)" & vbCrLf
                GetRaw()
                ' Used for types whose strings are not read. Adding the length and then 1 here,
                ' plus 1 at the end of ParseData, steps over exactly two bytes after the formatted
                ' area. This only lands on the next entry when the string set is the empty pair of
                ' zeros.
                pointer = pointer + smbiosdata(pointer + 1) + 1
                data = data & vbCrLf
                'exit data parse type 5
            Case 6
                data = data & "[Memory Module Information] (Type 6)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                ' GetString reads the strings strictly in order, so each call returns the next
                ' string in the set, not the one a field points to. The check against 1 makes sure
                ' the first string is the one being shown.
                If smbiosdata(p + 4) = 1 Then data = data & "  Socket Designation" & tabz(3) & "String1 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse type 6
            Case 7
                data = data & "[Cache Information] (Type 7)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                If smbiosdata(p + 4) = 1 Then data = data & "  Socket Designation" & tabz(3) & "String1 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse type 7
            Case 8
                data = data & "[Port Connector Information] (Type 8)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                If smbiosdata(p + 4) <> 0 Then data = data & "  Internal Reference Designator" & tabz(2) & "String1 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(p + 6) <> 0 Then data = data & "  External Reference Designator" & tabz(2) & "String2 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse type 8
            Case 9
                data = data & "[System Slots Information] (Type 9)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                If smbiosdata(p + 4) = 1 Then data = data & "  Slot Designation" & tabz(4) & "String1 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse type 9
            Case 10
                data = data & "[Onboard Devices Info] (Type 10)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                ' Two bytes a device: its type, then its description string.
                For i = 1 To (smbiosdata(p + 1) - 4) \ 2
                    If smbiosdata(p + 3 + 2 * i) <> 0 Then data = data & "  Description String" & tabz(4) & "String" & smbiosdata(p + 3 + 2 * i) & " - " & """" & GetString() & """" & vbCrLf
                Next
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse type 10
            Case 11
                data = data & "[OEM Strings] (Type 11)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                ' Byte 4 holds the string count, and exactly that many strings are read in order.
                For i = 1 To smbiosdata(p + 4)
                    data = data & "  " & tabz(5) & "String" & i & " - " & """" & GetString() & """" & vbCrLf
                Next
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse type 11
            Case 12
                data = data & "[Sys Configuration Opt] (Type 12)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                For i = 1 To smbiosdata(p + 4)
                    data = data & "  " & tabz(5) & "String" & i & " - " & """" & GetString() & """" & vbCrLf
                Next
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse type 12
            Case 13
                data = data & "[Bios Language Info] (Type 13)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                If smbiosdata(p + 21) = 1 Then data = data & "  Current Language" & tabz(4) & "String1 - " & """" & GetString() & """" & vbCrLf
                pointer = p + smbiosdata(p + 1) ' the languages are listed from string 1
                For i = 1 To smbiosdata(p + 4)
                    data = data & "   Language" & i & tabz(4) & "String" & i & " - " & """" & GetString() & """" & vbCrLf
                Next
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse type 13
            Case 14
                data = data & "[Group Associations] (Type 14)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                If smbiosdata(p + 4) = 1 Then data = data & "  Group Name" & tabz(4) & "String1 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse type 14
            Case 15
                data = data & "[System Event Log] (Type 15)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) + 1
                data = data & vbCrLf
                'exit data parse type 15
            Case 16
                data = data & "[Physical Memory Array] (Type 16)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) + 1
                data = data & vbCrLf
                'exit data parse type 16
            Case 17
                data = data & "[Memory Device] (Type 17)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                GetSarray()
                sn = smbiosdata(p + 16)
                ' Each field is shown only when it holds the exact string number given here, 1 to
                ' 6 in order.
                If (smbiosdata(p + 16) = 1) Then data = data & "  Device Locator" & tabz(4) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                sn = smbiosdata(p + 17)
                If (smbiosdata(p + 17) = 2) Then data = data & "  Bank Locator" & tabz(4) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                sn = smbiosdata(p + 23)
                If (smbiosdata(p + 23) = 3) Then data = data & "  Manufacturer" & tabz(4) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                sn = smbiosdata(p + 24)
                If (smbiosdata(p + 24) = 4) Then data = data & "  Serial Number" & tabz(4) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                sn = smbiosdata(p + 25)
                If (smbiosdata(p + 25) = 5) Then data = data & "  Asset Tag" & tabz(4) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                sn = smbiosdata(p + 26)
                If (smbiosdata(p + 26) = 6) Then data = data & "  Part Number" & tabz(4) & "String" & sn & " - " & """" & sarray(sn) & """" & vbCrLf
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse type 17
            Case 18
                data = data & "[32 Bit Mem Err Info] (Type 18)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) + 1
                data = data & vbCrLf
                'exit data parse type 18
            Case 19
                data = data & "[Array Mapped Addr] (Type 19)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) + 1
                data = data & vbCrLf
                'exit data parse type 19
            Case 20
                data = data & "[Memory Mapped Addr] (Type 20)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) + 1
                data = data & vbCrLf
                'exit data parse type 20
            Case 21
                data = data & "[Built-in Pointing Device] (Type 21)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) + 1
                data = data & vbCrLf
                'exit data parse type 21
            Case 22
                data = data & "[Portable Battery Type] (Type 22)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                ' Each check compares a field with the string number the next in-order read will
                ' return. If one of them fails, the strings after it are not shown; GetSarray passes
                ' over them.
                If smbiosdata(p + 4) = 1 Then data = data & "  Location" & tabz(4) & "String1 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(p + 5) = 2 Then data = data & "  Manufactorer" & tabz(4) & "String2 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(p + 6) = 3 Then data = data & "  Manufacturer Date" & tabz(4) & "String3 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(p + 7) = 4 Then data = data & "  Serial Number" & tabz(4) & "String4 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(p + 8) = 5 Then data = data & "  Device Name" & tabz(4) & "String5 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(p + 14) = 6 Then data = data & "  SBDS Version" & tabz(4) & "String6 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(p + 20) = 7 Then data = data & "  SBDS Device Chemistry" & tabz(4) & "String7 - " & """" & GetString() & """" & vbCrLf
                GetSarray()
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse type 22
            Case 23
                data = data & "[System Reset] (Type 23)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) + 1
                data = data & vbCrLf
                'exit data parse type 23
            Case 24
                data = data & "[Hardware Security] (Type 24)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) + 1
                data = data & vbCrLf
                'exit data parse type 24
            Case 25
                data = data & "[System Power Controls] (Type 25)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) + 1
                data = data & vbCrLf
                'exit data parse type 25
            Case 26
                data = data & "[Voltage Probe] (Type 26)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                If smbiosdata(p + 4) = 1 Then
                    Dim s = GetString
                    data = data & "  Description" & tabz(4) & "String1 - " & """" & s & """" & vbCrLf
                End If
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                Dim Minium As Double
                Dim Maxium As Double
                Dim Volts As Double
                ' Each reading is a signed little-endian 16-bit value in millivolts, divided by 1000
                ' to give volts. For example, bytes 0x1C 0x30 give 28 + 48*256 = 12316, which is
                ' 12.316 V. The maximum is at 6-7, the minimum at 8-9 and the reading at 20-21.
                ' All are read through p, so moving pointer earlier does not affect them.
                Minium = ProbeValue(8, 1000)
                Maxium = ProbeValue(6, 1000)
                Volts = ProbeValue(20, 1000)
                ' Type26 gets four items per probe, always in this order: the low byte of the
                ' handle, the minimum, the maximum and the reading. Callers must step through it
                ' in groups of four.
                Type26.Add(smbiosdata(p + 2))
                Type26.Add(Minium)
                Type26.Add(Maxium)
                Type26.Add(Volts)
                data = data & tabz(5) & "Handle = " & smbiosdata(p + 2) & vbCrLf
                data1 = data1 & " Handle = " & smbiosdata(p + 2) & vbCrLf
                data = data & tabz(5) & "Minimum Value = " & Minium.ToString("0.000") & vbCrLf
                data1 = data1 & " Minimum Value = " & Minium.ToString("0.000") & vbCrLf
                data = data & tabz(5) & "Maxium Value = " & Maxium.ToString("0.000") & vbCrLf
                data1 = data1 & " Maxium Value = " & Maxium.ToString("0.000") & vbCrLf
                data = data & tabz(5) & "Resolution = " & smbiosdata(p + 10) + smbiosdata(p + 11) * 256 & vbCrLf
                data = data & tabz(5) & "Tolerance = " & smbiosdata(p + 12) + smbiosdata(p + 13) * 256 & vbCrLf
                data = data & tabz(5) & "Accuracy = " & smbiosdata(p + 14) + smbiosdata(p + 15) * 256 & vbCrLf
                data = data & tabz(5) & "Volts = " & Volts.ToString("0.000") & vbCrLf
                data1 = data1 & " Volts = " & Volts.ToString("0.000") & vbCrLf
                data = data & vbCrLf
                data1 = data1 & vbCrLf
                'exit data parse type 26
            Case 27
                data = data & "[Cooling Device] (Type 27)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table

                ' Only the low four bits of byte 6 are kept.
                Dim Location = (smbiosdata(p + 6) And &HF)
                data = data & tabz(5) & "Location = " & Location & vbCrLf
                If smbiosdata(p + 14) = 1 Then
                    Dim s As String = GetString()
                    data = data & "  Description" & tabz(4) & "String1 - " & """" & s & """" & vbCrLf
                End If
                ' The speed is read only when the declared length is above 12. A cooling entry
                ' without it adds nothing to Type27, so Type27 can list fewer devices than the
                ' table holds.
                If smbiosdata(p + 1) > 12 Then
                    Dim rpm As Double
                    ' Little-endian 16-bit speed. For example, bytes 0xB8 0x0B give 184 + 11*256 =
                    ' 3000 rpm.
                    rpm = smbiosdata(p + 12) + smbiosdata(p + 13) * 256
                    data = data & tabz(5) & "RPM = " & rpm & vbCrLf
                    ' Type27 gets pairs: the low byte of the handle, then the rpm.
                    Type27.Add(smbiosdata(p + 2))
                    Type27.Add(rpm)
                End If


                data = data & vbCrLf
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                'exit data parse type 27
            Case 28
                data = data & "[Temperature Probe] (Type 28)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                If smbiosdata(p + 4) = 1 Then data = data & "  Description" & tabz(4) & "String1 - " & """" & GetString() & """" & vbCrLf
                ' Only the low four bits of byte 5 are kept.
                Dim Location = (smbiosdata(p + 5) And &HF)
                data = data & tabz(5) & "Location = " & Location & vbCrLf

                Dim Tempvalue As Double
                Dim svalue As String
                Type28.Add(smbiosdata(p + 2))
                ' Temperatures are stored in tenths of a degree C. For example, bytes 0x2C 0x01
                ' give 300, which becomes 30.0. Type28 gets four items per probe: the low byte of
                ' the handle, the minimum (bytes 8-9), the maximum (bytes 6-7) and the reading
                ' (bytes 20-21).
                Tempvalue = ProbeValue(8, 10)
                svalue = Tempvalue.ToString("0.0")
                Type28.Add(Tempvalue)
                data = data & tabz(5) & "Minimum Value = " & svalue & vbCrLf
                Tempvalue = ProbeValue(6, 10)
                svalue = Tempvalue.ToString("0.0")
                Type28.Add(Tempvalue)
                data = data & tabz(5) & "Maxium Value = " & svalue & vbCrLf
                data = data & tabz(5) & "Resolution = " & smbiosdata(p + 10) + smbiosdata(p + 11) * 256 & vbCrLf
                data = data & tabz(5) & "Tolerance = " & smbiosdata(p + 12) + smbiosdata(p + 13) * 256 & vbCrLf
                data = data & tabz(5) & "Accuracy = " & smbiosdata(p + 14) + smbiosdata(p + 15) * 256 & vbCrLf
                Tempvalue = ProbeValue(20, 10)
                svalue = Tempvalue.ToString("0.0")
                Type28.Add(Tempvalue)
                data = data & tabz(5) & "Degrees C = " & svalue & vbCrLf

                data = data & vbCrLf
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                'exit data parse type 28
            Case 29
                data = data & "[Electrical Current Probe] (Type 29)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                If smbiosdata(p + 4) = 1 Then data = data & "  Description" & tabz(4) & "String1 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse type 29
            Case 30
                data = data & "[Out-of-Band Remote Access] (Type 30)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                If smbiosdata(p + 4) = 1 Then data = data & "  Manufacturer Name" & tabz(4) & "String1 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse type 30
            Case 32
                data = data & "[System Boot Status] (Type 32)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) + 1
                data = data & vbCrLf
                'exit data parse type 32
            Case 33
                data = data & "[Memory Error Information] (Type 33)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) + 1
                data = data & vbCrLf
                'exit data parse type 33
            Case 34
                data = data & "[Management Component] (Type 34)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                If smbiosdata(p + 4) = 1 Then data = data & "  Description" & tabz(4) & "String1 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse type 34
            Case 35
                data = data & "[Device Component] (Type 35)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                If smbiosdata(p + 4) = 1 Then data = data & " Description" & tabz(4) & "String1 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse type 35
            Case 36
                data = data & "[Device Threshold Data] (Type 36)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) + 1
                data = data & vbCrLf
                'exit data parse type 36
            Case 37
                data = data & "[Memory Channel] (Type 37)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) + 1
                data = data & vbCrLf
                'exit data parse type 37
            Case 38
                data = data & "[IMPI Device Information] (Type 38)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) + 1
                data = data & vbCrLf
                'exit data parse type 38
            Case 39
                data = data & "[System Power Supply] (Type 39)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                If smbiosdata(p + 5) = 1 Then data = data & "  Location" & tabz(5) & "String1 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(p + 6) = 2 Then data = data & "  Device Name" & tabz(4) & "String2 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(p + 7) = 3 Then data = data & "  Manufacturer" & tabz(4) & "String3 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(p + 8) = 4 Then data = data & "  Serial Number" & tabz(4) & "String4 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(p + 9) = 5 Then data = data & "  Asset Tag" & tabz(4) & "String5 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(p + 10) = 6 Then data = data & "  Model Part Number" & tabz(3) & "String6 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(p + 11) = 7 Then data = data & "  Revision Level" & tabz(4) & "String7 - " & """" & GetString() & """" & vbCrLf
                GetSarray()
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse type 39
            Case 40
                data = data & "[Additional Information] (Type 40)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                GetSarray()
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse type 40
            Case 41
                data = data & "[Onboard Devices Info] (Type 41)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                If smbiosdata(p + 4) = 1 Then data = data & "  Reference Designation" & tabz(3) & "String1 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse type 41
            Case 126
                data = data & "[Inactive] (Type 126)" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) + 1
                data = data & vbCrLf
                'exit data parse type 126
            Case 127
                data = data & "[End of Table] (Type 127)" & vbCrLf
                GetRaw()
                ' Sets the flag that ends the loop in ExtractParseData. The step at the end of
                ' ParseData still runs once more, but nothing is read after it.
                AtEnd = True
                'exit data parse type 127
            Case Else
                data = data & "[Unknown]" & vbCrLf
                GetRaw()
                pointer = pointer + smbiosdata(pointer + 1) ' read the length of the table
                ' For unknown types, up to six strings are shown, stopping at the first empty one.
                If smbiosdata(pointer) <> 0 Then data = data & "  String" & tabz(5) & "String1 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(pointer) <> 0 Then data = data & "  String" & tabz(5) & "String2 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(pointer) <> 0 Then data = data & "  String" & tabz(5) & "String3 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(pointer) <> 0 Then data = data & "  String" & tabz(5) & "String4 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(pointer) <> 0 Then data = data & "  String" & tabz(5) & "String5 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(pointer) <> 0 Then data = data & "  String" & tabz(5) & "String6 - " & """" & GetString() & """" & vbCrLf
                If smbiosdata(pointer) = 0 And smbiosdata(pointer + 1) = 0 Then pointer = pointer + 1 ' this is meant to look for the end of the end of the last string data
                data = data & vbCrLf
                'exit data parse unknown
        End Select
        ' This final step moves past the last zero of the string set onto the next entry's type
        ' byte. Every case leaves pointer on that last zero, so removing or doubling this line
        ' throws off every following entry.
        pointer = pointer + 1
    End Sub
    ''' <summary>
    ''' A probe's signed little-endian 16-bit value at offset from p, divided by scale; &amp;H8000
    ''' means unknown and gives NaN.
    ''' </summary>
    Private Function ProbeValue(ByVal offset As Integer, ByVal scale As Integer) As Double
        Dim raw As Short = BitConverter.ToInt16(smbiosdata, p + offset)
        If raw = Short.MinValue Then Return Double.NaN
        Return raw / scale
    End Function
    ''' <summary>
    ''' Only bit 0 of y is tested. Any higher bits are ignored.
    ''' </summary>
    Private Function IsBitOn(ByVal y) As String
        Dim s As String = ""
        y = y And &H1
        If y = 0 Then
            s = " - 0 (No)" & vbCrLf
        Else
            s = " - 1 (Yes)" & vbCrLf
        End If
        Return s
    End Function
    ''' <summary>
    ''' Returns x tab characters. For x of 0 or less it returns "".
    ''' </summary>
    Private Function tabz(ByVal x) As String
        Dim s As String = ""
        For i = 1 To x Step 1
            s = s & vbTab
        Next
        Return s
    End Function
    ''' <summary>
    ''' Slot 0 holds a filler, so sarray(n) is the n-th string. An entry field equal to 0 means no
    ''' string, which is why each lookup is guarded by sn &lt;&gt; 0. The loop stops on the first
    ''' empty result, so the last element is always "".
    ''' </summary>
    Private Sub GetSarray()
        Dim s As String = ""
        sarray.Clear()
        sarray.Add("Place Holder")
        Do
            s = GetString()
            sarray.Add(s)
        Loop Until s = ""
    End Sub
    ''' <summary>
    ''' Reads bytes as characters up to the next zero. A non-empty string also consumes its
    ''' terminator. An empty result leaves pointer on the zero, which is how callers find the end of
    ''' the string set. Chr maps bytes above 127 through the current ANSI code page.
    ''' </summary>
    Private Function GetString() As String
        Dim p As String = ""
        Do
            If smbiosdata(pointer) = 0 Then
                If p <> "" Then
                    pointer = pointer + 1
                    Return p
                Else
                    Return p
                End If

            Else
                p = p & Chr(smbiosdata(pointer))
                pointer = pointer + 1
            End If
        Loop
    End Function
    ''' <summary>
    ''' Returns the 16 bytes starting at offset 8 in the order they are stored, as two hex digits
    ''' each with no separators. For example, the bytes 0A FF give "0AFF".
    ''' </summary>
    Private Function GetUUID() As String
        Dim s As String = ""
        Dim pn As Integer
        pn = p + 8
        For i = 0 To 15 ' The UUID is 16 long
            s = s & FormUUID(smbiosdata(pn + i))
        Next
        Return s
    End Function
    ''' <summary>
    ''' Pads values below 16 to two digits. For example, 10 gives "0A" rather than "A".
    ''' </summary>
    Private Function FormUUID(ByVal value)
        Dim h As String = ""
        h = Hex(value)
        If value < 16 Then h = "0" + h
        Return h
    End Function
#End Region
    ''' <summary>
    ''' Parsing assumes offset 0 of the returned block is the first entry's type byte. It runs until
    ''' a type 127 entry sets AtEnd. After that, the positions and the text are reset so the next
    ''' call starts again from the first entry.
    ''' </summary>
    Private Sub ExtractParseData()
        Do Until AtEnd = True
            ParseData(smbiosdata(pointer))
        Loop
        AtEnd = False

        'set all positions global variables equal to 0 or whatever state they were at the start of the program

        p = 0
        pointer = 0
        data = ""

    End Sub
    ''' <summary>
    ''' This only scans forward from the end of the formatted area for two zero bytes. It changes no
    ''' field, so pointer is still advanced by each case itself.
    ''' </summary>
    Private Sub GetRaw() ' Goes to the end of the table and landmark the beginning of the next 

        Dim LimitSearch As Integer, i As Integer ' let set a search limit to past the length of the table 

        ' The scan starts at the entry start plus its length byte, which is the first byte of the
        ' string set.
        LimitSearch = pointer + smbiosdata(pointer + 1) ' position plus length
        For i = LimitSearch To smbiosdata.Length - 1 ' end table data is greater
            If smbiosdata(i) = 0 And smbiosdata(i + 1) = 0 Then
                Exit Sub
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Dumps the bytes from pointer through k1, both included, 16 to a line: hex on the left,
    ''' characters on the right. Bytes below 32 or above 127 are shown as ".".
    ''' </summary>
    Private Sub PrintRaw(ByVal k1) 'this proc is used to dump the raw data 
        Dim pl As String = ""
        Dim pr As String = ""
        Dim i As Integer = 0
        For ix = pointer To k1
            If Int(smbiosdata(ix)) < 16 Then
                pl += "0" + Hex(Int(smbiosdata(ix))) + " "
            Else
                pl += Hex(Int(smbiosdata(ix))) + " "
            End If

            If Int(smbiosdata(ix)) < 32 Or Int(smbiosdata(ix)) > 127 Then
                pr += "."
            Else
                pr += Chr(smbiosdata(ix))
            End If
            i += 1
            If i = 16 Then
                i = 0
                data = data + pl + pr + vbCrLf
                pl = ""
                pr = ""
            End If
        Next ix
        If i <> 0 Then
            ' A short last line is padded with three spaces per missing byte so the character
            ' column lines up. For example, 5 bytes get 11*3 = 33 spaces.
            data &= pl & Space((16 - i) * 3) & pr & vbCrLf
        End If
    End Sub

End Class
