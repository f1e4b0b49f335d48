Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Microsoft.Win32
Imports J2_Health_Controller

''' <summary>
''' The board the tests run on: its settings in the registry, its chip registers (set through the
''' inpout32 stand-in's ports) and the controller's board monitors.
''' </summary>
Module Board
    Sub ClearSettings()
        Registry.CurrentUser.DeleteSubKeyTree("software\NORVORA Health", False)
    End Sub

    ''' <summary>A stored value as text, or Nothing.</summary>
    Function Setting(ByVal name As String) As String
        Dim key = Registry.CurrentUser.OpenSubKey("software\NORVORA Health")
        Return If(key Is Nothing, Nothing, key.GetValue(name)?.ToString())
    End Function

    Function Settings(ByVal ParamArray names As String()) As String()
        Return names.Select(AddressOf Setting).ToArray()
    End Function

    Sub SetRegister(ByVal indexPort As Integer, ByVal dataPort As Integer, ByVal index As Integer, ByVal value As Integer)
        Module1.Outp(indexPort, index)
        Module1.Outp(dataPort, value)
    End Sub

    ''' <summary>The hardware monitor's registers at &amp;H295/&amp;H296, from the first index on.</summary>
    Sub SetMonitor(ByVal first As Integer, ByVal ParamArray values As Integer())
        For i = 0 To values.Length - 1
            SetRegister(&H295, &H296, first + i, values(i))
        Next
    End Sub

    ''' <summary>A 520/560 board: the Super I/O gives the monitor's base &amp;H290, the monitor VTT 1.50,
    ''' core 0.85, +3.3v 3.30, +5v 5.01, +12v 12.03, 5v standby 4.98, CPU 45 and system 38.</summary>
    Sub Use520Board()
        UseTable("POS", "CN700-8237", "CPU")
        SetRegister(&H2E, &H2F, &H60, &H2)
        SetRegister(&H2E, &H2F, &H61, &H90)
        SetMonitor(&H20, 94, 53, 206, 187, 188, 0, 0, 186, 0, 45, 38)
    End Sub

    ''' <summary>A 580 board: voltages +3.3v 3.30, +5v 5.00, +12v 12.04, -5v 4.99, 5v standby 5.01,
    ''' battery 3.30, core 1.12; the -12v register, temperatures and fan count as given.</summary>
    Sub Use580Board(ByVal minus12v As Integer, ByVal cpu As Integer, ByVal system As Integer, ByVal fanCount As Integer)
        UseTable("POS", "i852GM", "CPU")
        SetMonitor(&H60, 70, 70, 206, 187, 198, minus12v, 219)
        SetMonitor(&H50, 204, 206)
        SetRegister(&H503, &H505, &H30, cpu)
        SetRegister(&H503, &H505, &H1, system)
        SetRegister(&H503, &H505, &H21, fanCount)
    End Sub

    Sub WaitUntil(ByVal done As Func(Of Boolean), Optional ByVal seconds As Integer = 15)
        Dim limit = Now.AddSeconds(seconds)
        Do Until done()
            If Now > limit Then Throw New TimeoutException()
            Thread.Sleep(100)
            Windows.Forms.Application.DoEvents()
        Loop
    End Sub

    ''' <summary>Starts the monitor of the model DMI reports, as Main does, and waits for its first pass.</summary>
    Sub StartMonitor()
        Module1.StartUp()
        WaitUntil(Function() Setting("LastUpdate") IsNot Nothing)
    End Sub

    ''' <summary>Waits for the running monitor's next pass.</summary>
    Sub NextPass()
        Registry.CurrentUser.CreateSubKey("software\NORVORA Health").DeleteValue("LastUpdate", False)
        WaitUntil(Function() Setting("LastUpdate") IsNot Nothing)
    End Sub

    ''' <summary>The install folder that build.sh fills, under the checkout.</summary>
    Friend ReadOnly Install As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../c:/program files/j2 retail systems/health"))

    ''' <summary>Starts the controller as a program of its own, on a board's table from the install
    ''' folder and the given ports file, with its settings under home.</summary>
    Function StartController(ByVal board As String, ByVal ports As String, ByVal home As String) As Process
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(Install, "J2HealthController.exe") & """") With {.UseShellExecute = False, .WorkingDirectory = Path.Combine(Install, "../../../..")}
        start.EnvironmentVariables("HOME") = home
        start.EnvironmentVariables("INPOUT32_PORTS") = ports
        start.EnvironmentVariables("SMBIOS_TABLE") = Path.Combine(Install, "boards", board & ".smbios")
        Return Process.Start(start)
    End Function

    ''' <summary>Where the registry stand-in keeps the settings of a program whose HOME is home.</summary>
    Function SettingsFolder(ByVal home As String) As String
        Return Path.Combine(home, ".config/registry/HKEY_CURRENT_USER/software/norvora health")
    End Function

    ''' <summary>The running processes whose HOME is home.</summary>
    Function ProcessesOf(ByVal home As String) As Integer()
        Dim ids As New List(Of Integer)
        For Each folder In Directory.GetDirectories("/proc")
            Try
                If File.ReadAllText(Path.Combine(folder, "environ")).Contains("HOME=" & home & vbNullChar) Then ids.Add(CInt(Path.GetFileName(folder)))
            Catch
            End Try
        Next
        Return ids.ToArray()
    End Function

    ''' <summary>Stops every board monitor's timers, so that no pass runs into the next test.</summary>
    Sub StopMonitors()
        For Each type In GetType(Module1).Assembly.GetTypes()
            For Each field In type.GetFields(BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
                If field.FieldType Is GetType(Timer) Then CType(field.GetValue(Nothing), Timer)?.Dispose()
            Next
        Next
        Thread.Sleep(1000)
    End Sub
End Module
