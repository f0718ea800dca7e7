/*
 * Defines a phase type built on PhaseGENRTL that differs from it in only two ways: adding a
 * component stores a ComponentKentEisenberg object in the shared componentArray, and the two-index
 * activity coefficient is the constant 1.0. Every other member passes its arguments unchanged to
 * the PhaseGENRTL version and returns that result, so state such as temperature, pressure,
 * composition and volume lives in the base class. A static constructor calls PhaseGENRTL.cnq once
 * before the type is first used, and the empty static cpg can be called to force that step early.
 * The remaining members are a serialization constructor and cph, an object-typed wrapper around
 * clone.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using IKVM.Attributes;
using neqsim.physicalProperties.physicalPropertySystem;
using neqsim.thermo.component;
using neqsim.thermo.system;

namespace neqsim.thermo.phase
{
    /// <summary>
    /// With this attribute and the protected serialization constructor, PhaseGENRTL rebuilds a
    /// stored instance. The class declares no instance fields of its own, so there is nothing extra
    /// to save or restore.
    /// </summary>
    [Serializable]

    public class PhaseKentEisenberg : PhaseGENRTL
    {
        /// <summary>
        /// A fixed version number for the serialized form. Because it is const, it belongs to the
        /// type and is not part of any instance's serialized data.
        /// </summary>
        private const long serialVersionUID = 1000L;


        /// <summary>
        /// This static method has an empty body. The class has an explicit static constructor, so
        /// the first call to this method makes that constructor, and with it PhaseGENRTL.cnq, run
        /// if it has not run yet. Later calls do nothing.
        /// </summary>
        [SpecialName]
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void cpg()
        {
        }


        /// <summary>
        /// Does no setup of its own. All initial state comes from the PhaseGENRTL parameterless
        /// constructor, which runs first.
        /// </summary>
        [LineNumberTable(new byte[] { 159, 164, 104 })]
        [MethodImpl(MethodImplOptions.NoInlining)]
public PhaseKentEisenberg()
        {
        }


        /// <summary>
        /// Adds one component in two steps that must stay in this order. First the base bookkeeping
        /// runs with molesInPhase, then the ComponentKentEisenberg object is stored. The moles
        /// argument reaches only the component object and is never passed to the base step.
        /// </summary>
        [LineNumberTable(new byte[] { 159, 171, 104, 104, 44, 129 })]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override void addcomponent(string componentName, double moles, double molesInPhase, int compNumber)
        {
            // The base call goes straight to PhaseGENRTL's single-argument addcomponent. It does
            // not pass through this class's own addcomponent(double) override further down,
            // because a base call is not virtually dispatched.
            base.addcomponent(molesInPhase);
            // Writes into slot compNumber, replacing any object there. If compNumber is already
            // used, the earlier component is lost, but the base step has still run again for that
            // call. If compNumber is outside the array bounds, an IndexOutOfRangeException is
            // thrown after the base step has already run, and that step is not undone.
            componentArray[compNumber] = new ComponentKentEisenberg(componentName, moles, molesInPhase, compNumber);
        }


        /// <summary>
        /// Overrides the PhaseGENRTL activity coefficient, so any caller that reaches this method
        /// through the phase type gets unit activity for every index pair.
        /// </summary>
        public override double getActivityCoefficient(int k, int p)
        {
            // Neither index is read, so there is no range check and nothing to throw. For example,
            // (0, 1) and (99, -1) both give 1.0.
            return 1.0;
        }


        /// <summary>
        /// Bridge members from here to the end of the class have bodies that only forward to
        /// PhaseGENRTL. Calls made through this type or its interfaces end up in the base
        /// implementation with identical arguments.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getdPdTVn()
        {
            return base.getdPdTVn();
        }


        /// <summary>
        /// Its result comes from the base-class pseudo-critical calculation; this class adds no
        /// adjustment.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double getPseudoCriticalPressure()
        {
            return base.getPseudoCriticalPressure();
        }


        /// <summary>
        /// One of the reduced-Helmholtz-style derivative members (FVV, FTV, FTT, FV, FT, FD and the
        /// B variants). Each of them is computed entirely by PhaseGENRTL.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override double FVV()
        {
            return base.FVV();
        }


        /// <summary>
        /// The unit text goes to the base version unchanged. Its handling of an unknown or null
        /// unit is decided there.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override double getDensity(string text)
        {
            return base.getDensity(text);
        }


        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double getAiT()
        {
            return base.getAiT();
        }


        /// <summary>
        /// Like the other residual-property getters here, this relies on whatever state the base
        /// class holds from its last initialization.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getSresTV()
        {
            return base.getSresTV();
        }


        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double FnB()
        {
            return base.FnB();
        }


        /// <summary>
        /// The string overload and the parameterless overload below both forward to their base
        /// counterparts and do not call each other in this class.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getThermalConductivity(string text)
        {
            return base.getThermalConductivity(text);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override double getThermalConductivity()
        {
            return base.getThermalConductivity();
        }


        /// <summary>
        /// Forwards the same six array references it receives. This layer neither copies nor checks
        /// the arrays, so their sizes must already suit the base class.
        /// </summary>
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override void setParams(PhaseInterface phase, double[][] alpha, double[][] low_CM_interactions, double[][] up_CM_interactions, string[][] CM_mixingrule, double[][] CM_interactions)
        {
            base.setParams(phase, alpha, low_CM_interactions, up_CM_interactions, CM_mixingrule, CM_interactions);
        }


        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double getDensity_AGA8()
        {
            return base.getDensity_AGA8();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override double getSresTP()
        {
            return base.getSresTP();
        }


        /// <summary>
        /// Initialization is left wholly to PhaseGENRTL. When the base class calls virtual members
        /// during init, any overridden here come straight back to base, except addcomponent and
        /// getActivityCoefficient.
        /// </summary>
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override void init()
        {
            base.init();
        }


        /// <summary>
        /// Reads the mole fraction stored by the base class; nothing in this class writes it.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override double getMoleFraction()
        {
            return base.getMoleFraction();
        }


        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double getGresTP()
        {
            return base.getGresTP();
        }


        /// <summary>
        /// Looks up by name in the base class. This class keeps no separate list of names, so
        /// components added through addcomponent are found only if the base step recorded them.
        /// </summary>
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override bool hasComponent(string compName)
        {
            return base.hasComponent(compName);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getg()
        {
            return base.getg();
        }


        /// <summary>
        /// Removal is left entirely to the base class. Unlike addcomponent, this class does not
        /// replace or clear the componentArray slot itself.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override void removeComponent(string compName, double moles, double molesInPhase, int compNumber)
        {
            base.removeComponent(compName, moles, molesInPhase, compNumber);
        }


        /// <summary>
        /// The two overloads forward separately, with i and atComposition passed unchanged. Index
        /// handling happens in the base class.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getPureComponentFugacity(int i, bool atComposition)
        {
            return base.getPureComponentFugacity(i, atComposition);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getPureComponentFugacity(int i)
        {
            return base.getPureComponentFugacity(i);
        }


        /// <summary>
        /// geta and getb take the phase, state and component count as given; this layer does not
        /// check that numbcomp matches the actual component count.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double getb(PhaseInterface phase, double temperature, double pressure, int numbcomp)
        {
            return base.getb(phase, temperature, pressure, numbcomp);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double geta(PhaseInterface phase, double temperature, double pressure, int numbcomp)
        {
            return base.geta(phase, temperature, pressure, numbcomp);
        }


        /// <summary>
        /// Returns the base view of the component array. Slots filled by addcomponent here hold
        /// ComponentKentEisenberg objects.
        /// </summary>
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override ComponentInterface[] getcomponentArray()
        {
            return base.getcomponentArray();
        }


        /// <summary>
        /// The unsymmetric coefficient forwards to base. This class does not route it through the
        /// constant 1.0 override above; any use of that override happens only if the base class
        /// calls it.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double getActivityCoefficientUnSymetric(int i)
        {
            return base.getActivityCoefficientUnSymetric(i);
        }


        /// <summary>
        /// Marked Obsolete, so C# callers see an obsolete warning when building. Behavior is still
        /// the plain base result.
        /// </summary>
        [Obsolete]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double getConductivity(string text)
        {
            return base.getConductivity(text);
        }


        /// <summary>
        /// Obsolete like its string overload; calling it still returns the base result with no
        /// warning at run time.
        /// </summary>
        [LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Obsolete]
        public override double getConductivity()
        {
            return base.getConductivity();
        }

        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override double getHresdP()
        {
            return base.getHresdP();
        }


        /// <summary>
        /// Fn and FnV, FnB and similar members are the base-class terms used in fugacity and
        /// derivative work. None of them is overridden here in a way that changes the result.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double Fn()
        {
            return base.Fn();
        }


        /// <summary>
        /// The ionic activity members (molal mean, mean, osmotic) all forward to base. Whether they
        /// depend on the two-index activity coefficient is decided there, not here.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double getMolalMeanIonicActivity(int i1, int i2)
        {
            return base.getMolalMeanIonicActivity(i1, i2);
        }


        /// <summary>
        /// Copies via the base clone. The static return type is Phase; the runtime type of the copy
        /// is whatever the base implementation creates.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override Phase clone()
        {
            return base.clone();
        }


        /// <summary>
        /// The component count is stored by the base class. addcomponent here does not check
        /// compNumber against it, only against the array length.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override void setNumberOfComponents(int nComponents)
        {
            base.setNumberOfComponents(nComponents);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override double dFdT()
        {
            return base.dFdT();
        }


        /// <summary>
        /// Normalization of composition is done by the base class on the stored mole numbers.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override void normalize()
        {
            base.normalize();
        }


        [LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double dFdV()
        {
            return base.dFdV();
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double getB()
        {
            return base.getB();
        }


        [LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getA()
        {
            return base.getA();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double FTV()
        {
            return base.FTV();
        }


        /// <summary>
        /// The flag is stored by the base class, and isConstantPhaseVolume further down reads it
        /// back through base as well.
        /// </summary>
        [LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override void setConstantPhaseVolume(bool constantPhaseVolume)
        {
            base.setConstantPhaseVolume(constantPhaseVolume);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getHelmholtzEnergy()
        {
            return base.getHelmholtzEnergy();
        }


        /// <summary>
        /// Returns the base physical-property object; this class creates none of its own.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override PhysicalPropertiesInterface getPhysicalProperties()
        {
            return base.getPhysicalProperties();
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double FTT()
        {
            return base.FTT();
        }


        /// <summary>
        /// The total volume getter and setter both go to base, so a value set here is the one read
        /// back.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getTotalVolume()
        {
            return base.getTotalVolume();
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override void setTotalVolume(double totalVolume)
        {
            base.setTotalVolume(totalVolume);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override double FV()
        {
            return base.FV();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override ComponentInterface[] getComponents()
        {
            return base.getComponents();
        }


        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double getGamma()
        {
            return base.getGamma();
        }


        /// <summary>
        /// The mixing-rule flag is set and read (isMixingRuleDefined) only through the base class.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override void setMixingRuleDefined(bool _mixingRuleDefined)
        {
            base.setMixingRuleDefined(_mixingRuleDefined);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double fVV()
        {
            return base.fVV();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override double FT()
        {
            return base.FT();
        }


        /// <summary>
        /// The model-taking overload, like the flag-only overload below, sets up reference phases
        /// entirely in the base class.
        /// </summary>
        [LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override void initRefPhases(bool gibbsRef, string model)
        {
            // model is passed as given.
            base.initRefPhases(gibbsRef, model);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override void initRefPhases(bool gibbsRef)
        {
            base.initRefPhases(gibbsRef);
        }


        /// <summary>
        /// The string passed here is a phase identifier forwarded unchanged. The Cv, Cp, enthalpy,
        /// entropy and viscosity overloads that take a string argument follow the same rule.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double getJouleThomsonCoefficient(string phase)
        {
            return base.getJouleThomsonCoefficient(phase);
        }


        [LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getCv(string phase)
        {
            return base.getCv(phase);
        }


        /// <summary>
        /// Pressure and temperature setters store values in the base class. The matching getters
        /// read those values back, so a set followed by a get returns the stored value.
        /// </summary>
        [LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override void setPressure(double pres)
        {
            base.setPressure(pres);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override PhaseInterface getPhase()
        {
            return base.getPhase();
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double getCp(string phase)
        {
            return base.getCp(phase);
        }


        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double FD()
        {
            return base.FD();
        }


        /// <summary>
        /// Returns the array built by the base class; whether it is a fresh copy is decided there.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double[] getMolarComposition()
        {
            return base.getMolarComposition();
        }


        /// <summary>
        /// The reaction mole changes go to the base with dn, and wholedN when given, unchanged. The
        /// component's own bookkeeping follows whatever the base does.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override void addMolesChemReac(int i1, double dn, double wholedN)
        {
            base.addMolesChemReac(i1, dn, wholedN);
        }


        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override void addMolesChemReac(int i1, double dn)
        {
            base.addMolesChemReac(i1, dn);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double FB()
        {
            return base.FB();
        }


        /// <summary>
        /// calcAij, calcAi, calcAiT, calcAT, calcBi, calcBij, calcA and calcB all take their
        /// component indices and counts as given. No range check happens in this class.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override double calcAij(int i1, int i2, PhaseInterface phase, double temperature, double pressure, int numberOfComponents)
        {
            return base.calcAij(i1, i2, phase, temperature, pressure, numberOfComponents);
        }


        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double gBV()
        {
            return base.gBV();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getCp0()
        {
            return base.getCp0();
        }


        /// <summary>
        /// Mass comes from the base using the components it holds, including those added here as
        /// ComponentKentEisenberg.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double getMass()
        {
            return base.getMass();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getPressure()
        {
            return base.getPressure();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override double calcAiT(int i1, PhaseInterface phase, double temperature, double pressure, int numberOfComponents)
        {
            return base.calcAiT(i1, phase, temperature, pressure, numberOfComponents);
        }


        [LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double gBB()
        {
            return base.gBB();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getTemperature()
        {
            return base.getTemperature();
        }


        /// <summary>
        /// The volume-correction flag is stored by the base class; getCorrectedVolume further down
        /// reads through base as well.
        /// </summary>
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override void useVolumeCorrection(bool useCorrection)
        {
            base.useVolumeCorrection(useCorrection);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override void setTemperature(double temp)
        {
            base.setTemperature(temp);
        }


        /// <summary>
        /// The dielectric constant and its first and second temperature derivatives forward
        /// separately, each with the temperature argument unchanged.
        /// </summary>
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double calcDiElectricConstant(double temperature)
        {
            return base.calcDiElectricConstant(temperature);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double getBi()
        {
            return base.getBi();
        }


        /// <summary>
        /// The argument name is kept as it appears here; the value is passed unchanged to the base
        /// setter.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override void setPhysicalPropertyType(int proertyType)
        {
            base.setPhysicalPropertyType(proertyType);
        }


        /// <summary>
        /// The one-index and two-index overloads of the infinite-dilution fugacity, and their log
        /// forms, each call their own base counterpart.
        /// </summary>
        [LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getLogInfiniteDiluteFugacity(int i1, int i2)
        {
            return base.getLogInfiniteDiluteFugacity(i1, i2);
        }


        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double getLogInfiniteDiluteFugacity(int i)
        {
            return base.getLogInfiniteDiluteFugacity(i);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override string getPhaseTypeName()
        {
            return base.getPhaseTypeName();
        }


        [LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double gb()
        {
            return base.gb();
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double getMixGibbsEnergy()
        {
            return base.getMixGibbsEnergy();
        }


        /// <summary>
        /// Resets only base-held physical-property state; this class holds none.
        /// </summary>
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override void resetPhysicalProperties()
        {
            base.resetPhysicalProperties();
        }


        /// <summary>
        /// The name overload and the index overload below are independent forwards, so a name is
        /// not turned into an index here.
        /// </summary>
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double getFugacity(string component)
        {
            return base.getFugacity(component);
        }


        [LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getFugacity(int i)
        {
            return base.getFugacity(i);
        }


        /// <summary>
        /// The root choice in preferRoot is applied by the base class's molar-volume solve.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override void calcMolarVolume(bool preferRoot)
        {
            base.calcMolarVolume(preferRoot);
        }


        [LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double fv()
        {
            return base.fv();
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double gV()
        {
            return base.gV();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getInternalEnergy()
        {
            return base.getInternalEnergy();
        }


        /// <summary>
        /// The log activity coefficient forwards to base and does not take the log of the constant
        /// 1.0 override in this class.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double getLogActivityCoefficient(int i1, int i2)
        {
            return base.getLogActivityCoefficient(i1, i2);
        }


        /// <summary>
        /// Indexing is done by the base class; a ComponentKentEisenberg comes back if that slot was
        /// filled by addcomponent here.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override ComponentInterface getComponentWithIndex(int i)
        {
            return base.getComponentWithIndex(i);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double getHID()
        {
            return base.getHID();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override bool isMixingRuleDefined()
        {
            return base.isMixingRuleDefined();
        }


        /// <summary>
        /// The attractive-term choice is stored by the base class and affects only the base
        /// calculations.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override void setAttractiveTerm(int i)
        {
            base.setAttractiveTerm(i);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double fb()
        {
            return base.fb();
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double getKappa()
        {
            return base.getKappa();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getHresTP()
        {
            return base.getHresTP();
        }


        [LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getAT()
        {
            return base.getAT();
        }


        /// <summary>
        /// Sets the molar volume held by the base class directly, without a solve in this layer.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override void setMolarVolume(double molarVolume)
        {
            base.setMolarVolume(molarVolume);
        }


        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double FDV()
        {
            return base.FDV();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double FDT()
        {
            return base.FDT();
        }


        /// <summary>
        /// Both physical-property initializers are left to base; the named form passes the name
        /// unchanged.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override void initPhysicalProperties(string name)
        {
            base.initPhysicalProperties(name);
        }


        [LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override void initPhysicalProperties()
        {
            base.initPhysicalProperties();
        }


        /// <summary>
        /// The older and current pH getters each forward to their own base member.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getpH_old()
        {
            return base.getpH_old();
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double getInfiniteDiluteFugacity(int i1, int i2)
        {
            return base.getInfiniteDiluteFugacity(i1, i2);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override double getInfiniteDiluteFugacity(int i)
        {
            return base.getInfiniteDiluteFugacity(i);
        }


        /// <summary>
        /// The composition type string is passed unchanged; the base class chooses the basis and
        /// builds the array.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double[] getComposition(string type)
        {
            return base.getComposition(type);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getpH()
        {
            return base.getpH();
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double[] groupTBPfractions()
        {
            return base.groupTBPfractions();
        }


        /// <summary>
        /// The GERG-2008 and AGA8 density and property members are computed by the base class from
        /// its current state.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override double[] getProperties_GERG2008()
        {
            return base.getProperties_GERG2008();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override double dFdVdV()
        {
            return base.dFdVdV();
        }


        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double getOsmoticCoefficient(int i)
        {
            return base.getOsmoticCoefficient(i);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override string getThermoPropertyModelName()
        {
            return base.getThermoPropertyModelName();
        }


        [LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double calcBi(int i1, PhaseInterface phase, double temperature, double pressure, int numberOfComponents)
        {
            return base.calcBi(i1, phase, temperature, pressure, numberOfComponents);
        }


        /// <summary>
        /// Uses the given system as passed; a system that does not hold this phase is handled, if
        /// at all, by the base class.
        /// </summary>
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double getWtFraction(SystemInterface system)
        {
            return base.getWtFraction(system);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double gVV()
        {
            return base.gVV();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getMeanIonicActivity(int i1, int i2)
        {
            return base.getMeanIonicActivity(i1, i2);
        }


        /// <summary>
        /// The array reference goes to the base class unchanged; its length must suit the base
        /// component count.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override void setMoleFractions(double[] moleFractions)
        {
            base.setMoleFractions(moleFractions);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override bool isConstantPhaseVolume()
        {
            return base.isConstantPhaseVolume();
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override int getNumberOfComponents()
        {
            return base.getNumberOfComponents();
        }


        /// <summary>
        /// Copies properties from the given phase through the base class only.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override void setProperties(PhaseInterface phase)
        {
            base.setProperties(phase);
        }


        /// <summary>
        /// Adds moles through the base class. Unlike addcomponent, no component object is created
        /// or replaced here.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override void addMoles(int component, double moles)
        {
            base.addMoles(component, moles);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double calcBij(int i1, int i2, PhaseInterface phase, double temperature, double pressure, int numberOfComponents)
        {
            return base.calcBij(i1, i2, phase, temperature, pressure, numberOfComponents);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getEnthalpy(string phase)
        {
            return base.getEnthalpy(phase);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double calcDiElectricConstantdT(double temperature)
        {
            return base.calcDiElectricConstantdT(temperature);
        }


        /// <summary>
        /// The symmetric excess Gibbs energy comes from the base class, not from the constant
        /// coefficient returned above.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override double getExessGibbsEnergySymetric()
        {
            return base.getExessGibbsEnergySymetric();
        }


        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double getdrhodT()
        {
            return base.getdrhodT();
        }


        [LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double calcAi(int i1, PhaseInterface phase, double temperature, double pressure, int numberOfComponents)
        {
            return base.calcAi(i1, phase, temperature, pressure, numberOfComponents);
        }


        /// <summary>
        /// The init type is stored by the base class and read back by getInitType further down.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override void setInitType(int type)
        {
            base.setInitType(type);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override double getdrhodP()
        {
            return base.getdrhodP();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override double getdrhodN()
        {
            return base.getdrhodN();
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double FBT()
        {
            return base.FBT();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double FBV()
        {
            return base.FBV();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getAntoineVaporPressure(double temperature)
        {
            return base.getAntoineVaporPressure(temperature);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double getEnthalpydT()
        {
            return base.getEnthalpydT();
        }


        /// <summary>
        /// Empties the fluid through the base class; componentArray slots are not touched in this
        /// class.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override void setEmptyFluid()
        {
            base.setEmptyFluid();
        }


        /// <summary>
        /// The typed and untyped physical-property setters forward independently.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override void setPhysicalProperties(int type)
        {
            base.setPhysicalProperties(type);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override void setPhysicalProperties()
        {
            base.setPhysicalProperties();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getEnthalpydP()
        {
            return base.getEnthalpydP();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getCvres()
        {
            return base.getCvres();
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double getNumberOfMolesInPhase()
        {
            return base.getNumberOfMolesInPhase();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double calcAT(int i1, PhaseInterface phase, double temperature, double pressure, int numberOfComponents)
        {
            return base.calcAT(i1, phase, temperature, pressure, numberOfComponents);
        }


        /// <summary>
        /// The name is stored by the base class, and getPhaseTypeName reads it back from there.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override void setPhaseTypeName(string name)
        {
            base.setPhaseTypeName(name);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double FBD()
        {
            return base.FBD();
        }


        /// <summary>
        /// The model string is passed unchanged for the base class to interpret.
        /// </summary>
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override void setMixingRuleGEModel(string mr)
        {
            base.setMixingRuleGEModel(mr);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override int getInitType()
        {
            return base.getInitType();
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double FBB()
        {
            return base.FBB();
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double calcDiElectricConstantdTdT(double temperature)
        {
            return base.calcDiElectricConstantdTdT(temperature);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double getCpres()
        {
            return base.getCpres();
        }


        /// <summary>
        /// The index overload and the name overload each forward without translating one into the
        /// other.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double getWtFrac(int i)
        {
            return base.getWtFrac(i);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double getWtFrac(string component_name)
        {
            return base.getWtFrac(component_name);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getATT()
        {
            return base.getATT();
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double getLogPureComponentFugacity(int i, bool atComposition)
        {
            return base.getLogPureComponentFugacity(i, atComposition);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double getLogPureComponentFugacity(int i)
        {
            return base.getLogPureComponentFugacity(i);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double dFdTdV()
        {
            return base.dFdTdV();
        }


        /// <summary>
        /// Both reference-phase setters, and the getters further down, go to the base class, so a
        /// phase set here is the one returned there.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override void setRefPhase(int i, PhaseInterface refPhase)
        {
            base.setRefPhase(i, refPhase);
        }


        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override void setRefPhase(PhaseInterface[] refPhase)
        {
            base.setRefPhase(refPhase);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double dFdTdT()
        {
            return base.dFdTdT();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getWtFractionOfWaxFormingComponents()
        {
            return base.getWtFractionOfWaxFormingComponents();
        }


        /// <summary>
        /// Reached through virtual dispatch from outside callers, but not from the four-argument
        /// addcomponent in this class, which calls the base version directly.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override void addcomponent(double moles)
        {
            base.addcomponent(moles);
        }


        /// <summary>
        /// The flow-rate unit and the volume unit strings are passed unchanged to the base class.
        /// </summary>
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double getFlowRate(string unit)
        {
            return base.getFlowRate(unit);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getVolume(string unit)
        {
            return base.getVolume(unit);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double getVolume()
        {
            return base.getVolume();
        }


        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override bool hasPlusFraction()
        {
            return base.hasPlusFraction();
        }


        [LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override PhaseInterface getRefPhase(int i)
        {
            return base.getRefPhase(i);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override PhaseInterface[] getRefPhase()
        {
            return base.getRefPhase();
        }


        /// <summary>
        /// The gas constant value is whatever the base class returns.
        /// </summary>
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double calcR()
        {
            return base.calcR();
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double getdPdrho()
        {
            return base.getdPdrho();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override double fBV()
        {
            return base.fBV();
        }


        /// <summary>
        /// The name lookup and the number lookup each forward separately; unknown names or
        /// out-of-range numbers are handled by the base class.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override ComponentInterface getComponent(string componentName)
        {
            return base.getComponent(componentName);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override ComponentInterface getComponent(int number)
        {
            return base.getComponent(number);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override double getDensity_GERG2008()
        {
            return base.getDensity_GERG2008();
        }


        [LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getdPdVTn()
        {
            return base.getdPdVTn();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getEntropydT()
        {
            return base.getEntropydT();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override double getEntropydP()
        {
            return base.getEntropydP();
        }


        /// <summary>
        /// The phase argument is passed to the base class as given, which may differ from this
        /// instance.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double calcB(PhaseInterface phase, double temperature, double pressure, int numberOfComponents)
        {
            return base.calcB(phase, temperature, pressure, numberOfComponents);
        }


        [LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getViscosity(string phase)
        {
            return base.getViscosity(phase);
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double getViscosity()
        {
            return base.getViscosity();
        }


        /// <summary>
        /// The two calcA overloads differ only by the leading component index, and each calls its
        /// matching base overload.
        /// </summary>
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double calcA(int i1, PhaseInterface phase, double temperature, double pressure, int numberOfComponents)
        {
            return base.calcA(i1, phase, temperature, pressure, numberOfComponents);
        }


        [LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override double calcA(PhaseInterface phase, double temperature, double pressure, int numberOfComponents)
        {
            return base.calcA(phase, temperature, pressure, numberOfComponents);
        }


        [LineNumberTable((ushort)1)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double getEntropy(string phase)
        {
            return base.getEntropy(phase);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double getPseudoCriticalTemperature()
        {
            return base.getPseudoCriticalTemperature();
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double fBB()
        {
            return base.fBB();
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [LineNumberTable((ushort)1)]
        public override double getCorrectedVolume()
        {
            return base.getCorrectedVolume();
        }


        /// <summary>
        /// Replaces the component array through the base class; later addcomponent calls write into
        /// componentArray as the base class leaves it.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override void setComponentArray(ComponentInterface[] componentArray)
        {
            base.setComponentArray(componentArray);
        }


        [LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
public override bool hasTBPFraction()
        {
            return base.hasTBPFraction();
        }


        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        public override double getOsmoticCoefficientOfWater()
        {
            return base.getOsmoticCoefficientOfWater();
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
[LineNumberTable((ushort)1)]
        [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
        public override double FnV()
        {
            return base.FnV();
        }


        /// <summary>
        /// Runs once, before the first instance is created or any static member is used, and calls
        /// PhaseGENRTL.cnq at that point. HideFromJava keeps it out of the Java-side view.
        /// </summary>
        [HideFromJava]
        static PhaseKentEisenberg()
        {
            // Calling cpg first is one way to make this run at a chosen time instead of at first
            // construction.
            PhaseGENRTL.cnq();
        }


        /// <summary>
        /// Used by the runtime formatter to rebuild a serialized instance. All restoring is done by
        /// the base constructor, since this class adds no fields.
        /// </summary>
        [HideFromJava]
        protected PhaseKentEisenberg(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }


        /// <summary>
        /// Gives callers an object-typed clone. NameSig maps it to a Java-side clone that returns
        /// Phase.
        /// </summary>
        [HideFromJava]
        [NameSig("clone", "()Lneqsim.thermo.phase.Phase;")]
        public object cph()
        {
            // This goes through the virtual clone override in this class, which returns
            // base.clone(), so the copy is made by PhaseGENRTL.
            return clone();
        }
    }
}
