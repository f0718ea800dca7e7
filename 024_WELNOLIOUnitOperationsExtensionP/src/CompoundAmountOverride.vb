Imports System.Xml.Linq
Imports WELNOLIO.Interfaces

''' <summary>
''' One compound's amount on the Material Stream Mapper's outlet: a mass or molar flow in Units, or a
''' percentage of the compound's inlet mass flow.
''' </summary>
<Serializable>
Public Class CompoundAmountOverride

    Implements ICustomXMLSerialization

    Public Property Compound As String = ""

    Public Property OverrideType As CompoundAmountOverrideType = CompoundAmountOverrideType.MassFlow

    Public Property OverrideValue As Double = 0.0

    Public Property Units As String = "kg/s"

    Public Function LoadData(data As List(Of XElement)) As Boolean Implements ICustomXMLSerialization.LoadData
        Return XMLSerializer.XMLSerializer.Deserialize(Me, data)
    End Function

    Public Function SaveData() As List(Of XElement) Implements ICustomXMLSerialization.SaveData
        Return XMLSerializer.XMLSerializer.Serialize(Me)
    End Function

End Class

''' <summary>
''' The order is the one of the editors' lists, which cast the selected index to this type.
''' </summary>
Public Enum CompoundAmountOverrideType
    MassFlow = 0
    MolarFlow = 1
    PercentageOfSource = 2
End Enum

''' <summary>
''' Which total flow the mapper's flow override sets; the order is the one of the editors' lists.
''' </summary>
Public Enum FlowSpec
    Mass_Flow = 0
    Molar_Flow = 1
    Volumetric_Flow = 2
End Enum
