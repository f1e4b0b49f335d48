' Polls hardware monitor registers for voltages and temperatures on a timer and publishes scaled
' readings to the registry, optionally appending them to a CSV log. Load520 unlocks the chip,
' seeds default settings on first run and starts two timers. Timer1 runs godoit every Interval
' seconds under ReadingLock, and Timer2 checks every 10 seconds whether the stored interval
' changed. On each reading, GetData fills the module fields, WriteRegValues scales and
' range-checks them through CheckWrite, and WriteLogFile reads the stored values back. Unlock runs
' before the timers start, so it comes before any read.
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Threading

Module Module520

    Dim vin0 As Long
    Dim vin1 As Long
    Dim vin2 As Long
    Dim vin3 As Long
    Dim vin4 As Long
    Dim vin7 As Long
    Dim temp1 As Long
    Dim temp2 As Long



    Dim heading As String

    Dim LogFile As String

    Sub Load520()
        Unlock()
        Try
            ' Interval is zeroed first so a failed read leaves 0, which selects the first-run
            ' defaults below.
            Interval = 0
            Interval = RegRead("interval")
        Catch
            '' Reg value does not exist so set the following
        End Try
        If Interval = 0 Then
            Interval = 5 '' Setting default value for loop
            RegWrite("Model", "520/560")
            RegWrite("interval", 5)
            RegWrite("Temperature CPU °C MAX", "100")
            RegWrite("Temperature System °C MAX", "85")


            RegWrite("File Logging", "Off")
            RegWrite("LogFileLoc", Myfolder & "\Health Log File " & Environment.UserName & ".csv")
        End If

        Timer1Delegate = AddressOf Timer1Handler
        Timer2Delegate = AddressOf Timer2Handler
        Timer1 = New Threading.Timer(Timer1Delegate, Nothing, 0, Interval * 1000) '' Milliseconds
        Timer2 = New Threading.Timer(Timer2Delegate, Nothing, 0, 10000) '' Milliseconds

    End Sub

    Private Sub GetData()
        Outp(&H2E, &H7)
        Outp(&H2F, &H4)
        Outp(&H2E, &H60)
        Dim addr As Int16
        ' The base address is built from the two bytes selected through &H60 and &H61: high byte
        ' &H0A and low byte &H00 give 2560, so GetData1 then uses ports 2565 and 2566.
        addr = Inp(&H2F) * 256
        Outp(&H2E, &H61)
        addr = addr + Inp(&H2F)

        vin0 = GetData1(addr, &H20)
        vin1 = GetData1(addr, &H21)
        vin2 = GetData1(addr, &H22)
        vin3 = GetData1(addr, &H23)
        vin4 = GetData1(addr, &H24)

        vin7 = GetData1(addr, &H27)
        temp1 = GetData1(addr, &H29)
        temp2 = GetData1(addr, &H2A)


    End Sub


    ''' <summary>
    ''' Writes the register number to addr+5, then reads its value from addr+6; the write must come
    ''' before the read.
    ''' </summary>
    Private Function GetData1(ByVal addr, ByVal reg) As Long
        Outp((addr + 5), reg)
        Return Inp(addr + 6)
    End Function

    Private Sub Unlock()
        Outp(&H2E, &H87)
        Outp(&H2E, &H1)
        Outp(&H2E, &H55)
        Outp(&H2E, &H55)
        Outp(&H2E, &H22)
        Thread.Sleep(100)
        ' Each read-modify-write selects a register through &H2E and ORs bits into its current
        ' value through &H2F, so bits already set are kept.
        Outp(&H2F, Inp(&H2F) Or &H80)
        Outp(&H2E, &H7)
        Outp(&H2F, &H7)
        Outp(&H2E, &H27)
        Outp(&H2F, Inp(&H2F) Or &HF)
        Outp(&H2E, &HBA)
        Outp(&H2F, Inp(&H2F) Or &HF)
        Outp(&H2E, &HC2)
        Outp(&H2F, Inp(&H2F) Or &HF)

    End Sub


    Private Sub Timer1Handler(ByVal state As Object)
        SyncLock ReadingLock
            godoit()
        End SyncLock
    End Sub

    Private Sub Timer2Handler(ByVal state As Object)
        Dim newSetting As Integer
        newSetting = RegRead("interval")
        If newSetting <> Interval Then ''see if the frequency has been changed
            Interval = newSetting
            ' Timer1 is replaced rather than adjusted, and the new timer has due time 0, so a
            ' reading is taken at once at the new interval.
            Timer1.Dispose()
            Timer1 = New Threading.Timer(Timer1Delegate, Nothing, 0, Interval * 1000) '' Milliseconds
        End If

    End Sub

    Private Sub godoit()
        Thread.Sleep(500)
        GetData()
        WriteRegValues()
        Try
            If RegRead("File Logging") = "On" Then WriteLogFile()
        Catch          ' a log file that cannot be written (locked, or its folder gone) misses this row
        End Try
    End Sub
    Private Sub WriteRegValues()
        ' The summary flag is reset on each pass and set back to yes by any failed check, so it
        ' reflects only this reading, while the per-sensor Out of Range keys keep their last
        ' failure.
        RegWrite("Out of Range", "no")
        CheckWrite("Voltage vtt", Format(vin0 * 0.016, "#.#0"), "v", 1.5, "1.5v")
        ' Example: raw 75 times 0.016 gives "1.20"; the 0.85 limit allows 0.8075 to 0.8925, so
        ' this value is flagged.
        CheckWrite("Voltage Core", Format(vin1 * 0.016, "0.#0"), "v", 0.85, "vcore")
        CheckWrite("Voltage +3.3v", Format(vin2 * 0.016, "#.#0"), "v", 3.3, "3.3v")
        CheckWrite("Voltage +5v", Format(vin3 * 0.0268, "#.#0"), "v", 5, "+5v")
        CheckWrite("Voltage +12v", Format(vin4 * 0.064, "##.#0"), "v", 12, "+12v")
        CheckWrite("Voltage +5vsb", Format(vin7 * 0.0268, "#.#0"), "v", 5, "5vsb")


        CheckWrite("Temperature CPU Core °C", Format(temp1), "t", 90, "CPU Temperature")
        CheckWrite("Temperature System °C", Format(temp2), "t", 85, "System temperature")

        RegWrite("LastUpdate", Now)
    End Sub

    Sub WriteLogFile()
        LogFile = RegRead("LogFileLoc")
        ' A header is written only when the file is new; StreamWriter opened with True then
        ' appends.
        If File.Exists(LogFile) Then
            heading = ""
        Else
            heading = "Date, Time, V1.5, Vcore, V+3.3v, V+5v, V+12v, V5v_sb, CPU temp °C, System temp °C"
        End If
        Dim writer As System.IO.StreamWriter
        writer = New System.IO.StreamWriter(LogFile, True)
        If heading <> "" Then writer.WriteLine(heading)
        writer.Write(Now.Month & "/" & Now.Day & "/" & Now.Year)
        writer.Write(",")
        writer.Write(Now.Hour & ":" & Now.Minute & ":" & Now.Second)
        writer.Write(",")
        ' Values are read back from the registry, so the column order here must match the heading.
        writer.Write(RegRead("Voltage vtt") & ",")
        writer.Write(RegRead("Voltage Core") & ",")
        writer.Write(RegRead("Voltage +3.3v") & ",")
        writer.Write(RegRead("Voltage +5v") & ",")
        writer.Write(RegRead("Voltage +12v") & ",")
        writer.Write(RegRead("Voltage +5vsb") & ",")

        writer.Write(RegRead("Temperature CPU Core °C") & ",")
        writer.Write(RegRead("Temperature System °C"))

        writer.Write(vbCrLf)
        writer.Close()

    End Sub

    Private Sub CheckWrite(ByVal key As String, ByVal data As String, ByVal type As String, ByVal limit As Decimal, ByVal desc As String)
        ' The registry key is written only when the formatted text changed.
        If RegRead(key) <> data Then
            RegWrite(key, data)
        End If

        ''make sure the current voltage is greater than 95% / less than 105% of the expected
        Select Case type
            Case "v"
                If CDec(data) > limit * 1.05# Or CDec(data) < limit * 0.95# Then
                    RegWrite("Out of Range " & desc, data & "  " & Now)
                    RegWrite("Out of Range", "yes")
                End If

            Case "-v"
                ' For negative limits the multipliers swap roles: a limit of -12 allows -12.6 to
                ' -11.4.
                If CDec(data) < limit * 1.05# Or CDec(data) > limit * 0.95# Then
                    RegWrite("Out of Range " & desc, data & "  " & Now)
                    RegWrite("Out of Range", "yes")
                End If


            ' A temperature equal to the limit already counts as out of range.
            Case "t"
                ''make sure the current temperature is less than the limit
                If CDec(data) >= limit Then
                    RegWrite("Out of Range " & desc, data & "  " & Now)
                    RegWrite("Out of Range", "yes")
                End If

            Case "f"
                ''make sure the any fans are running
                If CDec(data) < limit Then
                    RegWrite("Out of Range " & desc, data & "  " & Now)
                    RegWrite("Out of Range", "yes")
                End If


        End Select

    End Sub

End Module
