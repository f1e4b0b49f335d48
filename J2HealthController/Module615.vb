''' <summary>
''' Polls a hardware monitor chip through I/O ports and publishes scaled voltages to the registry.
''' Load615 switches on the monitor with configuration-port writes, seeds registry defaults when no
''' interval is stored, and starts two timers. Timer1 runs godoit every Interval seconds: it reads
''' six raw counts into the module fields, then WriteRegValues converts and range-checks them and
''' WriteLogFile optionally appends a CSV row. Because the fields are shared between these steps,
''' the read must come before the write on every tick. Timer2 watches the stored interval and
''' rebuilds Timer1 when it changes.
''' </summary>
Module Module615
    Dim vin0 As Long
    Dim vin1 As Long
    Dim vin2 As Long
    Dim vcc As Long
    Dim avcc As Long
    Dim cpucore As Long
    Dim heading As String
    Dim LogFile As String
    Sub Load615()

        Dim hwaddress As Byte = &H4E
        Outp(hwaddress, &H87) 'unlock chip
        Outp(hwaddress, &H87)
        Outp(hwaddress, &H7)
        Outp(hwaddress + 1, &HB)
        Outp(hwaddress, &HAA)  'enable hw monitor
        Get615_630Voltages()
        System.Threading.Thread.Sleep(5000)
        Get615_630Voltages()
        Try
            ' Interval is zeroed first so that a missing or non-numeric setting, which makes the
            ' read or its conversion throw, leaves 0 and falls into the defaults below.
            Interval = 0
            Interval = RegRead("interval")
        Catch : End Try
        If Interval = 0 Then
            Interval = 5
            RegWrite("Model", "615")
            RegWrite("interval", 5)
            RegWrite("Voltage Core MAX", "1.2")
            RegWrite("Voltage Core MIN", "0.90")
            RegWrite("File Logging", "Off")
            RegWrite("LogFileLoc", Myfolder & "\Health Log File " & Environment.UserName & ".csv")
        End If

        Timer1Delegate = New System.Threading.TimerCallback(AddressOf Timer1Handler)
        Timer2Delegate = New System.Threading.TimerCallback(AddressOf Timer2Handler)
        Timer1 = New System.Threading.Timer(Timer1Delegate, Nothing, 0, Interval * 1000)
        Timer2 = New System.Threading.Timer(Timer2Delegate, Nothing, 0, 10000)

    End Sub
    Private Sub Get615_630Voltages()
        ' Each pair writes a register index to port 0x295 and reads its value from 0x296, so the
        ' write must come directly before its read.
        Outp(&H295, 32)
        cpucore = Inp(&H296)
        Outp(&H295, 33)
        vin0 = Inp(&H296)
        Outp(&H295, 34)
        avcc = Inp(&H296)
        Outp(&H295, 35)
        vcc = Inp(&H296)
        Outp(&H295, 36)
        vin1 = Inp(&H296)
        Outp(&H295, 37)
        vin2 = Inp(&H296)
    End Sub

    Private Sub WriteRegValues()

        ' The overall flag is cleared on every pass and set again by CheckWrite only when a rail
        ' fails, so it describes the latest reading alone.
        RegWrite("Out of Range", "no")

        ' A core count of 150 gives 150 * 0.008 = 1.2, which is stored as 1.20.
        CheckWrite("Voltage Core", Format((cpucore * 0.008), "0.#0"), "vc", 1.2D, "1.2v")
        CheckWrite("Voltage +12v", Format((vin0 * 0.13043), "##.#0"), "v", 12, "+12v")
        CheckWrite("Voltage avcc", Format((avcc * 0.03311), "#.#0"), "v", 5, "+5v")
        CheckWrite("Voltage +5v", Format((vcc * 0.03378), "#.#0"), "v", 5, "+5v")
        CheckWrite("Voltage +3.3v", Format((vin1 * 0.02845), "#.#0"), "v3.3", 3.3D, "+3.3v")
        CheckWrite("Voltage +2.5v", Format((vin2 * 0.0119), "#.#0"), "v", 2.5D, "+2.5v")
        RegWrite("LastUpdate", Now)
    End Sub

    Public Sub WriteLogFile()
        LogFile = RegRead("LogFileLoc")
        If System.IO.File.Exists(LogFile) Then
            heading = ""
        Else
            heading = "Date, Time, Vcore, V+12v, Vaccv, V+5v, V+3.3v, +2.5v"
        End If

        Dim myrecord As IO.StreamWriter = New IO.StreamWriter(LogFile, True)

        If Not heading = "" Then
            myrecord.WriteLine(heading)
        End If

        ' Date and time parts are not zero-padded, so 9:05:03 is written as 9:5:3.
        myrecord.Write(Now.Month & "/" & Now.Day & "/" & Now.Year)
        myrecord.Write(",")
        myrecord.Write(Now.Hour & ":" & Now.Minute & ":" & Now.Second)
        myrecord.Write(",")

        myrecord.Write(RegRead("Voltage Core") & ",")
        myrecord.Write(RegRead("Voltage +12v") & ",")
        myrecord.Write(RegRead("Voltage avcc") & ",")
        myrecord.Write(RegRead("Voltage +5v") & ",")
        myrecord.Write(RegRead("Voltage +3.3v") & ",")
        myrecord.Write(RegRead("Voltage +2.5v") & ",")

        myrecord.Write(vbCrLf)
        myrecord.Close()

    End Sub
    Private Sub godoit()
        Get615_630Voltages()
        WriteRegValues()
        Try
            If RegRead("File Logging") = "On" Then WriteLogFile()
        Catch          ' a log file that cannot be written (locked, or its folder gone) misses this row
        End Try
    End Sub
    Private Sub Timer1Handler(ByVal state As Object)
        ' ReadingLock keeps a slow tick from overlapping the next one's port access and field
        ' updates.
        SyncLock ReadingLock
            godoit()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Stores data only when it differs from the registry value, then tests it against a band
    ''' chosen by type. With v the band is 95 to 105 percent, so 12 gives 11.4 to 12.6. With vc it
    ''' is 75 to 105 percent, so 1.2 gives 0.90 to 1.26. A failing value is recorded with the time
    ''' under Out of Range desc.
    ''' </summary>
    Private Sub CheckWrite(ByVal key As String, ByVal data As String, ByVal type As String, ByVal limit As Decimal, ByVal desc As String)
        If RegRead(key) <> data Then
            RegWrite(key, data)
        End If
        Select Case type
            Case "v"
                If CDec(data) > limit * 1.05 Or CDec(data) < limit * 0.95 Then
                    RegWrite("Out of Range " & desc, data & "  " & Now)
                    RegWrite("Out of Range", "yes")
                End If
            Case "vc"
                If CDec(data) > limit * 1.05 Or CDec(data) < limit * 0.75 Then
                    RegWrite("Out of Range " & desc, data & "  " & Now)
                    RegWrite("Out of Range", "yes")
                End If
            Case "v3.3"
                If CDec(data) > limit * 1.05 Or CDec(data) < limit * 0.95 Then
                    If CDbl(data) > 5 Then Exit Sub
                    RegWrite("Out of Range " & desc, data & "  " & Now)
                    RegWrite("Out of Range", "yes")
                End If
            Case "-v"
                If CDec(data) < limit * 1.05 Or CDec(data) > limit * 0.95 Then
                    RegWrite("Out of Range " & desc, data & "  " & Now)
                    RegWrite("Out of Range", "yes")
                End If
        End Select
    End Sub

    Private Sub Timer2Handler(ByVal state As Object)
        ' The interval is re-read every 10 seconds. When it changes, the new Timer1 starts with
        ' due time 0, so a reading happens at once. A stored 0 gives a period of 0, and the timer
        ' then fires only once.
        Dim newinterval As Integer = RegRead("interval")
        If newinterval <> Interval Then
            Interval = newinterval
            Timer1.Dispose()
            Timer1 = New System.Threading.Timer(Timer1Delegate, Nothing, 0, Interval * 1000)
        End If
    End Sub

End Module
