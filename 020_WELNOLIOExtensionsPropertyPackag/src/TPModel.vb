''' <summary>
''' The ThermoPack equations of state the packages offer; each name is the model's class in thermopack.cubic.
''' </summary>
Public Enum TPModel
    PengRobinson78
    SoaveRedlichKwong
End Enum
