Imports System.Globalization
Imports WELNOLIO.Host
Imports WELNOLIO.Thermodynamics.Streams
Imports WELNOLIO.UnitOperations.RestrictionOrifice

''' <summary>
''' 018: the Restriction Orifice through the Host on a natural-gas feed (10 bar, 300 K, 1 kg/s) in a 2-inch
''' line with a 2 bar permanent drop, as in examples/018-restriction-orifice.xml. The classes whose tests
''' open editors share one collection: the Host's editors and Windows Forms run one at a time (two editors
''' at once also crashed the test host: fontconfig, under Mono's System.Drawing, asserted in FcFontSetMatch).
''' </summary>
<Collection("Windows Forms")>
Public Class F018RestrictionOrificeTests

    ''' <summary>
    ''' Builds a one-unit Host script. The feed (300 K, 1000000 Pa, 1 kg/s) goes into RO, which has
    ''' a 0.0525 m pipe and a 200000 Pa permanent drop. Port 0 goes to Out1 and port 1 to Out2. The
    ''' settings text is spliced inside the UnitOperation element, so it can add or override
    ''' properties. The steps text comes after the Connect elements, so RO is fully wired before any
    ''' Calculate runs.
    ''' </summary>
    Private Shared Function Run(settings As String, Optional steps As String = "<Calculate/>", Optional feed As String = "Methane:0.9, Ethane:0.1, Water:0") As HostRun
        Dim xml = "<Host><Plugin>" & GetType(RestrictionOrifice).Assembly.Location & "</Plugin>" &
            "<Compounds>Methane, Ethane, Water</Compounds><PropertyPackage name='Ideal'/>" &
            "<MaterialStream name='Feed' T='300' P='1000000' massflow='1' composition='" & feed & "'/>" &
            "<MaterialStream name='Out1'/><MaterialStream name='Out2'/>" &
            "<UnitOperation name='RO' type='RestrictionOrifice'><Property name='Pipe Internal Diameter' value='0.0525'/>" &
            "<Property name='Permanent Pressure Drop' value='200000'/>" & settings & "</UnitOperation>" &
            "<Connect from='Feed' to='RO'/><Connect from='RO' to='Out1' fromPort='0'/><Connect from='RO' to='Out2' fromPort='1'/>" &
            steps & "</Host>"
        ' A fresh StringWriter collects the run's log, which every assert passes as its failure
        ' message through r.Out.
        Return Program.Run(xml, AppDomain.CurrentDomain.BaseDirectory, New StringWriter())
    End Function

    ''' <summary>
    ''' Looks the object up by name and casts it; an object of another type makes CType throw
    ''' instead of returning Nothing.
    ''' </summary>
    Private Shared Function Ro(r As HostRun, Optional name As String = "RO") As RestrictionOrifice
        Return CType(r.Flowsheet.SimulationObjects(name), RestrictionOrifice)
    End Function

    Private Shared Function S(r As HostRun, name As String) As MaterialStream
        Return CType(r.Flowsheet.SimulationObjects(name), MaterialStream)
    End Function

    ''' <summary>Re = 4 m / (pi d mu) with the feed's gas viscosity.</summary>
    Private Shared Function Reynolds(r As HostRun, massFlow As Double, d As Double) As Double
        ' Phases(2) supplies the feed's gas viscosity. Callers compare this value with the unit's
        ' Reynolds number as a ratio, so the check is relative to the magnitude and does not
        ' depend on the units' scale.
        Return 4 * massFlow / (Math.PI * d * S(r, "Feed").Phases(2).Properties.viscosity.Value)
    End Function

    <Fact>
    Public Sub SizingGivesTheDiameterAndFlowModeTheFlowWithBothOutlets()
        ' Nothing sets SizingMode here, unlike the second run, so RO sizes the bore for 0.4 of the
        ' 1 kg/s feed.
        Dim r = Run("<Property name='Mass Flow Rate' value='0.4'/>")
        Assert.True(r.Errors = 0, r.Out.ToString())
        Dim o = Ro(r)
        Dim rho = S(r, "Feed").Phases(2).Properties.density.Value
        Assert.Equal(o.OrificeDiameter / 0.0525, o.Beta, 0.000001)
        ' PressureDrop is the differential across the orifice: the 200000 Pa permanent drop
        ' divided by 1 - beta^2. For example, beta 0.5 gives 200000 / 0.75 = 266667 Pa.
        Assert.Equal(200000 / (1 - o.Beta ^ 2), o.PressureDrop, 6)
        ' The diameter solves Q = (pi d^2 / 4) Y C sqrt(2 dP / rho) with C and Y at that diameter.
        Assert.Equal(0.4 / rho, Math.PI * o.OrificeDiameter ^ 2 / 4 * o.Y * o.C * Math.Sqrt(2 * o.PressureDrop / rho), 0.000001)
        Assert.Equal(1.0, Reynolds(r, 0.4, o.OrificeDiameter) / o.Reynolds, 0.00001)
        Assert.InRange(o.C, 0.6, 0.62)
        ' Reader-Harris/Gallagher (corner taps); the small-pipe term takes the 52.5 mm pipe bore, not the orifice.
        Dim b = o.Beta, re = o.Reynolds
        ' The last term converts the 52.5 mm bore to inches (52.5 / 25.4 = 2.067), so it is 0.011
        ' (0.75 - b) times 0.733. The other terms use beta and Reynolds as reported by the unit.
        Assert.Equal(0.5961 + 0.0261 * b ^ 2 - 0.216 * b ^ 8 + 0.000521 * (1000000.0 * b / re) ^ 0.7 +
                     (0.0188 + 0.0063 * (19000 * b / re) ^ 0.8) * b ^ 3.5 * (1000000.0 / re) ^ 0.3 +
                     0.011 * (0.75 - b) * (2.8 - 52.5 / 25.4), o.C, 9)
        Assert.InRange(o.Y, 0.93, 0.94)
        ' Port 0 carries the specified 0.4 kg/s at the feed pressure less the permanent drop
        ' (1000000 - 200000 = 800000 Pa). Port 1 carries the other 0.6 kg/s at the untouched feed
        ' pressure.
        Assert.Equal(0.4, S(r, "Out1").GetMassFlow(), 9)
        Assert.Equal(800000, S(r, "Out1").GetPressure(), 6)
        Assert.Equal(0.6, S(r, "Out2").GetMassFlow(), 9)
        Assert.Equal(1000000, S(r, "Out2").GetPressure(), 6)
        Assert.True(S(r, "Out1").Calculated AndAlso S(r, "Out2").Calculated)

        ' Through the orifice just sized, flow mode gives that flow back, and Reynolds of that flow
        ' (not of the first guess, half the feed).
        Dim d = o.OrificeDiameter
        ' The "R" format with the invariant culture keeps every digit and a '.' decimal point, so
        ' flow mode sees exactly the sized diameter and should return 0.4 kg/s.
        r = Run("<Set path='SizingMode' value='False'/><Property name='Orifice Diameter' value='" & d.ToString("R", CultureInfo.InvariantCulture) & "'/>")
        Assert.True(r.Errors = 0, r.Out.ToString())
        Assert.Equal(0.4, Ro(r).MassFlowRate, 0.00001)
        Assert.Equal(1.0, Reynolds(r, Ro(r).MassFlowRate, d) / Ro(r).Reynolds, 0.00001)
        Assert.Equal(Ro(r).MassFlowRate, S(r, "Out1").GetMassFlow(), 12)
        Assert.Equal(1 - Ro(r).MassFlowRate, S(r, "Out2").GetMassFlow(), 12)
    End Sub

    <Fact>
    Public Sub LiquidFeedAndFlowAboveTheFeedGiveTheCodesErrors()
        ' Pure water at 300 K and 10 bar is liquid, so the unit refuses it as its single error and
        ' Out1 stays uncalculated.
        Dim r = Run("<Property name='Mass Flow Rate' value='0.4'/>", feed:="Methane:0, Ethane:0, Water:1")
        Assert.True(r.Errors = 1, r.Out.ToString())
        Assert.Equal("Inlet stream must be 100% gas", Ro(r).ErrorMessage)
        Assert.False(S(r, "Out1").Calculated)
        ' Asking 2 kg/s from a 1 kg/s feed trips the flow check.
        r = Run("<Property name='Mass Flow Rate' value='2'/>")
        Assert.Equal("Calculated/Specified flow rate is higher than feed flow rate, please adjust parameters", Ro(r).ErrorMessage)
    End Sub

    <Fact>
    Public Sub EditorOpensAndAnEditResizesTheOrifice()
        Dim png = Path.Combine(Path.GetTempPath(), "f018-editor.png")
        ' keepOpen leaves the editor open, so EditorInput can type 0.2 into the 'Mass Flow Rate'
        ' row of gridInput before CloseEditors. The edit then re-sizes RO.
        Dim r = Run("<Property name='Mass Flow Rate' value='0.4'/>",
                    "<Calculate/><Editor object='RO' png='" & png & "' keepOpen='true'/>" &
                    "<EditorInput control='gridInput' row='Mass Flow Rate' value='0.2'/><CloseEditors/>")
        Assert.True(r.Errors = 0, r.Out.ToString())
        ' A PNG over 1000 bytes is taken as a sign that the editor actually drew.
        Assert.True(New FileInfo(png).Length > 1000)
        Assert.Equal(0.2, Ro(r).MassFlowRate)
        Assert.Equal(0.2, S(r, "Out1").GetMassFlow(), 9)
        ' Half the flow needs a smaller bore than the 0.4 kg/s size.
        Assert.InRange(Ro(r).OrificeDiameter, 0.01, 0.02)
    End Sub

    <Fact>
    Public Sub AfterTheEditorClosedTheFlowsheetSolvesAndCloneJSONWorks()
        ' Without keepOpen the editor has closed before the property change, and the second
        ' Calculate must still solve.
        Dim r = Run("<Property name='Mass Flow Rate' value='0.4'/>",
                    "<Calculate/><Editor object='RO'/><Property object='RO' name='Permanent Pressure Drop' value='250000'/><Calculate/>")
        Assert.True(r.Errors = 0, r.Out.ToString())
        Assert.Equal(Ro(r).OrificeDiameter, CType(Ro(r).CloneJSON(), RestrictionOrifice).OrificeDiameter)
    End Sub

    <Fact>
    Public Sub SavedDataLoadsIntoAnotherOrificeAndTheIconDraws()
        Dim file = Path.Combine(Path.GetTempPath(), "f018-ro.xml")
        Dim r = Run("<Property name='Mass Flow Rate' value='0.4'/>",
                    "<Calculate/><Save object='RO' file='" & file & "'/><UnitOperation name='RO2' type='RestrictionOrifice'/><Load object='RO2' file='" & file & "'/>")
        Assert.True(r.Errors = 0, r.Out.ToString())
        Assert.Equal(Ro(r).OrificeDiameter, Ro(r, "RO2").OrificeDiameter)
        Assert.Equal(0.0525, Ro(r, "RO2").PipeInternalDiameter)
        Assert.Equal(Ro(r).C, CType(Ro(r).CloneXML(), RestrictionOrifice).C)
        ' The icon is 64 pixels wide. The bytes start with the PNG signature, 0x89 followed by
        ' 'P', 'N', 'G'.
        Assert.Equal(64, CType(Ro(r).GetIconBitmap(), System.Drawing.Bitmap).Width)
        Dim png = Ro(r).GetIconBitmapBytes()
        Assert.Equal({&H89, AscW("P"c), AscW("N"c), AscW("G"c)}, png.Take(4).Select(Function(b) CInt(b)))
    End Sub

End Class
