Imports WELNOLIO.Interfaces.Enums
Imports WELNOLIO.ExtensionMethods

''' <summary>
''' The Restriction Orifice editor: the calculation mode and the four inputs in the flowsheet's units,
''' the results (all properties) and the connections.
''' </summary>
Public Class Editor

    Inherits UnitOpEditorForm(Of RestrictionOrifice)

    Protected Overrides Sub FillRows()
        AddInput("Sizing Mode", SimObject.SizingMode.ToString(), "", {"True", "False"})
        For Each p In SimObject.GetProperties(PropertyType.WR)
            AddInput(p, Format(SimObject.GetPropertyValue(p, Units)), SimObject.GetPropertyUnit(p, Units))
        Next
        For Each p In SimObject.GetProperties(PropertyType.RO)
            AddResult(p, Format(SimObject.GetPropertyValue(p, Units)), SimObject.GetPropertyUnit(p, Units))
        Next
    End Sub

    Protected Overrides Sub SetValue(name As String, value As String)
        If name = "Sizing Mode" Then
            SimObject.SizingMode = Boolean.Parse(value)
        ElseIf value.IsValidDoubleExpression() Then
            SimObject.SetPropertyValue(name, value.ParseExpressionToDouble(), Units)
        End If
    End Sub

End Class
