Imports WELNOLIO.Interfaces.Enums
Imports WELNOLIO.ExtensionMethods

''' <summary>
''' The Thermo Property Editor's editor: one row per binary interaction parameter of the flowsheet's
''' property packages (the object's own property names), read and written through the object.
''' </summary>
Public Class EditingForm_ThermoPropertyEditor

    Inherits UnitOpEditorForm(Of ThermoPropertyEditor)

    Protected Overrides Sub FillRows()
        For Each p In SimObject.GetProperties(PropertyType.ALL)
            AddInput(p, Format(SimObject.GetPropertyValue(p)), SimObject.GetPropertyUnit(p))
        Next
    End Sub

    Protected Overrides Sub SetValue(name As String, value As String)
        If value.IsValidDoubleExpression() Then SimObject.SetPropertyValue(name, value.ParseExpressionToDouble())
    End Sub

End Class
