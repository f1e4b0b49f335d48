''' <summary>
''' Polls an embedded controller over I/O ports for temperatures, fan speeds and voltages, stores
''' each value through RegWrite, flags readings outside their limits and, when "File Logging" is
''' "On", appends them as a CSV row. Load650 must run first: it fills in default settings and
''' creates both timers. Timer1 runs the poll every Interval seconds under ReadingLock. Timer2
''' rereads "interval" every 10 seconds and rebuilds Timer1 when it changes. Interval and Timer1 are
''' shared by both timer callbacks.
''' </summary>
Module Module650
    Dim heading, LogFile As String


    Public Sub Load650()

        Try
            ' Interval is zeroed before the read, so a missing or unconvertible "interval" value
            ' leaves 0, which the check below treats as a first run and fills in defaults.
            Interval = 0
            Interval = RegRead("interval")
        Catch
        End Try


        If Interval = 0 Then
            Interval = 5
            RegWrite("interval", 5)
            RegWrite("Model", "650")
            RegWrite("Temperature CPU °C MAX", "100")
            RegWrite("Temperature System °C MAX", "85")
            RegWrite("File Logging", "Off")
            RegWrite("LogFileLoc", Myfolder & "\Health Log File " & Environment.UserName & ".csv")
        End If

        Timer1Delegate = New System.Threading.TimerCallback(AddressOf Timer1Handler)
        Timer2Delegate = New System.Threading.TimerCallback(AddressOf Timer2Handler)
        ' A due time of 0 makes both timers fire at once.
        Timer1 = New System.Threading.Timer(Timer1Delegate, Nothing, 0, Interval * 1000)
        Timer2 = New System.Threading.Timer(Timer2Delegate, Nothing, 0, 10000)
    End Sub

    Private Sub Timer1Handler(ByVal state As Object)
        ' Holding ReadingLock keeps a poll from overlapping other holders of the lock, so the log
        ' row below reads back the values this same pass stored.
        SyncLock ReadingLock
            WriteRegValues()
            Try
                If RegRead("File Logging") = "On" Then
                    WriteLogFile()
                End If
            Catch          ' a log file that cannot be written (locked, or its folder gone) misses this row
            End Try
        End SyncLock
    End Sub
    Private Sub Timer2Handler(ByVal state As Object)
        Dim intervalRead As Integer
        intervalRead = RegRead("interval")
        ' A new timer is needed because the period is set at creation. A stored value of 0 gives
        ' period 0, which makes System.Threading.Timer fire only once.
        If intervalRead = Interval Then Exit Sub
        Interval = intervalRead
        Timer1.Dispose()
        Timer1 = New System.Threading.Timer(Timer1Delegate, Nothing, 0, Interval * 1000)
    End Sub


    Function Read_WPC8763_EC(ByVal index As Byte) As Byte
        ' Sends &H80 to port &H66, waits for the status bit of value 2 to clear, writes the index
        ' to &H62, waits for the bit of value 1 to set, then reads &H62. If either wait passes
        ' 8912 tries, the function returns 0.
        Outp(&H66, &H80)
        Dim i As Integer = 0
        Do Until (Inp(&H66) And 2) = 0
            i += 1
            If i > 8912 Then Exit Function
        Loop
        Outp(&H62, index)
        i = 0
        Do Until (Inp(&H66) And 1) = 1
            i += 1
            If i > 8912 Then Exit Function
        Loop
        Read_WPC8763_EC = Inp(&H62)
    End Function

    Function Write_WPC8763_EC(ByVal index As Byte, ByVal data As Byte) As Byte
        Dim i As Integer = 0
        ' Same handshake with &H81, sending index then data. The return value is never assigned,
        ' so it is always 0.
        Outp(&H66, &H81)
        Dim j As Integer = 0
        Do While j <= 8192
            If (Inp(&H66) And 2) = 0 Then
                Outp(&H62, index)
                GoTo 10
            End If
            j += 1
        Loop
        Exit Function
10:
        j = 0
        Do While j <= 8192
            If (Inp(&H66) And 2) = 0 Then
                Outp(&H62, data)
                GoTo 20
            End If
            j += 1
        Loop
        Exit Function

