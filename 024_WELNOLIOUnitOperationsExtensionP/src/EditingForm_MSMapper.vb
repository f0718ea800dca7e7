Imports WELNOLIO.Interfaces.Enums
Imports WELNOLIO.ExtensionMethods

''' <summary>
''' The Material Stream Mapper editor: the flow, temperature, pressure and flash-spec overrides, then per
''' compound its amount override (type, value, units) and the compound its inlet flow is mapped to. The
''' lists are the ones of the Eto editor, in the order of the enums they are cast to.
''' </summary>
Public Class EditingForm_MSMapper

    Inherits UnitOpEditorForm(Of MaterialStreamMapper)

    ''' <summary>
    ''' These strings equal Boolean.ToString output, so the combo shows the current flag and
    ''' SetValue's Boolean.Parse reads the picked item back.
    ''' </summary>
    Private Shared ReadOnly YesNo As String() = {"True", "False"}
    ''' <summary>
    ''' FillRows indexes this array by OverrideFlowType and SetValue casts Array.IndexOf back to
    ''' FlowSpec, so the order must match FlowSpec: "Molar Flow" is index 1, which is Molar_Flow.
    ''' </summary>
    Private Shared ReadOnly FlowTypes As String() = {"Mass Flow", "Molar Flow", "Volumetric Flow"}
    ''' <summary>
    ''' The picked text is stored verbatim in OverrideFlowUnits and also shown as the unit of the
    ''' Flow Value row.
    ''' </summary>
    Private Shared ReadOnly FlowUnits As String() = {"kg/s", "kg/h", "lbm/h", "mol/s", "kmol/h", "lbmol/h", "m3/h", "ft3/s"}
    Private Shared ReadOnly TemperatureUnits As String() = {"K", "C", "F", "R"}
    Private Shared ReadOnly PressureUnits As String() = {"Pa", "kPa", "bar", "atm", "psi", "mmHg", "MPa"}
    ''' <summary>
    ''' As with FlowTypes, position is the value: FillRows indexes by OverrideFlashSpecValue and
    ''' SetValue casts the index to StreamSpec, so reordering changes which spec is stored.
    ''' </summary>
    Private Shared ReadOnly FlashSpecs As String() = {"Temperature and Pressure (TP)", "Pressure and Enthalpy (PH)", "Pressure and Entropy (PS)", "Pressure and Vapor Fraction (PVF)", "Temperature and Vapor Fraction (TVF)"}
    ''' <summary>
    ''' Index 0 means no CompoundAmountOverride object at all; index i otherwise stands for
    ''' CompoundAmountOverrideType i - 1, so "Percentage of Source" (3) becomes PercentageOfSource
    ''' (2).
    ''' </summary>
    Private Shared ReadOnly OverrideTypes As String() = {"None", "Mass Flow", "Molar Flow", "Percentage of Source"}
    ''' <summary>
    ''' "%" is offered for the percentage override; the list is not filtered by the chosen override
    ''' type.
    ''' </summary>
    Private Shared ReadOnly AmountUnits As String() = {"kg/s", "kg/h", "lbm/h", "mol/s", "kmol/h", "lbmol/h", "%"}

    ''' <summary>
    ''' Each flowsheet compound gets four rows. A compound without an override shows "None" with
    ''' defaults 1.0 and kg/s, and those defaults are what SetValue reads when the override is later
    ''' switched on.
    ''' </summary>
    Protected Overrides Sub FillRows()
        Dim m = SimObject
        AddInput("Override Flow", m.OverrideFlow.ToString(), "", YesNo)
        AddInput("Flow Type", FlowTypes(m.OverrideFlowType), "", FlowTypes)
        AddInput("Flow Value", Format(m.OverrideFlowValue), m.OverrideFlowUnits)
        AddInput("Flow Units", m.OverrideFlowUnits, "", FlowUnits)
        AddInput("Override Temperature", m.OverrideTemperature.ToString(), "", YesNo)
        AddInput("Temperature Value", Format(m.OverrideTemperatureValue), m.OverrideTemperatureUnits)
        AddInput("Temperature Units", m.OverrideTemperatureUnits, "", TemperatureUnits)
        AddInput("Override Pressure", m.OverridePressure.ToString(), "", YesNo)
        AddInput("Pressure Value", Format(m.OverridePressureValue), m.OverridePressureUnits)
        AddInput("Pressure Units", m.OverridePressureUnits, "", PressureUnits)
        AddInput("Override Flash Spec", m.OverrideFlashSpec.ToString(), "", YesNo)
        AddInput("Flash Spec", FlashSpecs(m.OverrideFlashSpecValue), "", FlashSpecs)
        ' The same list feeds the "Map To" options after "(none)", so a compound may also be
        ' mapped to itself.
        Dim compounds = m.FlowSheet.SelectedCompounds.Values.Select(Function(c) c.Name).ToList()
        For Each comp In compounds
            Dim ov = m.CompoundAmountOverrides.FirstOrDefault(Function(o) o.Compound = comp)
            Dim map = m.CompoundMaps.FirstOrDefault(Function(x) x(0) = comp)
            ' The +1 skips "None", matching the -1 applied in SetValue.
            AddInput(comp & ": Override", OverrideTypes(If(ov Is Nothing, 0, ov.OverrideType + 1)), "", OverrideTypes)
            AddInput(comp & ": Value", Format(If(ov Is Nothing, 1.0, ov.OverrideValue)), "")
            AddInput(comp & ": Units", If(ov Is Nothing, "kg/s", ov.Units), "", AmountUnits)
            ' Only the first map whose source is this compound is shown; SetValue keeps at most
            ' one anyway.
            AddInput(comp & ": Map To", If(map Is Nothing, "(none)", map(1)), "", {"(none)"}.Concat(compounds))
        Next
    End Sub

    ''' <summary>
    ''' Names are the row names FillRows adds; a name not listed below is read as a per-compound
    ''' row.
    ''' </summary>
    Protected Overrides Sub SetValue(name As String, value As String)
        Dim m = SimObject
        Select Case name
            Case "Override Flow" : m.OverrideFlow = Boolean.Parse(value)
            ' The picked text's position in FlowTypes is the FlowSpec value.
            Case "Flow Type" : m.OverrideFlowType = CType(Array.IndexOf(FlowTypes, value), FlowSpec)
            ' An invalid expression is ignored, leaving the stored value unchanged.
            Case "Flow Value" : If value.IsValidDoubleExpression() Then m.OverrideFlowValue = value.ParseExpressionToDouble()
            Case "Flow Units" : m.OverrideFlowUnits = value
            Case "Override Temperature" : m.OverrideTemperature = Boolean.Parse(value)
            Case "Temperature Value" : If value.IsValidDoubleExpression() Then m.OverrideTemperatureValue = value.ParseExpressionToDouble()
            Case "Temperature Units" : m.OverrideTemperatureUnits = value
            Case "Override Pressure" : m.OverridePressure = Boolean.Parse(value)
            Case "Pressure Value" : If value.IsValidDoubleExpression() Then m.OverridePressureValue = value.ParseExpressionToDouble()
            Case "Pressure Units" : m.OverridePressureUnits = value
            Case "Override Flash Spec" : m.OverrideFlashSpec = Boolean.Parse(value)
            Case "Flash Spec" : m.OverrideFlashSpecValue = CType(Array.IndexOf(FlashSpecs, value), StreamSpec)
            Case Else
                ' "<compound>: <field>"; a compound keeps at most one override and one map, as in the Eto editor.
                Dim comp = name.Substring(0, name.LastIndexOf(": "))
                ' LastIndexOf keeps compound names that contain ": " intact: "A: B: Value" gives
                ' comp "A: B" and field "Value".
                Dim field = name.Substring(comp.Length + 2)
                Dim ov = m.CompoundAmountOverrides.FirstOrDefault(Function(o) o.Compound = comp)
                Select Case field
                    Case "Override"
                        ' Changing the type replaces the object instead of editing it. The new one
                        ' takes the current Value and Units cells, so a value typed while the type
                        ' was "None" is kept, and an invalid one falls back to 1.0.
                        If ov IsNot Nothing Then m.CompoundAmountOverrides.Remove(ov)
                        If value <> OverrideTypes(0) Then
                            Dim amount = InputValue(comp & ": Value")
                            m.CompoundAmountOverrides.Add(New CompoundAmountOverride With {.Compound = comp,
                                .OverrideType = CType(Array.IndexOf(OverrideTypes, value) - 1, CompoundAmountOverrideType),
                                .OverrideValue = If(amount.IsValidDoubleExpression(), amount.ParseExpressionToDouble(), 1.0),
                                .Units = InputValue(comp & ": Units")})
                        End If
                    Case "Value"
                        ' Value and Units edits change the model only while an override exists;
                        ' otherwise they stay in the grid until Override is set.
                        If ov IsNot Nothing AndAlso value.IsValidDoubleExpression() Then ov.OverrideValue = value.ParseExpressionToDouble()
                    Case "Units"
                        If ov IsNot Nothing Then ov.Units = value
                    Case "Map To"
                        ' RemoveAll before Add keeps at most one map per source compound; "(none)"
                        ' just clears it.
                        m.CompoundMaps.RemoveAll(Function(x) x(0) = comp)
                        If value <> "(none)" Then m.CompoundMaps.Add({comp, value})
                End Select
        End Select
    End Sub

End Class
