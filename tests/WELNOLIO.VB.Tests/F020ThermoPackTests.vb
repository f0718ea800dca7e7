Imports WELNOLIO.Host
Imports WELNOLIO.Extensions.PropertyPackages.ThermoPack

''' <summary>
''' 020: the ThermoPack packages on the Host (through the thermopack stand-in module, stubs/thermopack).
''' The example opens the package's editor: with the other editor tests, one at a time (F018).
''' </summary>
<Collection("Windows Forms")>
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
        Dim xml = File.ReadAllText(Path.Combine(Examples(), "020-thermopack.xml")).Replace("020_WELNOLIOExtensionsPropertyPackag/src/bin/Debug/WELNOLIO.Extensions.PropertyPackages.ThermoPack.dll", GetType(ThermoPackPengRobinsonPropertyPackage).Assembly.Location)
        Dim run = Program.Run(xml, Examples(), output)
        Dim text = output.ToString()
        Assert.Contains("Flowsheet calculated: 2 of 2 objects", text)
        Assert.Contains("Vapor Fraction = 0.78271", text)
        Assert.Contains("Temperature = 275.54", text)
        Assert.Contains("K (y/x): Methane 2.568", text)
        Assert.Contains("Editor opened: ""ThermoPack Property Package"" (Editor", text)
        Assert.Contains("ERROR in <Save>: Exception: Thermopack Property Package: Unable to retrieve a valid/active Premium Supporter subscription", text)
        Assert.True(run.Errors = 1, run.Out.ToString())
    End Sub

    ' A compound with no ThermoPack identifier is not supported and its stream does not calculate (before
    ' Python is started: the next package still starts it); SRK gives another dew point than PR78 (275.54 K).
    <Fact>
    Public Sub UnmappedCompoundIsNotSupportedAndSrkDiffers()
        Dim head = "<Host><Plugin>" & GetType(ThermoPackSRKPropertyPackage).Assembly.Location & "</Plugin><Compounds>"
        Dim output As New StringWriter()
        Dim run = Program.Run(head & "Methane, Sodium ion, Water</Compounds><PropertyPackage name='SRK' type='ThermoPackSRKPropertyPackage' />" &
            "<MaterialStream name='Brine' T='300' P='100000' molarflow='1' composition='Methane:0.1, Sodium ion:0.1, Water:0.8' /><Calculate object='Brine' /></Host>",
            Examples(), output)
        Assert.False(DirectCast(run.Flowsheet.PropertyPackages("SRK"), ThermoPackSRKPropertyPackage).SupportsComponent(Nothing))
        Assert.Contains("no ThermoPack identifier", output.ToString())
        Assert.True(run.Errors = 1, run.Out.ToString())
        run = Program.Run(head & "Methane, Ethane, Propane, N-butane</Compounds><PropertyPackage name='SRK' type='ThermoPackSRKPropertyPackage' />" &
            "<MaterialStream name='Dew' P='3000000' VF='1' spec='PVF' molarflow='1' composition='Methane:0.8, Ethane:0.1, Propane:0.06, N-butane:0.04' />" &
            "<Calculate object='Dew' /></Host>", Examples(), New StringWriter())
        Assert.True(run.Errors = 0, run.Out.ToString())
        Dim dew = DirectCast(run.Flowsheet.SimulationObjects("Dew"), WELNOLIO.Thermodynamics.Streams.MaterialStream).GetTemperature()
        Assert.InRange(dew, 265, 285)
        Assert.NotInRange(dew, 275.4, 275.7)
    End Sub

    ' A 90/10 methane-ethane gas stream G at 1 bar on the PR package.
    Private Shared Function MethaneEthaneGas(t As Integer) As HostRun
        Return Program.Run("<Host><Plugin>" & GetType(ThermoPackPengRobinsonPropertyPackage).Assembly.Location & "</Plugin><Compounds>Methane, Ethane</Compounds>" &
            "<PropertyPackage name='PR' type='ThermoPackPengRobinsonPropertyPackage' /><MaterialStream name='G' T='" & t & "' P='100000' molarflow='1' composition='Methane:0.9, Ethane:0.1' package='PR' /><Calculate /></Host>",
            Examples(), New StringWriter())
    End Function

    ' Cv of a gas near the ideal state is Cp less R/M (it was dH/dT divided by R/M: 5.16 for a Cp of 1.91).
    <Fact>
    Public Sub CvIsCpLessROverM()
        Dim run = MethaneEthaneGas(300)
        Dim pp = DirectCast(run.Flowsheet.PropertyPackages("PR"), ThermoPackPengRobinsonPropertyPackage)
        Dim v = WELNOLIO.Thermodynamics.PropertyPackages.Phase.Vapor
        Dim cpLessR = pp.DW_CalcCp_ISOL(v, 300, 100000) - 8.314 / pp.AUX_MMM(v)
        Assert.InRange(pp.DW_CalcCv_ISOL(v, 300, 100000), cpLessR - 0.01, cpLessR + 0.01)
    End Sub

    ' The solid's enthalpy and entropy asked one by one come from the solid route that the phase properties take
    ' (they were the vapour's from thermopack).
    <Fact>
    Public Sub SolidPropertyCallTakesTheSolidRoute()
        Dim run = MethaneEthaneGas(320)
        Dim pp = DirectCast(run.Flowsheet.PropertyPackages("PR"), ThermoPackPengRobinsonPropertyPackage)
        Dim g = DirectCast(run.Flowsheet.SimulationObjects("G"), WELNOLIO.Thermodynamics.Streams.MaterialStream)
        pp.CurrentMaterialStream = g
        For Each c In g.Phases(0).Compounds.Keys
            g.Phases(7).Compounds(c).MoleFraction = g.Phases(0).Compounds(c).MoleFraction
        Next
        Dim s = WELNOLIO.Thermodynamics.PropertyPackages.Phase.Solid, solid = WELNOLIO.Thermodynamics.PropertyPackages.State.Solid
        pp.DW_CalcProp("enthalpy", s)
        pp.DW_CalcProp("entropy", s)
        Assert.Equal(pp.DW_CalcEnthalpy(pp.RET_VMOL(s), 320, 100000, solid), g.Phases(7).Properties.enthalpy.Value)
        Assert.Equal(pp.DW_CalcEntropy(pp.RET_VMOL(s), 320, 100000, solid), g.Phases(7).Properties.entropy.Value)
    End Sub

End Class
