Imports System.IO
Imports J2_Health_Controller

''' <summary>
''' The controller's board monitors, started as Main starts them, on data of the tests' making.
''' </summary>
Public Class MonitorTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of this class for every test, so each test starts from cleared
    ''' settings. Monitors that read an unset value then fall back to their defaults, as the 650
    ''' test shows with interval 5 and CPU maximum 100.
    ''' </summary>
    Public Sub New()
        ClearSettings()
    End Sub

    ''' <summary>
    ''' xUnit disposes each instance after its test, so the monitors a test starts are stopped
    ''' before the next test sets up its own board and settings.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        StopMonitors()
    End Sub

    <Fact>
    Public Sub Monitor225ReadsDmiProbes()
        ' Probe readings and limits are stored in thousandths of a volt and tenths of a degree.
        ' Reading 1200 is reported as "1.2" and 385 as "38.5". Minimum 800 becomes "Voltage Core
        ' MIN" "0.8", and maximum 12600 becomes "12.6".
        UseTable("LC-225", "X", "CPU", Probe(26, 5, 800, 1500, 1200), Probe(26, 7, 3135, 3465, 3312), Probe(26, 8, 4750, 5250, 5040),
                 Probe(26, 6, 11400, 12600, 12100), Probe(28, 9, 0, 900, 450), Probe(28, 10, 0, 850, 385))
        StartMonitor()
        ' Settings returns the values of the named settings in the order the names are given.
        ' Nothing stands for a setting that was never written.
        Assert.Equal({"225/425/625", "0.8", "12.6", "90"}, Settings("Model", "Voltage Core MIN", "Voltage 12v MAX", "Temperature CPU Core °C MAX"))
        Assert.Equal({"1.2", "3.312", "5.04", "12.1", "45", "38.5", "no"},
                     Settings("Voltage Core", "Voltage +3.3v", "Voltage +5v", "Voltage +12v", "Temperature CPU Core °C", "Temperature System °C", "Out of Range"))
    End Sub

    <Fact>
    Public Sub Monitor520ReadsTheSuperIoHardwareMonitor()
        Use520Board()
        StartMonitor()
        Assert.Equal("520/560", Setting("Model"))
        Assert.Equal({"1.50", "0.85", "3.30", "5.01", "12.03", "4.98", "45", "38", "no"},
                     Settings("Voltage vtt", "Voltage Core", "Voltage +3.3v", "Voltage +5v", "Voltage +12v", "Voltage +5vsb", "Temperature CPU Core °C", "Temperature System °C", "Out of Range"))
    End Sub

    <Fact>
    Public Sub Monitor580ReadsTheHardwareMonitorAndSmbus()
        ' The second and third arguments come back as the CPU and system temperatures, 47 and 36.
        ' The fourth gives a fan reading of 2457 here and 1998 at 246.
        Use580Board(35, 47, 36, 200)
        StartMonitor()
        Assert.Equal("580", Setting("Model"))
        Assert.Equal({"3.30", "5.00", "12.04", "-12.06", "-4.99", "5.01", "3.30", "1.12", "47", "36", "2457", "no"},
                     Settings("Voltage +3.3v", "Voltage +5v", "Voltage +12v", "Voltage -12v", "Voltage -5v", "Voltage +5vsb", "Voltage Battery", "Voltage Core",
                              "Temperature CPU Core °C", "Temperature System °C", "Fan1 RPM", "Out of Range"))
    End Sub

    <Theory>
    <InlineData("945GSE", "CPU", "615")>
    <InlineData("X", "Intel(R) Atom(TM)", "630")>
    Public Sub Monitor615And630ReadTheHardwareMonitor(ByVal board As String, ByVal processor As String, ByVal model As String)
        ' Both boards get the same monitor values. The model comes from the board name "945GSE" in
        ' one case and from the "Intel(R) Atom(TM)" processor name in the other.
        UseTable("POS", board, processor)
        SetMonitor(32, 150, 92, 151, 148, 116, 210)
        StartMonitor()
        Assert.Equal(model, Setting("Model"))
        Assert.Equal({"1.20", "12.00", "5.00", "5.00", "3.30", "2.50", "no"},
                     Settings("Voltage Core", "Voltage +12v", "Voltage avcc", "Voltage +5v", "Voltage +3.3v", "Voltage +2.5v", "Out of Range"))
    End Sub

    <Fact>
    Public Sub Monitor650ReadsTheEmbeddedControllerAndWritesFirstStartDefaults()
        ' No probes or monitor values are set. The first start writes the 650 defaults because the
        ' constructor left no settings.
        UseTable("POS", "X", "CPU")
        StartMonitor()
        Assert.Equal({"650", "5", "100", "Off"}, Settings("Model", "interval", "Temperature CPU °C MAX", "File Logging"))
        Assert.EndsWith(".csv", Setting("LogFileLoc"))
        ' The overall flag is "yes" only because the 21.3 power-supply reading is flagged. Every
        ' other reading here is in range.
        Assert.Equal({"45", "38", "5000", "Off", "1.080", "5.00", "3.29", "3.29", "21.3", "yes"},
                     Settings("Temperature CPU Core °C", "Temperature System °C", "Fan1 RPM", "Fan2 RPM", "Voltage Core", "Voltage +5v", "Voltage +3.3v",
                              "Voltage +3.3vSB", "Voltage Power Supply", "Out of Range"))
        ' An out-of-range entry starts with the reading followed by two spaces. The assertions
        ' below match entries on that prefix.
        Assert.StartsWith("21.3  ", Setting("Out of Range Voltage power supply"))
    End Sub

    <Fact>
    Public Sub Monitor680ReadsDmiProbesUnderEitherId()
        UseTable("POS 680", "X", "CPU", Probe(26, 13, 800, 1500, 1150), Probe(26, 74, 3135, 3465, 3300), Probe(26, 16, 3135, 3465, 3280),
                 Probe(26, 19, 11400, 12600, 12050), Fan(63, 3000), Fan(34, 2500), Probe(28, 60, 0, 900, 480), Probe(28, 31, 0, 850, 365))
        StartMonitor()
        Assert.Equal({"680/480/485", "3.135", "85"}, Settings("Model", "Voltage 3.3vSB MIN", "Temperature System °C MAX"))
        Assert.Equal({"1.15", "3.3", "3.28", "12.05", "3000", "2500", "48", "36.5", "no"},
                     Settings("Voltage Core", "Voltage +3.3v", "Voltage +3.3vSB", "Voltage +12v", "Fan1 RPM", "Fan2 RPM", "Temperature CPU Core °C", "Temperature System °C", "Out of Range"))
    End Sub

    <Fact>
    Public Sub VoltageBandsAndTheFlagResetOnEveryPass()
        UseTable("POS", "945GSE", "CPU")
        RegWrite("interval", 1)
        ' Core 0.95 is inside "vc" (-25% to +5%), +12v 12.65 outside "v" (5%), +3.3v 5.41 above 5 is never flagged.
        SetMonitor(32, 119, 97, 151, 148, 190, 210)
        StartMonitor()
        Assert.Equal({"yes", Nothing, Nothing}, Settings("Out of Range", "Out of Range 1.2v", "Out of Range +3.3v"))
        Assert.StartsWith("12.65  ", Setting("Out of Range +12v"))
        ' Core 0.88 is below "vc", +3.3v 2.85 below "v3.3".
        SetMonitor(32, 110, 92, 151, 148, 100, 210)
        ' A reading that comes back into range does not clear its own entry. This second pass
        ' therefore adds the core and +3.3v entries and leaves the +12v one in place.
        NextPass()
        Assert.StartsWith("0.88  ", Setting("Out of Range 1.2v"))
        Assert.StartsWith("2.85  ", Setting("Out of Range +3.3v"))
        SetMonitor(32, 150, 92, 151, 148, 116, 210)
        NextPass()
        ' The overall flag is recalculated on every pass and returns to "no" when nothing is out
        ' of range. The per-reading entries from earlier passes stay set.
        Assert.Equal("no", Setting("Out of Range"))
        Assert.NotNull(Setting("Out of Range +12v"))
    End Sub

    <Fact>
    Public Sub NegativeVoltageTemperatureAndFanLimits()
        RegWrite("interval", 60)
        ' -12v reads -10.34 (band -12.6 to -11.4), the CPU is at its limit of 90, the system just
        ' under 85, the fan at 1998 RPM under 2000.
        Use580Board(30, 90, 84, 246)
        StartMonitor()
        Assert.StartsWith("-10.34  ", Setting("Out of Range -12v"))
        Assert.StartsWith("90  ", Setting("Out of Range CPU Temperature"))
        Assert.StartsWith("1998  ", Setting("Out of Range Fan Speed"))
        ' System 84 is under its 85 limit and -5v is inside its band, so neither gets an entry.
        Assert.Equal({Nothing, Nothing, Nothing}, Settings("Out of Range System temperature", "Out of Range -5v", "Model"))
    End Sub

    <Fact>
    Public Sub DmiProbesAreFlaggedOutsideTheirOwnLimits()
        RegWrite("interval", 60)
        ' Core under its minimum, the CPU at its maximum (flagged only above), the system above.
        UseTable("POS 680", "X", "CPU", Probe(26, 57, 800, 1500, 700), Probe(28, 60, 0, 900, 900), Probe(28, 86, 0, 850, 860))
        StartMonitor()
        Assert.Equal("yes", Setting("Out of Range"))
        Assert.StartsWith("0.7  ", Setting("Out of Range Voltage Core"))
        Assert.StartsWith("86  ", Setting("Out of Range System Temperature"))
        Assert.Null(Setting("Out of Range CPU Core Temperature"))
    End Sub

    <Fact>
    Public Sub LogGetsItsHeadingOnlyWhenNew()
        ' A fresh GUID name makes sure the log does not exist yet, so the monitor has to write the
        ' heading.
        Dim log As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".csv")
        Use520Board()
        RegWrite("interval", 1)
        RegWrite("File Logging", "On")
        RegWrite("LogFileLoc", log)
        StartMonitor()
        ' The wait needs three lines: the heading and two readings. That proves a second append
        ' added no further heading.
        WaitUntil(Function() File.Exists(log) AndAlso File.ReadAllLines(log).Length >= 3)
        Dim lines = File.ReadAllLines(log)
        Assert.Equal("Date, Time, V1.5, Vcore, V+3.3v, V+5v, V+12v, V5v_sb, CPU temp °C, System temp °C", lines(0))
        Assert.EndsWith(",1.50,0.85,3.30,5.01,12.03,4.98,45,38", lines(2))
        Assert.Single(lines, Function(line) line.StartsWith("Date"))
    End Sub

    <Fact>
    Public Sub ReadingsGoOnWhenTheLogCannotBeWritten()
        UseTable("POS", "945GSE", "CPU")
        SetMonitor(32, 150, 92, 151, 148, 116, 210)
        RegWrite("interval", 1)
        RegWrite("File Logging", "On")
        ' The GUID folder is never created, so every write to the log fails. The +12v reading must
        ' still be stored.
        RegWrite("LogFileLoc", Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString(), "log.csv"))
        StartMonitor()
        NextPass()
        Assert.Equal("12.00", Setting("Voltage +12v"))
    End Sub

    <Fact>
    Public Sub SmbusDeviceErrorEndsTheTransaction()
        ' The SMBus status reads a device error on every transaction.
        Dim ports = Path.GetTempFileName()
        ' The copy of the 580 port values differs from the installed one only in the line for port
        ' 0x500.
        File.WriteAllLines(ports, File.ReadAllLines(Path.Combine(Install, "boards/580.ports")).Select(Function(l) If(l.StartsWith("0x500 "), "0x500 6", l)))
        Dim home = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Dim controller = StartController("580", ports, home)
        Try
            ' The lastupdate file only appears once a pass has finished, which shows the SMBus
            ' error did not stall the controller. The Finally block kills the process even when
            ' the wait fails.
            WaitUntil(Function() File.Exists(Path.Combine(SettingsFolder(home), "lastupdate")))
        Finally
            controller.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub FailedPassRestartsTheControllerOnce()
        ' Logging on, into a folder that is not there, fails each pass of the 225 board's monitor.
        Dim home = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Dim settings = SettingsFolder(home)
        Directory.CreateDirectory(settings)
        ' The settings are written as files before the controller starts, so the first pass
        ' already logs into the missing folder.
        File.WriteAllText(Path.Combine(settings, "interval"), "1")
        File.WriteAllText(Path.Combine(settings, "file logging"), "On")
        File.WriteAllText(Path.Combine(settings, "logfileloc"), Path.Combine(home, "logs", "log.csv"))
        StartController("225", "", home)
        ' At interval 1 about six passes fail in this time. Counting the processes then shows how
        ' many restarts those failures caused.
        Threading.Thread.Sleep(6000)
        Dim running = ProcessesOf(home).Length
        ' With the folder there the next pass goes through, and the restarts end.
        Directory.CreateDirectory(Path.Combine(home, "logs"))
        Threading.Thread.Sleep(3000)
        ' Every process started under this home is killed before the assert, so a failing count
        ' leaves none running.
        For Each id In ProcessesOf(home)
            Process.GetProcessById(id).Kill()
        Next
        ' One or two processes means the first process plus at most the one restart.
        Assert.InRange(running, 1, 2)
    End Sub

    <Fact>
    Public Sub ChangeIntervalReachesTheRunningMonitor()
        Use580Board(35, 47, 36, 200)
        RegWrite("interval", 5)
        StartMonitor()
        Dim keypad As New ChangeInterval.FormKeyPad2
        keypad.Show()
        ' The keypad writes the interval setting at once, as the next assert shows. The running
        ' monitor only takes the new value when its current wait ends, which is why WaitUntil is
        ' given a longer limit.
        Press(keypad, "2", "OK")
        Assert.Equal("2", Setting("interval"))
        WaitUntil(Function() Module1.Interval = 2, 12)
        ' The reading that was due and the one the change starts at once run one after the other.
        NextPass()
        Assert.Equal("2457", Setting("Fan1 RPM"))
    End Sub
End Class
