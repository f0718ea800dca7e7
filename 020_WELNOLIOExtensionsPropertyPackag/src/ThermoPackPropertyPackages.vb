''' <summary>
''' Peng-Robinson (1978) from ThermoPack.
''' </summary>
Public Class ThermoPackPengRobinsonPropertyPackage

    Inherits ThermoPackPropertyPackageBase

    ''' <summary>
    ''' Passing False to the base constructor is the same in both packages; the two classes differ
    ''' only in their names, descriptions and Model.
    ''' </summary>
    Public Sub New()
        MyBase.New(False)
        ComponentName = "ThermoPack Peng-Robinson (PR78)"
        ComponentDescription = "Peng-Robinson equation of state (1978 alpha) calculated by ThermoPack."
    End Sub

    Public Overrides ReadOnly Property Model As TPModel
        Get
            ' TPModel member names are invoked as class names on thermopack.cubic by
            ' ThermoPackFunctions.InitializeEOS, so this member must name a class there.
            Return TPModel.PengRobinson78
        End Get
    End Property

End Class

''' <summary>
''' Soave-Redlich-Kwong from ThermoPack.
''' </summary>
Public Class ThermoPackSRKPropertyPackage

    Inherits ThermoPackPropertyPackageBase

    Public Sub New()
        MyBase.New(False)
        ComponentName = "ThermoPack Soave-Redlich-Kwong (SRK)"
        ComponentDescription = "Soave-Redlich-Kwong equation of state calculated by ThermoPack."
    End Sub

    Public Overrides ReadOnly Property Model As TPModel
        Get
            ' Soave-Redlich-Kwong goes through the same ThermoPackFunctions calls as PR78; only
            ' the invoked class name differs.
            Return TPModel.SoaveRedlichKwong
        End Get
    End Property

End Class