20:
        Do Until (Inp(&H66) And 2) = 0
            i += 1
            If i > 8192 Then Exit Do
        Loop
    End Function

    Private Sub WriteRegValues()

        ' Reset on every pass, so "yes" reflects only this pass, while each "Out of Range " plus
        ' description entry keeps its last time.
        RegWrite("Out of Range", "no")
        CheckWrite("Temperature CPU Core °C", Read_WPC8763_EC(&HB2), "t", 100, "CPU Temperature")
        CheckWrite("Temperature System °C", Read_WPC8763_EC(&HB4), "t", 85, "System temperature")
        ' A reading of 255 is stored as "Off". Otherwise RPM is 1350000 / (2 × reading), so 135
        ' gives 1350000 / 270 = 5000.
        If Read_WPC8763_EC(&HB3) = 255 Then
            CheckWrite("Fan1 RPM", "Off", "f", 6000, "Fan 1 RPM")
        Else
            CheckWrite("Fan1 RPM", Format(1350000 / (Read_WPC8763_EC(&HB3) * 2), "0"), "f", 1000, "Fan 1 RPM")
        End If
        If Read_WPC8763_EC(&HB5) = 255 Then
            CheckWrite("Fan2 RPM", "Off", "f", 6000, "Fan 2 RPM")
        Else
            CheckWrite("Fan2 RPM", Format(1350000 / (Read_WPC8763_EC(&HB5) * 2), "0"), "f", 1000, "Fan 2 RPM")
        End If
        CheckWrite("Voltage Core", Format(CDec(Read_WPC8763_EC(&HB0) * 0.008), "#.##0"), "v", 1.08, "Voltage core")
        ' Scaled as reading × 3.3 / 256 × 2, so 194 gives 5.0016, formatted "5.00".
        CheckWrite("Voltage +5v", Format(CDec(Read_WPC8763_EC(&HA0) * 3.3 / 256) * 2, "#.#0"), "v", 5, "Voltage +5v")
        CheckWrite("Voltage +3.3v", Format(CDec(Read_WPC8763_EC(&HA1) * 3.3 / 256), "#.#0"), "v", 3.3, "Voltage 3.3v")
        CheckWrite("Voltage +3.3vSB", Format(CDec(Read_WPC8763_EC(&HA2) * 3.3 / 256), "#.#0"), "v", 3.3, "Voltage standby 3.3v")
        ' Scaled ×11, so 135 gives 19.14, formatted "19.1".
        CheckWrite("Voltage Power Supply", Format(CDec(Read_WPC8763_EC(&HA3) * 3.3 / 256) * 11, "##.0"), "v", 19, "Voltage power supply")

        RegWrite("LastUpdate", Now)

    End Sub

    Sub WriteLogFile()


        LogFile = RegRead("LogFileLoc")
        ' The heading is written only when the file does not exist yet. StreamWriter with True
        ' appends to an existing file.
        If System.IO.File.Exists(LogFile) Then
            heading = ""
        Else
            heading = "Date, Time, CPU temp °C, System temp °C, Fan 1 RPM, Fan 2 RPM, Vcore, V+5v, V+3.3v,  V+3.3sb, VDC "
        End If
        Dim file As IO.StreamWriter
        file = New IO.StreamWriter(LogFile, True)
        If heading <> "" Then
            file.WriteLine(heading)
        End If
        ' Date and time fields are unpadded, so 9:05:03 is written as 9:5:3.
        file.Write(Now().Month & "/" & Now().Day & "/" & Now().Year)
        file.Write(",")
        file.Write(Now().Hour & ":" & Now().Minute & ":" & Now().Second)
        file.Write(",")

        file.Write(RegRead("Temperature CPU Core °C") & ",")
        file.Write(RegRead("Temperature System °C") & ",")
        file.Write(RegRead("Fan1 RPM") & ",")
        file.Write(RegRead("Fan2 RPM") & ",")
        file.Write(RegRead("Voltage Core") & ",")
        file.Write(RegRead("Voltage +5v") & ",")
        file.Write(RegRead("Voltage +3.3v") & ",")
        file.Write(RegRead("Voltage +3.3vSB") & ",")
        file.Write(RegRead("Voltage Power Supply"))

        file.Write(vbNewLine)
        file.Close()
    End Sub

    Private Sub CheckWrite(ByVal key As String, ByVal data As String, ByVal type As String, ByVal limit As Decimal, ByVal desc As String)
        ' The value is written only when it changed.
        If RegRead(key) <> data Then
            RegWrite(key, data)
        End If
        Select Case type
            Case "v"
                ' Uses a ±5% band, so a limit of 5 accepts 4.75 to 5.25.
                If CDec(data) > limit * 1.05 Or CDec(data) < limit * 0.95 Then
                    RegWrite("Out of Range " & desc, data & "  " & Now)
                    RegWrite("Out of Range", "yes")
                End If
            Case "-v"
                If CDec(data) < limit * 1.05 Or CDec(data) > limit * 0.95 Then
                    RegWrite("Out of Range " & desc, data & "  " & Now)
                    RegWrite("Out of Range", "yes")
                End If
            Case "t"
                If CDec(data) >= limit Then
                    RegWrite("Out of Range " & desc, data & "  " & Now)
                    RegWrite("Out of Range", "yes")
                End If
            ' This case never converts data, so the "Off" text for fans is accepted.
            Case "f"
                'take no action yes, loading may push over limit
        End Select

    End Sub

End Module
