
''' <summary>
''' The Energy Stream Switch editor: the routing expression (HF is the inlet heat flow in kW) and the
''' heat flows of the inlet and both outlets.
''' </summary>
Public Class EditingForm_ESSwitch

    Inherits UnitOpEditorForm(Of EnergyStreamSwitch)

    Protected Overrides Sub FillRows()
        AddInput("Expression", SimObject.Expression, "HF in kW")
        Dim streams = {SimObject.GetInletEnergyStream(0), SimObject.GetOutletEnergyStream(0), SimObject.GetOutletEnergyStream(1)}
        Dim names = {"Inlet Heat Flow", "Outlet 1 Heat Flow", "Outlet 2 Heat Flow"}
        For i = 0 To 2
            If streams(i)?.EnergyFlow IsNot Nothing Then AddResult(names(i), Format(streams(i).GetPropertyValue("Energy Flow", Units)), Units.heatflow)
        Next
    End Sub

    Protected Overrides Sub SetValue(name As String, value As String)
        SimObject.Expression = value
    End Sub

End Class
