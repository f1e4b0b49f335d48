''' <summary>
''' Builds SMBIOS tables with the tests' UseTable, Probe, Fan and Entry helpers and checks what
''' DMI.DMI makes of them: the model it picks, and the id, minimum, maximum and reading it lists for
''' each probe. Each test sets its table before it creates the DMI.DMI it queries.
''' </summary>
Public Class DmiTests
    ''' <summary>
    ''' The board name decides first (C94 gives 225 even with POS 680), then the system name, then
    ''' an Atom processor; anything else gives 650.
    ''' </summary>
    <Theory>
    <InlineData("POS", "C94-A", "CPU", "225")>
    <InlineData("POS", "C92-A", "CPU", "680")>
    <InlineData("POS", "i852GM", "CPU", "580")>
    <InlineData("POS", "CN700-8237", "CPU", "520")>
    <InlineData("POS", "945GSE", "CPU", "615")>
    <InlineData("POS 680", "X", "CPU", "680")>
    <InlineData("POS 480", "X", "CPU", "680")>
    <InlineData("POS 485", "X", "CPU", "680")>
    <InlineData("POS 225", "X", "CPU", "225")>
    <InlineData("LC POS", "X", "CPU", "225")>
    <InlineData("POS 425", "X", "CPU", "225")>
    <InlineData("POS 625", "X", "CPU", "225")>
    <InlineData("POS", "X", "Intel(R) Atom(TM)", "630")>
    <InlineData("POS", "X", "CPU", "650")>
    <InlineData("POS 680", "C94", "Atom", "225")>
    <InlineData("POS 680", Nothing, "CPU", "680")>
    Public Sub ModelFollowsBoardThenSystemThenProcessor(ByVal system As String, ByVal board As String, ByVal processor As String, ByVal model As String)
        UseTable(system, board, processor)
        Assert.Equal(model, New DMI.DMI().GetModel())
    End Sub

    <Fact>
    Public Sub ModelFromASystemEntryWithoutSkuAndFamily()
        ' The system entry ends after its wake-up type (length 25), as before SMBIOS 2.4.
        Dim systemBody(20) As Byte
        ' Body bytes 0 and 1 are the string numbers of the maker and the product, so the product
        ' reads as POS 680; type 127 ends the table.
        systemBody(0) = 1 : systemBody(1) = 2
        UseTable(Entry(1, 1, systemBody, "NORVORA", "POS 680").Concat(Entry(127, 2, {})).ToArray())
        Assert.Equal("680", New DMI.DMI().GetModel())
    End Sub

    <Fact>
    Public Sub ProbesListIdMinimumMaximumReading()
        UseTable("POS", "X", "CPU", Probe(26, 5, 800, 1500, 1200), Fan(63, 3000), Probe(28, 9, 0, 900, 455), Probe(26, 7, 3135, 3465, 3312))
        Dim dmi As New DMI.DMI()
        ' Voltages in thousandths come back in volts (800 as 0.8), temperatures in tenths in
        ' degrees (455 as 45.5).
        Assert.Equal(New Object() {CByte(5), 0.8, 1.5, 1.2, CByte(7), 3.135, 3.465, 3.312}, dmi.GetVoltage().ToArray())
        Assert.Equal(New Object() {CByte(63), 3000.0}, dmi.GetFanSpeed().ToArray())
        Assert.Equal(New Object() {CByte(9), 0.0, 90.0, 45.5}, dmi.GetTemperature().ToArray())
    End Sub

    <Fact>
    Public Sub ProbesReadSignedValuesAndUnknownAsNaN()
        ' Values are 16-bit two's complement: 52936 - 65536 = -12600, giving -12.6, and 65486
        ' gives -5.0; &H8000 reads as NaN.
        UseTable("POS", "X", "CPU", Probe(26, 4, 52936, 54136, 53536), Probe(28, 9, 65486, &H8000, 65511))
        Dim dmi As New DMI.DMI()
        Assert.Equal(New Object() {CByte(4), -12.6, -11.4, -12.0}, dmi.GetVoltage().ToArray())
        Assert.Equal(New Object() {CByte(9), -5.0, Double.NaN, -2.5}, dmi.GetTemperature().ToArray())
    End Sub

    ''' <summary>An entry of the given type and body (hex bytes) and strings ("|" between them) before a probe.</summary>
    <Theory>
    <InlineData(10, "85-01-86-02", "Video|Sound")>
    <InlineData(12, "03", "Jumper 1|Jumper 2|Jumper 3")>
    <InlineData(22, "01-02-03-04-05-02-00-00-00-00-06-00-00-00-00-00-07-00-00-00-00-00", "Bay|Maker|Today|42|Pack|1.1|LiIon")>
    <InlineData(40, "01-06-10-00-04-01-00", "Extra")>
    Public Sub EntriesWithSeveralStringsLeaveTheProbeAfterThemIntact(ByVal type As Byte, ByVal body As String, ByVal strings As String)
        ' The probe after this entry must read whole, so every string of this entry has to be
        ' skipped first.
        UseTable("POS", "X", "CPU", Entry(type, 9, body.Split("-"c).Select(Function(b) Convert.ToByte(b, 16)).ToArray(), strings.Split("|"c)),
                 Probe(26, 5, 800, 1500, 1200))
        Assert.Equal(New Object() {CByte(5), 0.8, 1.5, 1.2}, New DMI.DMI().GetVoltage().ToArray())
    End Sub
End Class
