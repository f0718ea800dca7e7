' Implements a property package that gets enthalpy, entropy, their departures, fugacity
' coefficients and compressibility factor from a ThermoPackFunctions instance. Densities,
' transport properties and vapor pressure come from the inherited auxiliary routines. After a
' material stream is set, RunPostMaterialStreamSetRoutine builds a component string from the
' component names, the subclass's Model and the stream. It keeps that string in a field and passes
' it to InitializeEOS, so the calculator is prepared before any property call. DW_CalcPhaseProps
' and DW_CalcProp read temperature and pressure from the stream's overall phase and write results
' into the phase chosen by a fixed index.
Imports WELNOLIO.Thermodynamics.PropertyPackages
Imports WELNOLIO.Thermodynamics
Imports WELNOLIO.Thermodynamics.PropertyPackages.Auxiliary
Imports System.Math
Imports WELNOLIO.Interfaces.Enums
Imports WELNOLIO.Interfaces

''' <summary>
''' Abstract base: a subclass supplies only Model, and every property route below is shared by all
''' subclasses.
''' </summary>
Public MustInherit Class ThermoPackPropertyPackageBase

    Inherits PropertyPackage

    ''' <summary>
    ''' One calculator per package instance, shared by every enthalpy, entropy, fugacity and Z call,
    ''' so it must be initialized through RunPostMaterialStreamSetRoutine before those calls.
    ''' </summary>
    Dim tpfunc As New ThermoPackFunctions

    ''' <summary>
    ''' Holds the string produced by GetCstring for the current stream; it stays empty until
    ''' RunPostMaterialStreamSetRoutine runs.
    ''' </summary>
    Dim cstring As String = ""

    ''' <summary>
    ''' The value a subclass returns is passed to both GetCstring and InitializeEOS, so it selects
    ''' how the shared calculator is set up.
    ''' </summary>
    Public MustOverride ReadOnly Property Model As TPModel

    ''' <summary>
    ''' The comode flag is handed unchanged to the base constructor.
    ''' </summary>
    Sub New(ByVal comode As Boolean)

        MyBase.New(comode)

        IsConfigurable = True

        ' These strings are descriptive labels only; none of the calculation routes below read
        ' them.
        With PropertyMethodsInfo
            .Vapor_Fugacity = "Ideal / PR EOS"
            .Vapor_Enthalpy_Entropy_CpCv = "Ideal / Lee-Kesler / Excess / Experimental"
            .Vapor_Density = "Ideal / PR EOS"
            .Liquid_Fugacity = "Activity Coefficient + Poynting + Vapor Pressure / Henry's Constant"
            .Liquid_Enthalpy_Entropy_CpCv = "Ideal / Lee-Kesler / Excess / Experimental"
        End With

    End Sub

    Public Overrides Sub ConfigParameters()

    End Sub

    ''' <summary>
    ''' Returns False only when the stored component string contains two consecutive commas, so
    ''' before any stream has been set (empty string) every compound is accepted.
    ''' </summary>
    Public Overrides Function SupportsComponent(comp As ICompoundConstantProperties) As Boolean
        If cstring.Contains(",,") Then Return False Else Return True
    End Function

    ''' <summary>
    ''' Each call creates and shows a new modeless Editor window; nothing here keeps a reference to
    ''' it.
    ''' </summary>
    Public Overrides Sub DisplayEditingForm()

        Dim editor As New Editor
        editor.Show()

    End Sub

    Public Overrides Function GetEditingForm() As System.Windows.Forms.Form

        Return New Editor

    End Function

    ''' <summary>
    ''' Order matters: the base routine runs first, then the component string is rebuilt from the
    ''' current stream, then the calculator is initialized with it, so later property calls see the
    ''' new component set.
    ''' </summary>
    Public Overrides Sub RunPostMaterialStreamSetRoutine()

        MyBase.RunPostMaterialStreamSetRoutine()

        cstring = tpfunc.GetCstring(Me.ComponentName, Me.Model, Me.CurrentMaterialStream)

        tpfunc.InitializeEOS(Me.Model, cstring)

    End Sub

    ''' <summary>
    ''' Saving is refused with an exception when the support status check returns False; otherwise
    ''' the base package's XML elements are returned unchanged.
    ''' </summary>
    Public Overrides Function SaveData() As List(Of XElement)

        If WELNOLIO.Support.Initialization.GetSupportStatus = False Then
            Throw New Exception("Thermopack Property Package: Unable to retrieve a valid/active Premium Supporter subscription. Please check your credentials and try again.")
        End If

        Return MyBase.SaveData

    End Function

    ''' <summary>
    ''' Fills PartialVolume on each compound of phases 1 to 7, with vapor (index 2) handled
    ''' separately from all the condensed phases.
    ''' </summary>
    Public Overrides Sub DW_CalcCompPartialVolume(ByVal phase As Phase, ByVal T As Double, ByVal P As Double)

        Dim i As Integer
        Dim n As Integer
        Dim phaseID As Integer

        ' Phase indices follow the same layout used in DW_CalcProp: 1 liquid, 2 vapor, 3 to 5
        ' liquid1 to liquid3, 6 aqueous, 7 solid.
        For phaseID = 1 To 7

            If phaseID <> 2 Then

                ' n is the last compound index; the arrays below assume the Compounds dictionary
                ' enumerates in the same order as RET_VMOL and DW_GetConstantProperties.
                n = RET_VMOL(RET_PHASECODE(phaseID)).Length - 1
                Dim comp = Me.DW_GetConstantProperties()

                Dim prf(n), prft(n), propval(n) As Double
                Dim Pi, Pi2, Den As Double

                Pi = P + 1
                For i = 0 To n
                    ' Den is molar weight divided by liquid density at T, that is, a molar volume;
                    ' if the density at T yields NaN, the density at the normal boiling point is
                    ' used instead.
                    Den = 1 / AUX_LIQDENSi(comp(i), T) * comp(i).Molar_Weight
                    If Double.IsNaN(Den) Then Den = 1 / AUX_LIQDENSi(comp(i), comp(i).Normal_Boiling_Point) * comp(i).Molar_Weight
                    Pi2 = AUX_PVAPi(i, T)
                    ' The same exponential is evaluated at P and at P + 1, and the log difference
                    ' times R·T recovers Den times the pressure-gap change. When P exceeds the
                    ' vapor pressure by at least 1, that change is 1, so propval is about Den ×
                    ' 8.314 × 1000 / 8314.47, which is almost exactly Den.
                    prf(i) = Exp(Den * Abs(P - Pi2) / (8314.47 * T))
                    prft(i) = Exp(Den * Abs(Pi - Pi2) / (8314.47 * T))
                    propval(i) = (Log(prft(i)) - Log(prf(i))) * 8.314 * T * 1000
                Next

                i = 0
                ' Results are assigned by position, so the i counter depends on the compound
                ' ordering noted above.
                For Each subst As ICompound In Me.CurrentMaterialStream.Phases(phaseID).Compounds.Values
                    subst.PartialVolume = propval(i)
                    i = i + 1
                Next

            Else

                ' In ideal mode every vapor compound gets molar weight divided by the mixture
                ' vapor density from AUX_VAPDENS, so the same density is used for all compounds.
                If Me.VaporPhaseFugacityCalculationMode = VaporPhaseFugacityCalcMode.Ideal Then

                    Dim rho As Double = AUX_VAPDENS(T, P)

                    For Each subst As ICompound In Me.CurrentMaterialStream.Phases(2).Compounds.Values
                        subst.PartialVolume = subst.ConstantProperties.Molar_Weight / rho
                    Next

                Else

                    Dim PR As New Auxiliary.PengRobinson

                    Dim propval As New Object

                    ' Otherwise the vapor partial volumes come from a Peng-Robinson calculation on
                    ' the vapor composition with binary parameters and critical data, using 0.0001
                    ' as its final argument.
                    propval = PR.CalcPartialVolume(T, P, RET_VMOL(Phase.Vapor), RET_VKij(), RET_VTC(), RET_VPC(), RET_VW(), RET_VTB(), "V", 0.0001)

                    i = 0
                    For Each subst As ICompound In Me.CurrentMaterialStream.Phases(2).Compounds.Values
                        subst.PartialVolume = propval(i)
                        i = i + 1
                    Next

                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Z is 1 in ideal mode, or comes from AUX_Z (the calculator's "z" property) for the vapor
    ''' composition otherwise.
    ''' </summary>
    Public Overrides Function AUX_VAPDENS(T As Double, P As Double) As Double

        Dim Z As Double = 1

        If VaporPhaseFugacityCalculationMode = VaporPhaseFugacityCalcMode.Ideal Then
            Z = 1
        Else
            Z = Me.AUX_Z(Me.RET_VMOL(Phase.Vapor), T, P, PhaseName.Vapor)
        End If

        ' Density is P / (Z·R·T) scaled by 1/1000 and the vapor mean molar mass; for example P =
        ' 101325, T = 300, Z = 1 and molar mass 28.97 give 101325 / 2494.2 / 1000 × 28.97 ≈ 1.177.
        Return P / (Z * 8.314 * T) / 1000 * Me.AUX_MMM(Phase.Vapor)

    End Function

    ''' <summary>
    ''' Cp is a forward finite difference of DW_CalcEnthalpy over a 0.01 K step at fixed P and
    ''' composition; phases other than the liquids and vapor return 0.
    ''' </summary>
    Public Overrides Function DW_CalcCp_ISOL(Phase1 As Phase, ByVal T As Double, ByVal P As Double) As Double

        Dim val As Double

        Select Case Phase1

            Case Phase.Liquid, Phase.Liquid1, Phase.Liquid2

                Dim H1 = DW_CalcEnthalpy(RET_VMOL(Phase1), T, P, State.Liquid)

                val = (DW_CalcEnthalpy(RET_VMOL(Phase1), T + 0.01, P, State.Liquid) - H1) / 0.01

            Case Phase.Vapor

                Dim H1 = DW_CalcEnthalpy(RET_VMOL(Phase1), T, P, State.Vapor)

                val = (DW_CalcEnthalpy(RET_VMOL(Phase1), T + 0.01, P, State.Vapor) - H1) / 0.01

            Case Else

                val = 0

        End Select

        Return val

    End Function

    ''' <summary>
    ''' Cv is the same finite-difference Cp minus R divided by the phase mean molar mass, for
    ''' example 8.314 / 18 ≈ 0.462 subtracted for a molar mass of 18.
    ''' </summary>
    Public Overrides Function DW_CalcCv_ISOL(ByVal Phase1 As Phase, ByVal T As Double, ByVal P As Double) As Double

        Dim val As Double

        Select Case Phase1

            Case Phase.Liquid, Phase.Liquid1, Phase.Liquid2

                Dim H1 = DW_CalcEnthalpy(RET_VMOL(Phase1), T, P, State.Liquid)

                val = (DW_CalcEnthalpy(RET_VMOL(Phase1), T + 0.01, P, State.Liquid) - H1) / 0.01 - 8.314 / AUX_MMM(Phase1)

            Case Phase.Vapor

                Dim H1 = DW_CalcEnthalpy(RET_VMOL(Phase1), T, P, State.Vapor)

                val = (DW_CalcEnthalpy(RET_VMOL(Phase1), T + 0.01, P, State.Vapor) - H1) / 0.01 - 8.314 / AUX_MMM(Phase1)

            Case Else

                val = 0

        End Select

        Return val

    End Function

    ''' <summary>
    ''' Mixture energy flow is the liquid and vapor enthalpies weighted by their mass fractions,
    ''' times the overall mass flow; with fractions 0.4 and 0.6, enthalpies 100 and 300 and mass
    ''' flow 2, the result is (40 + 180) × 2 = 440.
    ''' </summary>
    Public Overrides Function DW_CalcEnergyFlowMistura_ISOL(T As Double, P As Double) As Double

        Dim _Hl As Double = DW_CalcEnthalpy(Me.RET_VMOL(Phase.Liquid), T, P, State.Liquid)
        Dim _Hv As Double = DW_CalcEnthalpy(Me.RET_VMOL(Phase.Vapor), T, P, State.Vapor)

        Dim _H As Double

        _H = Me.CurrentMaterialStream.Phases(1).Properties.massfraction.GetValueOrDefault * _Hl + Me.CurrentMaterialStream.Phases(2).Properties.massfraction.GetValueOrDefault * _Hv

        Return _H * Me.CurrentMaterialStream.Phases(0).Properties.massflow

    End Function

    ''' <summary>
    ''' Only Phase.Liquid and Phase.Vapor get a conductivity; Liquid1, Liquid2 and every other phase
    ''' return 0.
    ''' </summary>
    Public Overrides Function DW_CalcK_ISOL(ByVal Phase1 As Phase, ByVal T As Double, ByVal P As Double) As Double
        Dim val As Double
        If Phase1 = Phase.Liquid Then
            val = AUX_CONDTL(T, 3)
        ElseIf Phase1 = Phase.Vapor Then
            val = AUX_CONDTG(T, P)
        Else
            val = 0.0#
        End If
        Return val
    End Function

    Public Overrides Function DW_CalcPVAP_ISOL(ByVal T As Double) As Double

        ' Vapor pressure uses only the first compound's values from RET_VTC, RET_VPC and RET_VW,
        ' so it is meaningful for a single-component stream.
        Return PROPS.Pvp_leekesler(T, RET_VTC()(0), RET_VPC()(0), RET_VW()(0))

    End Function

    Public Overrides Function DW_CalcTensaoSuperficial_ISOL(ByVal Phase1 As Phase, ByVal T As Double, ByVal P As Double) As Double
        ' The mixture surface tension at T is returned whatever phase and pressure are passed.
        Return AUX_SURFTM(T)
    End Function

    Public Overrides Function DW_CalcMassaEspecifica_ISOL(ByVal Phase1 As Phase, ByVal T As Double, ByVal P As Double, Optional ByVal pvp As Double = 0) As Double
        Dim _VAPDENS, _LIQDENS As Double
        If Phase1 = Phase.Liquid Then
            _LIQDENS = AUX_LIQDENS(T)
            Return _LIQDENS
        ElseIf Phase1 = Phase.Vapor Then
            _VAPDENS = AUX_VAPDENS(T, P)
            Return _VAPDENS
        ElseIf Phase1 = Phase.Mixture Then
            Dim _rholV, _rholL As Double
            _rholL = CurrentMaterialStream.Phases(1).Properties.volumetric_flow.GetValueOrDefault * AUX_LIQDENS(T)
            _rholV = CurrentMaterialStream.Phases(2).Properties.volumetric_flow.GetValueOrDefault * AUX_VAPDENS(T, P)
            Return _rholL / CurrentMaterialStream.Phases(0).Properties.volumetric_flow.GetValueOrDefault + _rholV / CurrentMaterialStream.Phases(0).Properties.volumetric_flow.GetValueOrDefault
        End If
    End Function

    Public Overrides Function DW_CalcMM_ISOL(ByVal Phase1 As Phase, ByVal T As Double, ByVal P As Double) As Double
        Return AUX_MMM(Phase1)
    End Function

    Public Overrides Function DW_CalcViscosidadeDinamica_ISOL(ByVal Phase1 As Phase, ByVal T As Double, ByVal P As Double) As Double

        If Phase1 = Phase.Liquid Then
            Return AUX_LIQVISCm(T, P, 3)
        ElseIf Phase1 = Phase.Vapor Then
            Return AUX_VAPVISCm(T, AUX_VAPDENS(T, P), AUX_MMM(Phase.Vapor))
        Else
            Return 0.0#
        End If

    End Function

    ''' <summary>
    ''' Results from the calculator are divided by AUX_MMM of the same composition to turn them into
    ''' a per-mass basis; callers multiply by molecular weight again to get molar values.
    ''' </summary>
    Public Overrides Function DW_CalcEnthalpy(ByVal Vx As System.Array, ByVal T As Double, ByVal P As Double, ByVal st As State) As Double

        Dim val As Double

        If OverrideEnthalpyCalculation Then

            val = EnthalpyCalculationOverride(Vx, T, P, st, Me)

        Else

            If st = State.Liquid Then

                val = tpfunc.CalcProp("enthalpy", Vx, T, P, "L") / AUX_MMM(Vx)

            ElseIf st = State.Vapor Then

                val = tpfunc.CalcProp("enthalpy", Vx, T, P, "V") / AUX_MMM(Vx)

            ElseIf st = State.Solid Then

                ' Solids bypass the calculator and integrate heat capacity via
                ' CalcSolidEnthalpyFromCp with the compound constant properties.
                val = CalcSolidEnthalpyFromCp(T, Vx, DW_GetConstantProperties)

            End If

        End If

        Return val

    End Function

    ''' <summary>
    ''' For the solid state the departure is 0, and when the enthalpy override flag is set the
    ''' override's result is returned as is.
    ''' </summary>
    Public Overrides Function DW_CalcEnthalpyDeparture(ByVal Vx As System.Array, ByVal T As Double, ByVal P As Double, ByVal st As State) As Double

        Dim val As Double

        If OverrideEnthalpyCalculation Then

            val = EnthalpyCalculationOverride(Vx, T, P, st, Me)

        Else

            If st = State.Liquid Then

                val = tpfunc.CalcProp("enthalpydep", Vx, T, P, "L") / AUX_MMM(Vx)

            ElseIf st = State.Vapor Then

                val = tpfunc.CalcProp("enthalpydep", Vx, T, P, "V") / AUX_MMM(Vx)

            ElseIf st = State.Solid Then

                val = 0.0#

            End If

        End If

        Return val

    End Function

    Public Overrides Function DW_CalcEntropy(ByVal Vx As System.Array, ByVal T As Double, ByVal P As Double, ByVal st As State) As Double

        Dim val As Double

        ' The entropy override is switched on by the same OverrideEnthalpyCalculation flag that
        ' controls enthalpy.
        If OverrideEnthalpyCalculation Then

            val = EntropyCalculationOverride(Vx, T, P, st, Me)

        Else

            If st = State.Liquid Then

                val = tpfunc.CalcProp("entropy", Vx, T, P, "L") / AUX_MMM(Vx)

            ElseIf st = State.Vapor Then

                val = tpfunc.CalcProp("entropy", Vx, T, P, "V") / AUX_MMM(Vx)

            ElseIf st = State.Solid Then

                val = 0.0#

            End If

        End If

        Return val

    End Function

    Public Overrides Function DW_CalcEntropyDeparture(ByVal Vx As System.Array, ByVal T As Double, ByVal P As Double, ByVal st As State) As Double

        Dim val As Double

        If OverrideEnthalpyCalculation Then

            val = EntropyCalculationOverride(Vx, T, P, st, Me)

        Else

            If st = State.Liquid Then

                val = tpfunc.CalcProp("entropydep", Vx, T, P, "L") / AUX_MMM(Vx)

            ElseIf st = State.Vapor Then

                val = tpfunc.CalcProp("entropydep", Vx, T, P, "V") / AUX_MMM(Vx)

            ElseIf st = State.Solid Then

                val = 0.0#

            End If

        End If

        Return val

    End Function

    ''' <summary>
    ''' Any state other than Liquid, including Solid, is evaluated with the vapor flag "V".
    ''' </summary>
    Public Overrides Function DW_CalcFugCoeff(ByVal Vx As System.Array, ByVal T As Double, ByVal P As Double, ByVal st As State) As Double()

        Dim fugcoeff() As Double

        If st = State.Liquid Then

            fugcoeff = tpfunc.CalcFugacity(Vx, T, P, "L")

        Else

            fugcoeff = tpfunc.CalcFugacity(Vx, T, P, "V")

        End If

        Return fugcoeff

    End Function

    ''' <summary>
    ''' Computes one named property for one phase and stores it in that phase's Properties; T and P
    ''' always come from the overall phase.
    ''' </summary>
    Public Overrides Sub DW_CalcProp(ByVal [property] As String, ByVal phase As Phase)

        Dim result As Double = 0.0#
        Dim state As State
        Dim index As Integer = -1
        Dim phasestr As String = ""
        Dim T, P As Double

        T = Me.CurrentMaterialStream.Phases(0).Properties.temperature.GetValueOrDefault
        P = Me.CurrentMaterialStream.Phases(0).Properties.pressure.GetValueOrDefault

        ' For Mixture no case matches, so phasestr stays empty and the property branches below
        ' take their vapor route.
        Select Case phase
            Case Phase.Vapor
                phasestr = "V"
                state = State.Vapor
            Case Phase.Liquid, Phase.Liquid1, Phase.Liquid2, Phase.Liquid3, Phase.Aqueous
                phasestr = "L"
                state = State.Liquid
            Case Phase.Solid
                phasestr = "S"
                ' The solid phase takes the solid state, so the enthalpy and entropy branches
                ' follow the solid route of DW_CalcPhaseProps.
                state = State.Solid
        End Select

        ' The index maps a Phase value onto the position in CurrentMaterialStream.Phases, the same
        ' mapping used by DW_CalcPhaseProps.
        Select Case phase
            Case Phase.Mixture
                index = 0
            Case Phase.Vapor
                index = 2
            Case Phase.Liquid1
                index = 3
            Case Phase.Liquid2
                index = 4
            Case Phase.Liquid3
                index = 5
            Case Phase.Liquid
                index = 1
            Case Phase.Aqueous
                index = 6
            Case Phase.Solid
                index = 7
        End Select

        ' Molecular weight is written first because the enthalpy and entropy cases multiply by it
        ' to derive their molar values.
        CurrentMaterialStream.Phases(index).Properties.molecularWeight = AUX_MMM(phase)

        Select Case [property].ToLower
            ' These properties are delegated to the base class's additional-properties routine for
            ' the whole phase, and the method returns immediately.
            Case "isothermalcompressibility", "bulkmodulus", "joulethomsoncoefficient", "speedofsound", "internalenergy", "gibbsenergy", "helmholtzenergy"
                Call MyBase.CalcAdditionalPhaseProperties(index)
                Exit Sub
            Case "compressibilityfactor"
                ' Only phasestr "L" selects the liquid Z; vapor, solid and mixture all use the
                ' vapor branch.
                result = AUX_Z(RET_VMOL(phase), T, P, If(phasestr = "L", PhaseName.Liquid, PhaseName.Vapor))
                CurrentMaterialStream.Phases(index).Properties.compressibilityFactor = result
            Case "heatcapacity", "heatcapacitycp"
                result = DW_CalcCp_ISOL(phase, T, P)
                CurrentMaterialStream.Phases(index).Properties.heatCapacityCp = result
            Case "heatcapacitycv"
                result = DW_CalcCv_ISOL(phase, T, P)
                CurrentMaterialStream.Phases(index).Properties.heatCapacityCv = result
            Case "enthalpy", "enthalpynf"
                result = DW_CalcEnthalpy(RET_VMOL(phase), T, P, state)
                CurrentMaterialStream.Phases(index).Properties.enthalpy = result
                result = CurrentMaterialStream.Phases(index).Properties.enthalpy.GetValueOrDefault * CurrentMaterialStream.Phases(index).Properties.molecularWeight.GetValueOrDefault
                CurrentMaterialStream.Phases(index).Properties.molar_enthalpy = result
            Case "entropy", "entropynf"
                result = DW_CalcEntropy(RET_VMOL(phase), T, P, state)
                CurrentMaterialStream.Phases(index).Properties.entropy = result
                result = CurrentMaterialStream.Phases(index).Properties.entropy.GetValueOrDefault * CurrentMaterialStream.Phases(index).Properties.molecularWeight.GetValueOrDefault
                CurrentMaterialStream.Phases(index).Properties.molar_entropy = result
            Case "excessenthalpy"
                result = DW_CalcEnthalpyDeparture(Me.RET_VMOL(phase), T, P, state)
                CurrentMaterialStream.Phases(index).Properties.excessEnthalpy = result
            Case "excessentropy"
                result = DW_CalcEntropyDeparture(Me.RET_VMOL(phase), T, P, state)
                CurrentMaterialStream.Phases(index).Properties.excessEntropy = result
            Case "enthalpyf"
                ' The formation-based value adds the mixture reference term from AUX_HFm25 to the
                ' mass enthalpy, then is multiplied by molecular weight for the molar form.
                Dim HID As Double = AUX_HFm25(phase)
                result = DW_CalcEnthalpy(RET_VMOL(phase), T, P, state)
                CurrentMaterialStream.Phases(index).Properties.enthalpyF = result + HID
                result = CurrentMaterialStream.Phases(index).Properties.enthalpyF.GetValueOrDefault * CurrentMaterialStream.Phases(index).Properties.molecularWeight.GetValueOrDefault
                CurrentMaterialStream.Phases(index).Properties.molar_enthalpyF = result
            Case "entropyf"
                Dim SID As Double = AUX_SFm25(phase)
                result = DW_CalcEntropy(RET_VMOL(phase), T, P, state)
                CurrentMaterialStream.Phases(index).Properties.entropyF = result + SID
                result = CurrentMaterialStream.Phases(index).Properties.entropyF.GetValueOrDefault * CurrentMaterialStream.Phases(index).Properties.molecularWeight.GetValueOrDefault
                CurrentMaterialStream.Phases(index).Properties.molar_entropyF = result
            Case "viscosity"
                If phasestr = "L" Then
                    result = AUX_LIQVISCm(T, P, 3)
                Else
                    ' Vapor viscosity uses the density already stored on the phase, so density
                    ' should be calculated before viscosity for a correct result.
                    result = AUX_VAPVISCm(T, CurrentMaterialStream.Phases(index).Properties.density.GetValueOrDefault, AUX_MMM(phase))
                End If
                CurrentMaterialStream.Phases(index).Properties.viscosity = result
            Case "thermalconductivity"
                If phasestr = "L" Then
                    result = AUX_CONDTL(T, 3)
                Else
                    result = AUX_CONDTG(T, P)
                End If
                CurrentMaterialStream.Phases(index).Properties.thermalConductivity = result
            Case "fugacity", "fugacitycoefficient", "logfugacitycoefficient", "activity", "activitycoefficient"
                ' All the fugacity and activity variants share one routine that updates the
                ' per-compound values of the phase.
                DW_CalcCompFugCoeff(phase)
            Case "volume", "density"
                If phasestr = "L" Then
                    result = AUX_LIQDENS(T, P, 0, index)
                Else
                    result = AUX_VAPDENS(T, P)
                End If
                CurrentMaterialStream.Phases(index).Properties.density = result
            Case "surfacetension"
                ' Surface tension is always written to the overall phase (index 0), whatever phase
                ' was requested.
                CurrentMaterialStream.Phases(0).Properties.surfaceTension = AUX_SURFTM(T)
            Case Else
                'throw an exception
                Dim ex As Exception = New CapeOpen.CapeThrmPropertyNotAvailableException()
                ThrowCAPEException(ex, "Error", ex.Message, "ICapeThermoMaterial", ex.Source, ex.StackTrace, "CalcSinglePhaseProp/CalcTwoPhaseProp/CalcProp", ex.GetHashCode)

        End Select

    End Sub

    ''' <summary>
    ''' Recalculates the whole property set of one phase in place, selecting the route by phase
    ''' index.
    ''' </summary>
    Public Overrides Sub DW_CalcPhaseProps(Phase As Phase)

        Dim val As Double
        Dim overallmolarflow As Double = 0.0#
        Dim overallmolarfrac As Double = 0.0#
        Dim overallcompmolarflow As Double = 0.0#

        Dim T, P As Double

        T = Me.CurrentMaterialStream.Phases(0).Properties.temperature.GetValueOrDefault
        P = Me.CurrentMaterialStream.Phases(0).Properties.pressure.GetValueOrDefault

        Dim index As Integer
        Dim ph As Phase

        Select Case Phase
            Case Phase.Mixture
                index = 0
                ph = Phase.Mixture
            Case Phase.Vapor
                index = 2
                ph = Phase.Vapor
            Case Phase.Liquid1
                index = 3
                ph = Phase.Liquid1
            Case Phase.Liquid2
                index = 4
                ph = Phase.Liquid2
            Case Phase.Liquid3
                index = 5
                ph = Phase.Liquid3
            Case Phase.Liquid
                index = 1
                ph = Phase.Liquid
            Case Phase.Aqueous
                index = 6
                ph = Phase.Aqueous
            Case Phase.Solid
                index = 7
                ph = Phase.Solid
        End Select

        ' For individual phases, molar flow = overall molar flow × phase molar fraction, and mass
        ' flow = that × molar mass / 1000; for example 10 × 0.25 = 2.5 and 2.5 × 18 / 1000 =
        ' 0.045.
        If index > 0 Then '  individual phases

            overallmolarflow = CurrentMaterialStream.Phases(0).Properties.molarflow.GetValueOrDefault

            overallmolarfrac = CurrentMaterialStream.Phases(index).Properties.molarfraction.GetValueOrDefault

            overallcompmolarflow = overallmolarflow * overallmolarfrac

            CurrentMaterialStream.Phases(index).Properties.molarflow = overallcompmolarflow
            overallcompmolarflow = overallcompmolarflow * AUX_MMM(Phase) / 1000
            CurrentMaterialStream.Phases(index).Properties.massflow = overallcompmolarflow

            ' Component volume flows and fugacity coefficients are refreshed before the phase
            ' properties below.
            DW_CalcCompVolFlow(index)

            DW_CalcCompFugCoeff(Phase)

        End If

        ' Indices 3 to 6 (Liquid1 to Liquid3 and Aqueous) get the full liquid property set;
        ' Phase.Liquid (index 1) is handled further down.
        If index = 3 Or index = 4 Or index = 5 Or index = 6 Then

            val = AUX_LIQDENS(T, P, 0, index)

            ' Density must be stored before the end of this block, because kinematic viscosity
            ' divides by density.Value, and the volumetric flow at the end also reads it.
            CurrentMaterialStream.Phases(index).Properties.density = val

            CurrentMaterialStream.Phases(index).Properties.enthalpy = DW_CalcEnthalpy(RET_VMOL(ph), T, P, State.Liquid)
            CurrentMaterialStream.Phases(index).Properties.entropy = DW_CalcEntropy(RET_VMOL(ph), T, P, State.Liquid)

            CurrentMaterialStream.Phases(index).Properties.compressibilityFactor = AUX_Z(RET_VMOL(ph), T, P, PhaseName.Liquid)

            CurrentMaterialStream.Phases(index).Properties.heatCapacityCp = DW_CalcCp_ISOL(ph, T, P)
            CurrentMaterialStream.Phases(index).Properties.heatCapacityCv = DW_CalcCv_ISOL(ph, T, P)

            val = AUX_MMM(Phase)

            ' Molecular weight is stored before the molar enthalpy and entropy products that read
            ' it back.
            CurrentMaterialStream.Phases(index).Properties.molecularWeight = val

            val = CurrentMaterialStream.Phases(index).Properties.enthalpy.GetValueOrDefault * CurrentMaterialStream.Phases(index).Properties.molecularWeight.GetValueOrDefault

            CurrentMaterialStream.Phases(index).Properties.molar_enthalpy = val

            val = CurrentMaterialStream.Phases(index).Properties.entropy.GetValueOrDefault * CurrentMaterialStream.Phases(index).Properties.molecularWeight.GetValueOrDefault

            CurrentMaterialStream.Phases(index).Properties.molar_entropy = val

            val = AUX_CONDTL(T, 3)

            CurrentMaterialStream.Phases(index).Properties.thermalConductivity = val

            val = AUX_LIQVISCm(T, P, 3)

            CurrentMaterialStream.Phases(index).Properties.viscosity = val
            CurrentMaterialStream.Phases(index).Properties.kinematic_viscosity = val / CurrentMaterialStream.Phases(index).Properties.density.Value

        ElseIf index = 2 Then

            val = AUX_VAPDENS(T, P)

            CurrentMaterialStream.Phases(index).Properties.density = val

            CurrentMaterialStream.Phases(index).Properties.enthalpy = DW_CalcEnthalpy(RET_VMOL(ph), T, P, State.Vapor)
            CurrentMaterialStream.Phases(index).Properties.entropy = DW_CalcEntropy(RET_VMOL(ph), T, P, State.Vapor)

            CurrentMaterialStream.Phases(index).Properties.compressibilityFactor = AUX_Z(RET_VMOL(ph), T, P, PhaseName.Vapor)

            CurrentMaterialStream.Phases(index).Properties.heatCapacityCp = DW_CalcCp_ISOL(ph, T, P)
            CurrentMaterialStream.Phases(index).Properties.heatCapacityCv = DW_CalcCv_ISOL(ph, T, P)

            val = AUX_MMM(Phase)

            CurrentMaterialStream.Phases(index).Properties.molecularWeight = val

            val = CurrentMaterialStream.Phases(index).Properties.enthalpy.GetValueOrDefault * CurrentMaterialStream.Phases(index).Properties.molecularWeight.GetValueOrDefault

            CurrentMaterialStream.Phases(index).Properties.molar_enthalpy = val

            val = CurrentMaterialStream.Phases(index).Properties.entropy.GetValueOrDefault * CurrentMaterialStream.Phases(index).Properties.molecularWeight.GetValueOrDefault

            CurrentMaterialStream.Phases(index).Properties.molar_entropy = val

            val = AUX_CONDTG(T, P)

            CurrentMaterialStream.Phases(index).Properties.thermalConductivity = val

            val = AUX_VAPVISCm(T, CurrentMaterialStream.Phases(index).Properties.density.GetValueOrDefault, AUX_MMM(Phase))

            CurrentMaterialStream.Phases(index).Properties.viscosity = val
            CurrentMaterialStream.Phases(index).Properties.kinematic_viscosity = val / CurrentMaterialStream.Phases(index).Properties.density.Value

        ElseIf index = 7 Then

            ' The solid phase uses AUX_SOLIDDENS for density, sets Cp equal to Cv, Z and
            ' conductivity to 0, and viscosities to 1e20.
            CurrentMaterialStream.Phases(index).Properties.density = AUX_SOLIDDENS()
            ' The constant properties are gathered from the overall phase's compounds, in
            ' dictionary order, for the solid heat capacity call.
            Dim compconstprops As New List(Of ICompoundConstantProperties)
            For Each comp As ICompound In CurrentMaterialStream.Phases(0).Compounds.Values
                compconstprops.Add(comp.ConstantProperties)
            Next

            CurrentMaterialStream.Phases(index).Properties.enthalpy = DW_CalcEnthalpy(RET_VMOL(ph), T, P, State.Solid)
            CurrentMaterialStream.Phases(index).Properties.entropy = DW_CalcEntropy(RET_VMOL(ph), T, P, State.Solid)
            CurrentMaterialStream.Phases(index).Properties.compressibilityFactor = 0.0#

            val = DW_CalcSolidHeatCapacityCp(T, RET_VMOL(Phase.Solid), compconstprops)

            CurrentMaterialStream.Phases(index).Properties.heatCapacityCp = val
            CurrentMaterialStream.Phases(index).Properties.heatCapacityCv = val

            val = AUX_MMM(Phase)

            CurrentMaterialStream.Phases(index).Properties.molecularWeight = val

            val = CurrentMaterialStream.Phases(index).Properties.enthalpy.GetValueOrDefault * CurrentMaterialStream.Phases(index).Properties.molecularWeight.GetValueOrDefault

            CurrentMaterialStream.Phases(index).Properties.molar_enthalpy = val

            val = CurrentMaterialStream.Phases(index).Properties.entropy.GetValueOrDefault * CurrentMaterialStream.Phases(index).Properties.molecularWeight.GetValueOrDefault

            CurrentMaterialStream.Phases(index).Properties.molar_entropy = val

            val = AUX_CONDTG(T, P)
            CurrentMaterialStream.Phases(index).Properties.thermalConductivity = 0.0#
            CurrentMaterialStream.Phases(index).Properties.viscosity = 1.0E+20
            CurrentMaterialStream.Phases(index).Properties.kinematic_viscosity = 1.0E+20

        Else

            ' The liquid mixture and the overall mixture are delegated to the base routines, which
            ' compute their own property sets.
            If index = 1 Then
                Me.DW_CalcLiqMixtureProps()
            Else
                Me.DW_CalcOverallProps()
            End If

        End If

        If index > 0 Then
            ' Volumetric flow is mass flow divided by density, and it is set to 0 unless both
            ' density and overall molar flow are positive, which avoids dividing by zero.
            If CurrentMaterialStream.Phases(index).Properties.density.GetValueOrDefault > 0.0# And overallmolarflow > 0.0# Then
                CurrentMaterialStream.Phases(index).Properties.volumetric_flow = overallmolarflow * overallmolarfrac * AUX_MMM(Phase) / 1000 / CurrentMaterialStream.Phases(index).Properties.density.GetValueOrDefault
            Else
                CurrentMaterialStream.Phases(index).Properties.volumetric_flow = 0
            End If
        End If

    End Sub

    Public Overrides ReadOnly Property MobileCompatible As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Z comes from the shared calculator; every state except Liquid uses the vapor flag "V".
    ''' </summary>
    Public Overrides Function AUX_Z(Vx() As Double, T As Double, P As Double, state As PhaseName) As Double

        If state = PhaseName.Liquid Then
            Return tpfunc.CalcProp("z", Vx, T, P, "L")
        Else
            Return tpfunc.CalcProp("z", Vx, T, P, "V")
        End If

    End Function

End Class
