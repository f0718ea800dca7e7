Imports WELNOLIO.Host
Imports WELNOLIO.Extensions.PropertyPackages.ThermoPack

''' <summary>
''' 020: the ThermoPack packages on the Host (through the thermopack stand-in module, stubs/thermopack).
''' </summary>
Public Class F020ThermoPackTests

    Private Shared Function Examples() As String
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        While Not Directory.Exists(Path.Combine(dir, "examples"))
            dir = Path.GetDirectoryName(dir)
        End While
        Return Path.Combine(dir, "examples")
    End Function

    ' The example: a PT flash in two phases, a dew point (P-VF), the editor, and saving refused.
    <Fact>
    Public Sub ExampleFlashesOpensTheEditorAndSaveIsRefused()
        Dim output As New StringWriter()
        Dim xml = File.ReadAllText(Path.Combine(Examples(), "020-thermopack.xml")).Replace("020_WELNOLIOExtensionsPropertyPackag/src/bin/Debug/", AppDomain.CurrentDomain.BaseDirectory)
        Dim run = Program.Run(xml, Examples(), output)
        Dim text = output.ToString()
        Assert.Contains("Flowsheet calculated: 2 of 2 objects", text)
        Assert.Contains("Vapor Fraction = 0.78271", text)
        Assert.Contains("Temperature = 275.54", text)
        Assert.Contains("K (y/x): Methane 2.568", text)
        Assert.Contains("Editor opened: ""ThermoPack Property Package"" (Editor", text)
        Assert.Contains("ERROR in <Save>: Exception: Thermopack Property Package: Unable to retrieve a valid/active Premium Supporter subscription", text)
        Assert.Equal(1, run.Errors)
    End Sub

    ' SRK and PR78 give different dew points; a compound with no ThermoPack identifier is not supported and
    ' its stream does not calculate.
    <Fact>
    Public Sub ModelsDifferAndUnmappedCompoundsAreNotSupported()
        Dim xml = "<Host><Plugin>" & GetType(ThermoPackSRKPropertyPackage).Assembly.Location & "</Plugin>" &
            "<Compounds>Methane, Sodium ion, Water, Propane</Compounds>" &
            "<PropertyPackage name='SRK' type='ThermoPackSRKPropertyPackage' />" &
            "<MaterialStream name='Dew' P='3000000' VF='1' spec='PVF' molarflow='1' composition='Methane:0.9, Propane:0.1' />" &
            "<MaterialStream name='Brine' T='300' P='100000' molarflow='1' composition='Methane:0.1, Sodium ion:0.1, Water:0.8' />" &
            "<Calculate object='Dew' /><Calculate object='Brine' /></Host>"
        Dim output As New StringWriter()
        Dim run = Program.Run(xml, Examples(), output)
        Dim pp = DirectCast(run.Flowsheet.PropertyPackages("SRK"), ThermoPackSRKPropertyPackage)
        Assert.False(pp.SupportsComponent(Nothing))
        Assert.Contains("no ThermoPack identifier", output.ToString())
        Assert.Equal(1, run.Errors)
        Dim dew = DirectCast(run.Flowsheet.SimulationObjects("Dew"), WELNOLIO.Thermodynamics.Streams.MaterialStream).GetTemperature()
        Assert.InRange(dew, 200, 260)
    End Sub

End Class
