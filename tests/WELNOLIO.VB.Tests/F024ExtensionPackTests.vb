Imports WELNOLIO.Host
Imports WELNOLIO.Thermodynamics.Streams
Imports WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary
Imports WELNOLIO.UnitOperations.ExtensionPack

''' <summary>
''' 024: the Energy Stream Switch, the Thermo Property Editor and the Material Stream Mapper through the
''' Host, as in examples/024-extension-pack.xml.
''' </summary>
<Collection("Windows Forms")>
Public Class F024ExtensionPackTests

    ''' <summary>
    ''' Every script loads the extension assembly as a plugin ahead of the body, so the three unit
    ''' types resolve by their type names.
    ''' </summary>
    Private Shared Function Run(body As String) As HostRun
        Return Program.Run("<Host><Plugin>" & GetType(EnergyStreamSwitch).Assembly.Location & "</Plugin>" & body & "</Host>",
                           AppDomain.CurrentDomain.BaseDirectory, New StringWriter())
    End Function

    ''' <summary>
    ''' Returns Object, so callers either assign it to a typed variable or, as Flows does, read
    ''' members late-bound.
    ''' </summary>
    Private Shared Function Obj(r As HostRun, name As String) As Object
        Return r.Flowsheet.SimulationObjects(name)
    End Function

    ''' <summary>Q-In (kW) into ESW; outlet 1 is Q-A, outlet 2 is Q-B.</summary>
    Private Shared Function Switch(flow As Double, expression As String, Optional steps As String = "<Calculate/>") As HostRun
        ' The expression goes into an XML attribute, so callers must write < and > as &lt; and
        ' &gt;. The inlet flow is in kW. Port 0 feeds Q-A and port 1 feeds Q-B.
        Return Run("<EnergyStream name='Q-In' flow='" & flow & "'/><EnergyStream name='Q-A'/><EnergyStream name='Q-B'/>" &
                   "<UnitOperation name='ESW' type='EnergyStreamSwitch'><Set path='Expression' value='" & expression & "'/></UnitOperation>" &
                   "<Connect from='Q-In' to='ESW'/><Connect from='ESW' to='Q-A' fromPort='0'/><Connect from='ESW' to='Q-B' fromPort='1'/>" & steps)
    End Function

    ''' <summary>
    ''' The values are nullable, so an outlet that was never given a flow reads Nothing rather than
    ''' 0.
    ''' </summary>
    Private Shared Function Flows(r As HostRun) As Double?()
        Return {Obj(r, "Q-A").EnergyFlow, Obj(r, "Q-B").EnergyFlow}
    End Function

    ''' <summary>Water, methanol and ethanol with the four parameter packages (and the ideal one, which has
    ''' none); Source into TPV, TPV into Target.</summary>
    Private Shared Function Editor(Optional steps As String = "") As HostRun
        ' Ethanol is zero in Source but still forms pairs with the other two compounds. Each
        ' Property name reads 'package: compound / compound: parameter' and is written through TPV
        ' into that package's model.
        Return Run("<Compounds>Water, Methanol, Ethanol</Compounds><PropertyPackage name='Ideal'/>" &
                   "<PropertyPackage name='PR-1' type='PengRobinsonPropertyPackage'/><PropertyPackage name='NRTL-1' type='NRTLPropertyPackage'/>" &
                   "<PropertyPackage name='UNIQUAC-1' type='UNIQUACPropertyPackage'/><PropertyPackage name='Wilson-1' type='WilsonPropertyPackage'/>" &
                   "<MaterialStream name='Source' T='300' P='101325' massflow='1' composition='Water:0.5, Methanol:0.5, Ethanol:0' package='Ideal'/>" &
                   "<MaterialStream name='Target' package='Ideal'/><UnitOperation name='TPV' type='ThermoPropertyEditor'>" &
                   "<Property name='PR-1: Water / Methanol: kij' value='-0.0778'/><Property name='NRTL-1: Water / Methanol: alpha12' value='0.2994'/>" &
                   "<Property name='UNIQUAC-1: Methanol / Ethanol: B21' value='1.5'/><Property name='Wilson-1: Water / Ethanol: A21' value='950'/></UnitOperation>" &
                   "<Connect from='Source' to='TPV'/><Connect from='TPV' to='Target'/>" & steps)
    End Function

    ''' <summary>A water-methanol-ethanol liquid (2 kg/s) into MSMAP, which loads examples/024-mapper-settings.xml.</summary>
    Private Shared Function Mapper(Optional settings As String = "", Optional steps As String = "<Calculate/>") As HostRun
        ' The Load comes before settings, so any Set or Invoke passed in settings overrides the
        ' values read from the settings file.
        Return Run("<Compounds>Water, Methanol, Ethanol</Compounds><PropertyPackage name='Ideal'/>" &
                   "<MaterialStream name='Liquid' T='300' P='101325' massflow='2' composition='Water:0.5, Methanol:0.3, Ethanol:0.2'/>" &
                   "<MaterialStream name='Mapped'/><UnitOperation name='MSMAP' type='MaterialStreamMapper'/>" &
                   "<Load object='MSMAP' file='examples/024-mapper-settings.xml'/>" & settings &
                   "<Connect from='Liquid' to='MSMAP'/><Connect from='MSMAP' to='Mapped'/>" & steps)
    End Function

    <Fact>
    Public Sub SwitchRoutesTheInletByTheExpression()
        ' This decodes to "HF > 100 AND Sqrt(HF) < 20", which is true only for 100 < HF < 400.
        Const expr = "HF &gt; 100 AND Sqrt(HF) &lt; 20"
        ' 150 passes both tests and goes wholly to Q-A. 50 fails the first test. 500 fails the
        ' second, since Sqrt(500) = 22.4. Both failures send everything to Q-B.
        Assert.Equal({150, 0}, Flows(Switch(150, expr)))
        Assert.Equal({0, 50}, Flows(Switch(50, expr)))
        Assert.Equal({0, 500}, Flows(Switch(500, expr)))
        ' An expression that does not compile is reported; the outlets keep what they had.
        Dim r = Switch(150, "HF &gt;")
        ' Item2 of each flowsheet message holds its text.
        Assert.Contains(r.Flowsheet.Messages, Function(m) m.Item2.StartsWith("Failed to parse expression: "))
        Assert.Equal({Nothing, Nothing}, Flows(r))
    End Sub

    <Fact>
    Public Sub SwitchDeCalculateClearsBothOutlets()
        ' DeCalculate after a successful calculation sets both outlets back to Nothing and is not
        ' counted as an error.
        Dim r = Switch(150, "HF &gt; 100", "<Calculate/><Invoke object='ESW' method='DeCalculate'/>")
        Assert.True(r.Errors = 0, r.Out.ToString())
        Assert.Equal({Nothing, Nothing}, Flows(r))
    End Sub

    <Fact>
    Public Sub ThermoPropertyEditorClonesByJSONAfterItsEditorWasShown()
        ' The editor opens and closes without keepOpen, and CloneJSON must still give a
        ' ThermoPropertyEditor.
        Dim tpv As ThermoPropertyEditor = Obj(Editor("<Editor object='TPV'/>"), "TPV")
        Assert.IsType(Of ThermoPropertyEditor)(tpv.CloneJSON())
    End Sub

    <Fact>
    Public Sub ThermoPropertyEditorListsWritesAndReadsTheBinaryParametersAndCalculateAsksForASubscription()
        Dim r = Editor("<Calculate/>")
        Dim tpv As ThermoPropertyEditor = Obj(r, "TPV")
        ' Three pairs of the selected compounds: kij, seven NRTL, six UNIQUAC and two Wilson parameters each.
        Dim names = tpv.GetProperties(Interfaces.Enums.PropertyType.ALL)
        ' The three pairs are water-methanol, water-ethanol and methanol-ethanol, at 16 names
        ' each, so 48 names.
        Assert.Equal(3 * (1 + 7 + 6 + 2), names.Length)
        Assert.Equal("PR-1: Water / Methanol: kij", names(0))
        Assert.Contains("NRTL-1: Methanol / Ethanol: alpha12", names)
        Dim pp = r.Flowsheet.PropertyPackages
        Assert.Equal(-0.0778, CType(pp("PR-1").GetModel(), PengRobinson).InteractionParameters("Water")("Methanol").kij)
        Assert.Equal(0.2994, CType(pp("NRTL-1").GetModel(), NRTL).InteractionParameters("Water")("Methanol").alpha12)
        Assert.Equal(1.5, CType(pp("UNIQUAC-1").GetModel(), UNIQUAC).InteractionParameters("Methanol")("Ethanol").B21)
        ' Index 1 of the Wilson BIPs holds A21: the 950 written to A21 shows up there, while A12,
        ' never written, reads back as 0.
        Assert.Equal(950.0, CType(pp("Wilson-1").GetModel(), Thermodynamics.WilsonModel).BIPs("Water")("Ethanol")(1))
        Assert.Equal(950.0, tpv.GetPropertyValue("Wilson-1: Water / Ethanol: A21"))
        Assert.Equal(0.0, tpv.GetPropertyValue("Wilson-1: Water / Ethanol: A12"))
        Assert.Equal(-0.0778, tpv.GetPropertyValue("PR-1: Water / Methanol: kij"))

        ' The only error is the refused Calculate, so Target is never written by TPV.
        Assert.True(r.Errors = 1, r.Out.ToString())
        Assert.Equal("Unable to retrieve a valid/active Premium Supporter subscription. Please check your credentials and try again.", tpv.ErrorMessage)
        Dim target As MaterialStream = Obj(r, "Target")
        Assert.False(target.Calculated)
        ' Behind the check: the target becomes the source.
        tpv.GetOutletMaterialStream(0).Assign(tpv.GetInletMaterialStream(0))
        target.Calculate()
        Assert.Equal(1.0, target.GetMassFlow(), 12)
        Assert.Equal(300.0, target.GetTemperature(), 9)
    End Sub

    <Fact>
    Public Sub MapperCopiesTheStreamAndAppliesTheOverridesAndMappings()
        Dim r = Mapper()
        Assert.True(r.Errors = 0, r.Out.ToString())
        Dim src As MaterialStream = Obj(r, "Liquid"), outlet As MaterialStream = Obj(r, "Mapped")
        ' 323.15 K and 200000 Pa come from the loaded settings file.
        Assert.Equal(323.15, outlet.GetTemperature(), 9)
        Assert.Equal(200000, outlet.GetPressure(), 9)
        ' Methanol at 50 % of the source's; ethanol's source flow moved onto water (after the 3600 kg/h total).
        Assert.Equal(0.5 * src.GetCompoundMassFlow("Methanol"), outlet.GetCompoundMassFlow("Methanol"), 9)
        Assert.Equal(src.GetCompoundMassFlow("Ethanol"), outlet.GetCompoundMassFlow("Water"), 9)
        Assert.Equal(0, outlet.GetCompoundMassFlow("Ethanol"))

        ' Compound flows by mass and by mole in their units, over the total flow.
        Dim m As MaterialStreamMapper = Obj(r, "MSMAP")
        m.CompoundMaps.Clear()
        m.CompoundAmountOverrides.Clear()
        m.CompoundAmountOverrides.Add(New CompoundAmountOverride With {.Compound = "Water", .OverrideValue = 720, .Units = "kg/h"})
        m.CompoundAmountOverrides.Add(New CompoundAmountOverride With {.Compound = "Ethanol", .OverrideType = CompoundAmountOverrideType.MolarFlow, .OverrideValue = 18, .Units = "kmol/h"})
        ' The lists were changed directly on the object, so the flowsheet is re-solved explicitly.
        r.Flowsheet.RequestCalculation()
        Assert.Equal(0.2, outlet.GetCompoundMassFlow("Water"), 9)
        Assert.Equal(5.0, outlet.Phases(0).Compounds("Ethanol").MolarFlow.Value, 9)
        Assert.Equal(src.GetCompoundMassFlow("Methanol") / 2, outlet.GetCompoundMassFlow("Methanol"), 9)

        ' The total flow by volume and by mole, the composition kept; the flash spec override.
        Dim noCompounds = "<Invoke object='MSMAP' path='CompoundMaps' method='Clear'/><Invoke object='MSMAP' path='CompoundAmountOverrides' method='Clear'/>"
        ' 3.6 m3/h is 3.6 / 3600 = 0.001 m3/s. Only the total is overridden, so the overall
        ' composition must equal the source's.
        r = Mapper(noCompounds & "<Set object='MSMAP' path='OverrideFlowType' value='Volumetric_Flow'/><Set object='MSMAP' path='OverrideFlowValue' value='3.6'/>" &
                   "<Set object='MSMAP' path='OverrideFlowUnits' value='m3/h'/>")
        outlet = Obj(r, "Mapped")
        Assert.Equal(0.001, outlet.GetVolumetricFlow(), 12)
        Assert.Equal(CType(Obj(r, "Liquid"), MaterialStream).GetOverallComposition(), outlet.GetOverallComposition())
        ' 36 kmol/h is 10 mol/s. With temperature and pressure overrides off and a PH flash spec,
        ' the outlet flashes at the source's pressure and enthalpy, which gives back 300 K.
        r = Mapper(noCompounds & "<Set object='MSMAP' path='OverrideFlowType' value='Molar_Flow'/><Set object='MSMAP' path='OverrideFlowValue' value='36'/>" &
                   "<Set object='MSMAP' path='OverrideFlowUnits' value='kmol/h'/><Set object='MSMAP' path='OverrideTemperature' value='False'/>" &
                   "<Set object='MSMAP' path='OverridePressure' value='False'/><Set object='MSMAP' path='OverrideFlashSpec' value='True'/><Set object='MSMAP' path='OverrideFlashSpecValue' value='Pressure_and_Enthalpy'/>")
        outlet = Obj(r, "Mapped")
        Assert.Equal(10.0, outlet.GetMolarFlow(), 9)
        Assert.Equal("PH", outlet.FlashSpec)
        Assert.Equal(300.0, outlet.GetTemperature(), 6)
    End Sub

    Private Shared Function Labels(c As System.Windows.Forms.Control) As IEnumerable(Of String)
        ' Collects the Text of every Label in the control tree, descending only into controls that
        ' are not Labels.
        Return c.Controls.Cast(Of System.Windows.Forms.Control)().SelectMany(Function(x) If(TypeOf x Is System.Windows.Forms.Label, {x.Text}, Labels(x)))
    End Function

    <Fact>
    Public Sub EditorsOpenAndAnEditChangesTheResult()
        ' An editor left open shows the status of a calculation run after it opened.
        Dim open = "<Editor object='{0}' keepOpen='true'/><Calculate/>"
        ' open makes each editor stay open before Calculate runs, so its status label must show
        ' the result of that later calculation.
        Dim esw As EnergyStreamSwitch = Obj(Switch(150, "HF &gt; 100", String.Format(open, "ESW")), "ESW")
        Dim msmap As MaterialStreamMapper = Obj(Mapper("", String.Format(open, "MSMAP")), "MSMAP")
        Dim tpv As ThermoPropertyEditor = Obj(Editor(String.Format(open, "TPV")), "TPV")
        Assert.Contains(Labels(esw.EditForm), Function(t) t.StartsWith("Calculated ("))
        Assert.Contains(Labels(msmap.EditForm), Function(t) t.StartsWith("Calculated ("))
        Assert.Contains(Labels(tpv.EditForm), Function(t) t.StartsWith("Error (Unable to retrieve"))
        ' The editors from the three runs are still open and belong to the whole process, so they
        ' are closed before the next runs.
        Editors.CloseAll(Nothing)

        Dim png = Path.Combine(Path.GetTempPath(), "f024-")
        ' Changing the expression to HF < 100 through the grid sends the 150 kW to Q-B instead.
        Dim r = Switch(150, "HF &gt; 100", "<Calculate/><Editor object='ESW' png='" & png & "esw.png' keepOpen='true'/>" &
                       "<EditorInput control='gridInput' row='Expression' value='HF &lt; 100'/><CloseEditors/>")
        Assert.True(r.Errors = 0, r.Out.ToString())
        Assert.Equal({0, 150}, Flows(r))

        ' No Calculate runs here; the grid edit alone must reach the NRTL model.
        r = Editor("<Editor object='TPV' png='" & png & "tpv.png' keepOpen='true'/>" &
                   "<EditorInput control='gridInput' row='NRTL-1: Water / Ethanol: A12' value='-12.5'/><CloseEditors/>")
        Assert.Equal(-12.5, CType(r.Flowsheet.PropertyPackages("NRTL-1").GetModel(), NRTL).InteractionParameters("Water")("Ethanol").A12)

        ' With Override Temperature off, the outlet keeps the source's 300 K. Methanol at 360 kg/h
        ' is 0.1 kg/s. Mapping Ethanol to (none) keeps ethanol on the outlet rather than moving it
        ' onto another compound.
        r = Mapper("", "<Calculate/><Editor object='MSMAP' png='" & png & "msmap.png' keepOpen='true'/>" &
                   "<EditorInput control='gridInput' row='Override Temperature' value='False'/>" &
                   "<EditorInput control='gridInput' row='Methanol: Override' value='Mass Flow'/>" &
                   "<EditorInput control='gridInput' row='Methanol: Value' value='360'/><EditorInput control='gridInput' row='Methanol: Units' value='kg/h'/>" &
                   "<EditorInput control='gridInput' row='Ethanol: Map To' value='(none)'/><CloseEditors/>")
        Assert.True(r.Errors = 0, r.Out.ToString())
        Dim outlet As MaterialStream = Obj(r, "Mapped")
        Assert.Equal(300.0, outlet.GetTemperature(), 9)
        Assert.Equal(0.1, outlet.GetCompoundMassFlow("Methanol"), 9)
        Assert.True(outlet.GetCompoundMassFlow("Ethanol") > 0.3)
        ' Each editor wrote a PNG of over 1000 bytes.
        For Each f In {"esw", "tpv", "msmap"}
            Assert.True(New FileInfo(png & f & ".png").Length > 1000)
        Next
    End Sub

    <Fact>
    Public Sub SavingAsksForASubscriptionSerializedDataLoadsAndIconsDraw()
        ' The refused Save is the run's single error.
        Dim r = Switch(150, "HF &gt; 100", "<Calculate/><Save object='ESW'/>")
        Assert.True(r.Errors = 1, r.Out.ToString())
        Dim esw As EnergyStreamSwitch = Obj(r, "ESW")
        ' CloneXML throws the subscription message, yet XMLSerializer.Serialize and LoadData still
        ' round-trip the object. The expression reads back with a literal '>'.
        Dim ex = Assert.Throws(Of Exception)(Function() esw.CloneXML())
        Assert.Contains("higher level WELNOLIO Patreon subscription", ex.Message)
        Dim copy As New EnergyStreamSwitch()
        Assert.True(copy.LoadData(XMLSerializer.XMLSerializer.Serialize(esw)))
        Assert.Equal("HF > 100", copy.Expression)

        r = Mapper("", "<Save object='MSMAP'/>")
        Assert.True(r.Errors = 1, r.Out.ToString())
        Dim m As MaterialStreamMapper = Obj(r, "MSMAP")
        Assert.Throws(Of Exception)(Function() m.SaveData())

        ' All three icons are 40 pixels wide, and the byte form begins with the PNG's 0x89 byte.
        Dim icons = {esw.GetIconBitmap(), m.GetIconBitmap(), New ThermoPropertyEditor().GetIconBitmap()}
        Assert.All(icons, Sub(i) Assert.Equal(40, CType(i, System.Drawing.Bitmap).Width))
        Assert.Equal(&H89, esw.GetIconBitmapBytes()(0))
        Dim draw = Path.Combine(Path.GetTempPath(), "f024-msmap-draw.png")
        ' Drawing the unit on the flowsheet gives no errors and writes the file.
        Assert.Equal(0, Mapper("", "<Draw object='MSMAP' png='" & draw & "'/>").Errors)
        Assert.True(File.Exists(draw))
    End Sub

End Class
