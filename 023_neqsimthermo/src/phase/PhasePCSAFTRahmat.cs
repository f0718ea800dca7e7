/*
 * Defines PhasePCSAFTRahmat, a serializable phase type derived from PhasePCSAFT. Every member
 * declared here overrides an inherited virtual method and passes the call, with the same arguments
 * in the same order, to the base implementation. None of them computes anything or keeps state, so
 * every result, side effect and exception comes from the inherited PhasePCSAFT code. Each wrapper
 * is marked NoInlining, so the runtime keeps it as its own call frame rather than folding it into
 * callers. A subclass can still override any of these members, but the base call inside each one
 * always goes to the inherited version and never back into this class.
 */
namespace neqsim.thermo.phase
{
    [global::System.Serializable]
    public partial class PhasePCSAFTRahmat : global::neqsim.thermo.phase.PhasePCSAFT
    {
        /// <summary>
        /// The viscosity returned is exactly the inherited value for the current phase state.
        /// Editing this body changes viscosity only for this phase type and for subclasses that do
        /// not override it again.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getViscosity()
        {
            return base.getViscosity();
        }

        /// <summary>
        /// The index goes through without any range check of its own, so an out-of-range index
        /// succeeds or fails exactly as the base implementation decides.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override global::neqsim.thermo.phase.PhaseInterface getRefPhase(int i)
        {
            return base.getRefPhase(i);
        }

        /// <summary>
        /// This parameterless overload returns the same array reference the base call returns, with
        /// no wrapping or filtering. Overload resolution by arity keeps it separate from the
        /// indexed form above.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override global::neqsim.thermo.phase.PhaseInterface[] getRefPhase()
        {
            return base.getRefPhase();
        }

        /// <summary>
        /// fv takes no arguments, so its result depends only on state the phase already holds and
        /// on the inherited computation.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double fv()
        {
            return base.fv();
        }

        /// <summary>
        /// init adds no step before or after the base call, so the initialization order callers
        /// rely on is entirely the inherited one. Any work inserted here would run around every
        /// initialization of this phase type.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override void init()
        {
            // This is a non-virtual base call, so it cannot dispatch back into this override and
            // loop. If the base code makes virtual calls to other members, those still pass
            // through the matching overrides here, and each of them forwards straight back to the
            // base.
            base.init();
        }

        /// <summary>
        /// gV is forwarded unchanged, so its value is the inherited one. Keeping the override lets
        /// a subclass of this type replace it without touching the ancestors.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double gV()
        {
            return base.gV();
        }

        /// <summary>
        /// getg adds no adjustment to the inherited result. A change made here would also reach any
        /// base code that calls getg virtually on an instance of this type.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getg()
        {
            return base.getg();
        }

        /// <summary>
        /// getHID returns the base value directly. No caching happens here, so each call pays the
        /// full inherited cost.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getHID()
        {
            return base.getHID();
        }

        /// <summary>
        /// The phase argument, the two doubles and the int go on in their original order. d1 and d2
        /// share a type, so swapping them here would compile but silently change the base
        /// computation.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getb(
            global::neqsim.thermo.phase.PhaseInterface pi,
            double d1,
            double d2,
            int i)
        {
            return base.getb(pi, d1, d2, i);
        }

        /// <summary>
        /// geta has the same argument shape as getb and keeps the same strict order. Whatever the
        /// base does with a null phase argument also happens here, because the wrapper does no
        /// checking.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double geta(
            global::neqsim.thermo.phase.PhaseInterface pi,
            double d1,
            double d2,
            int i)
        {
            return base.geta(pi, d1, d2, i);
        }

        /// <summary>
        /// fb forwards with no arguments and adds nothing. Its value rests entirely on the phase
        /// state and the inherited code.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double fb()
        {
            return base.fb();
        }

        /// <summary>
        /// getZ returns the inherited value as is. Any code in this lineage that calls getZ
        /// virtually on this type gets exactly this path.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getZ()
        {
            return base.getZ();
        }

        /// <summary>
        /// The component name goes through unchanged. How a null, empty or unknown name is handled
        /// is decided only by the base implementation.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override global::neqsim.thermo.component.ComponentInterface getComponent(
            string str)
        {
            return base.getComponent(str);
        }

        /// <summary>
        /// getKappa is a straight pass-through. Overriding it in a subclass would bypass this
        /// wrapper but still reach the same base code, provided that subclass calls base.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getKappa()
        {
            return base.getKappa();
        }

        /// <summary>
        /// The index is not validated here. Its meaning and valid range are whatever the inherited
        /// getOsmoticCoefficient accepts.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getOsmoticCoefficient(int i)
        {
            return base.getOsmoticCoefficient(i);
        }

        /// <summary>
        /// This returns the array reference produced by the base call, neither copied nor changed
        /// here. Callers should treat its lifetime and ownership as the base defines them.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double[] getGradientVector()
        {
            return base.getGradientVector();
        }

        /// <summary>
        /// i1 and i2 go on in that order. Whether swapping them gives a different result is
        /// determined only by the base implementation.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getMeanIonicActivity(int i1, int i2)
        {
            return base.getMeanIonicActivity(i1, i2);
        }

        /// <summary>
        /// getInternalEnergy adds nothing to the inherited value. No unit conversion or scaling
        /// happens at this level.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getInternalEnergy()
        {
            return base.getInternalEnergy();
        }

        /// <summary>
        /// getGresTP returns the inherited result directly. Any exception raised in the base
        /// propagates to the caller, because there is no try block here.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getGresTP()
        {
            return base.getGresTP();
        }

        /// <summary>
        /// The component array reference is returned just as the base supplies it. Pairing this
        /// with setComponentArray below touches whatever storage the base keeps.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override global::neqsim.thermo.component.ComponentInterface[] getComponents()
        {
            return base.getComponents();
        }

        /// <summary>
        /// getA forwards with no arguments. Its result reflects only the current inherited state.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getA()
        {
            return base.getA();
        }

        /// <summary>
        /// The single double goes through untouched. The wrapper does not check its range or sign,
        /// so the base behaviour applies to zero, negative or NaN input.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getAntoineVaporPressure(double d)
        {
            return base.getAntoineVaporPressure(d);
        }

        /// <summary>
        /// getGibbsEnergy is the inherited value with no adjustment. Any mixing or excess terms
        /// come from the base implementation alone.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getGibbsEnergy()
        {
            return base.getGibbsEnergy();
        }

        /// <summary>
        /// All five arguments, int, phase, double, double, int, go on in their declared order. The
        /// two ints sit at opposite ends, so reordering them would still compile and silently
        /// change the meaning.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double calcBi(
            int i1,
            global::neqsim.thermo.phase.PhaseInterface pi,
            double d1,
            double d2,
            int i2)
        {
            return base.calcBi(i1, pi, d1, d2, i2);
        }

        /// <summary>
        /// setEmptyFluid performs no reset of its own, since no fields are declared here. Every
        /// state change it causes comes from the inherited method.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override void setEmptyFluid()
        {
            base.setEmptyFluid();
        }

        /// <summary>
        /// getdUdSdSVn adds nothing and takes no arguments. The derivative returned is exactly the
        /// inherited one.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getdUdSdSVn()
        {
            return base.getdUdSdSVn();
        }

        /// <summary>
        /// The double goes through unchanged to the base. No temperature check or default value is
        /// applied here.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double calcDiElectricConstantdT(double d)
        {
            return base.calcDiElectricConstantdT(d);
        }

        /// <summary>
        /// calcATT keeps the phase, double, double, int order of its four arguments. As with the
        /// other four-argument calculators, the two doubles must not be swapped.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double calcATT(
            global::neqsim.thermo.phase.PhaseInterface pi,
            double d1,
            double d2,
            int i)
        {
            return base.calcATT(pi, d1, d2, i);
        }

        /// <summary>
        /// getdPdrho returns the inherited value. The wrapper neither guards against division
        /// issues nor clamps the result.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getdPdrho()
        {
            return base.getdPdrho();
        }

        /// <summary>
        /// getpH_old is forwarded unchanged under its name as it stands. Its value comes entirely
        /// from the base code.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getpH_old()
        {
            return base.getpH_old();
        }

        /// <summary>
        /// The string returned is the base result, whether null, empty or a name. Nothing is
        /// substituted at this level.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override string getMixingRuleName()
        {
            return base.getMixingRuleName();
        }

        /// <summary>
        /// getHresTP adds nothing to the inherited result. It pairs with getGresTP above in having
        /// no local logic.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getHresTP()
        {
            return base.getHresTP();
        }

        /// <summary>
        /// calcAi forwards int, phase, double, double, int in declared order. Its argument shape
        /// matches calcBi and calcAiT, and every argument reaches the base untouched.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double calcAi(
            int i1,
            global::neqsim.thermo.phase.PhaseInterface pi,
            double d1,
            double d2,
            int i2)
        {
            return base.calcAi(i1, pi, d1, d2, i2);
        }

        /// <summary>
        /// This two-index overload goes to the base overload that also takes two ints. Arity-based
        /// resolution keeps the two forms from calling into each other here.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getActivityCoefficient(int i1, int i2)
        {
            return base.getActivityCoefficient(i1, i2);
        }

        /// <summary>
        /// The single-index overload reaches only the matching single-int base overload. An index
        /// that is out of range is handled as the base decides.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getActivityCoefficient(int i)
        {
            return base.getActivityCoefficient(i);
        }

        /// <summary>
        /// The flag goes straight to the base. Whatever state it toggles lives in inherited fields,
        /// and this class reads none of it directly.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override void useVolumeCorrection(bool b)
        {
            base.useVolumeCorrection(b);
        }

        /// <summary>
        /// dFdN passes its index unchanged. No per-component caching happens here, so each call
        /// reaches the base computation.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double dFdN(int i)
        {
            return base.dFdN(i);
        }

        /// <summary>
        /// fVVV takes no arguments and returns the inherited value. No local correction term is
        /// added.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double fVVV()
        {
            return base.fVVV();
        }

        /// <summary>
        /// The integer form selects by index and goes to the base overload that takes an int. It
        /// never reaches the string form.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getWtFrac(int i)
        {
            return base.getWtFrac(i);
        }

        /// <summary>
        /// The string form passes the name unchanged. A name that matches no component behaves as
        /// the base defines.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getWtFrac(string str)
        {
            return base.getWtFrac(str);
        }

        /// <summary>
        /// This four-argument calcAT begins with the phase argument. Because the five-argument form
        /// starts with an int, each call site binds to exactly one overload by type.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double calcAT(
            global::neqsim.thermo.phase.PhaseInterface pi,
            double d1,
            double d2,
            int i)
        {
            return base.calcAT(pi, d1, d2, i);
        }

        /// <summary>
        /// The five-argument calcAT keeps its leading int and trailing int in place. It reaches
        /// only the base overload with that same signature.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double calcAT(
            int i1,
            global::neqsim.thermo.phase.PhaseInterface pi,
            double d1,
            double d2,
            int i2)
        {
            return base.calcAT(i1, pi, d1, d2, i2);
        }

        /// <summary>
        /// The four double[][] arrays and the string[][] array go on by reference, not copied here,
        /// so the base works on the caller's arrays. The order darr1, darr2, darr3, strarr, darr4
        /// must match the base signature exactly.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override void setParams(
            global::neqsim.thermo.phase.PhaseInterface pi,
            double[][] darr1,
            double[][] darr2,
            double[][] darr3,
            string[][] strarr,
            double[][] darr4)
        {
            // No validation of array sizes or nulls happens before this call. Any mismatch
            // surfaces from inside the base.
            base.setParams(pi, darr1, darr2, darr3, strarr, darr4);
        }

        /// <summary>
        /// Unlike the parameterless getdUdSVn, this derivative takes a phase argument, which goes
        /// through unchanged.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getdUdVdVSn(
            global::neqsim.thermo.phase.PhaseInterface pi)
        {
            return base.getdUdVdVSn(pi);
        }

        /// <summary>
        /// The Throws attribute lists IsNaNException and TooManyIterationsException. With no try
        /// block here, either one reaches the caller unchanged, so callers of molarVolume2 must
        /// still handle both.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Throws(new string[]
            {
                "neqsim.util.exception.IsNaNException",
                "neqsim.util.exception.TooManyIterationsException"
            })]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double molarVolume2(
            double d1,
            double d2,
            double d3,
            double d4,
            int i)
        {
            // The four doubles and the int go on in their original positions. With four same-typed
            // doubles, a reordering here would compile and silently corrupt the result.
            return base.molarVolume2(d1, d2, d3, d4, i);
        }

        /// <summary>
        /// The model name comes from the base as is. This class does not supply a name of its own.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override string getThermoPropertyModelName()
        {
            return base.getThermoPropertyModelName();
        }

        /// <summary>
        /// getCvres returns the inherited value. It adds no ideal-gas part and no scaling of its
        /// own.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getCvres()
        {
            return base.getCvres();
        }

        /// <summary>
        /// The array reference goes to the base unchanged and uncopied. Later changes the caller
        /// makes to that array may be seen through whatever the base stores.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override void setComponentArray(
            global::neqsim.thermo.component.ComponentInterface[] ciarr)
        {
            base.setComponentArray(ciarr);
        }

        /// <summary>
        /// calcAij passes two leading ints, the phase, two doubles and a trailing int, all in
        /// declared order. The two leading ints must not be swapped, because the base may treat
        /// them asymmetrically.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double calcAij(
            int i1,
            int i2,
            global::neqsim.thermo.phase.PhaseInterface pi,
            double d1,
            double d2,
            int i3)
        {
            return base.calcAij(i1, i2, pi, d1, d2, i3);
        }

        /// <summary>
        /// getMixGibbsEnergy is the inherited value unchanged. It has no local logic, just like
        /// getGibbsEnergy and getExessGibbsEnergy.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getMixGibbsEnergy()
        {
            return base.getMixGibbsEnergy();
        }

        /// <summary>
        /// The init type is stored or acted on only by the base. This wrapper imposes no range on
        /// the int.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override void setInitType(int i)
        {
            base.setInitType(i);
        }

        /// <summary>
        /// getExessGibbsEnergy keeps its name as it stands and forwards without change. The
        /// inherited result is returned directly.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getExessGibbsEnergy()
        {
            return base.getExessGibbsEnergy();
        }

        /// <summary>
        /// The unit string goes through unchanged. Unrecognised units are handled, or rejected, by
        /// the base alone.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getCv(string str)
        {
            return base.getCv(str);
        }

        /// <summary>
        /// The parameterless getCv reaches only the matching base overload. It never passes through
        /// the string form here.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getCv()
        {
            return base.getCv();
        }

        /// <summary>
        /// getPressureRepulsive returns the inherited value. No attractive contribution is added or
        /// removed at this level.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getPressureRepulsive()
        {
            return base.getPressureRepulsive();
        }

        /// <summary>
        /// This getCp overload passes the string unchanged, just as getCv(string) does. Unit
        /// handling belongs entirely to the base.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getCp(string str)
        {
            return base.getCp(str);
        }

        /// <summary>
        /// The parameterless getCp resolves to the base overload with no arguments. Its value is
        /// unmodified.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getCp()
        {
            return base.getCp();
        }

        /// <summary>
        /// FDV, under its name as it stands, returns the base value directly.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double FDV()
        {
            return base.FDV();
        }

        /// <summary>
        /// calcAiT keeps the int, phase, double, double, int order used by calcAi. The same
        /// same-type swap risk applies to both its doubles and its ints.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double calcAiT(
            int i1,
            global::neqsim.thermo.phase.PhaseInterface pi,
            double d1,
            double d2,
            int i2)
        {
            return base.calcAiT(i1, pi, d1, d2, i2);
        }

        /// <summary>
        /// FDT is forwarded with no arguments. Its value is the inherited one.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double FDT()
        {
            return base.FDT();
        }

        /// <summary>
        /// Both indices go to the base in order. Whether the two-index and one-index results agree
        /// for a given component depends only on the base code.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getInfiniteDiluteFugacity(int i1, int i2)
        {
            return base.getInfiniteDiluteFugacity(i1, i2);
        }

        /// <summary>
        /// The single-index form binds to the one-int base overload. No default second index is
        /// filled in here.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getInfiniteDiluteFugacity(int i)
        {
            return base.getInfiniteDiluteFugacity(i);
        }

        /// <summary>
        /// The array returned is the base's own reference. The wrapper adds no length check or
        /// copy.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double[] dFdxMatrix()
        {
            return base.dFdxMatrix();
        }

        /// <summary>
        /// The phase type name goes through unchanged. No validation against allowed names happens
        /// here.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override void setPhaseTypeName(string str)
        {
            base.setPhaseTypeName(str);
        }

        /// <summary>
        /// This returns the jagged array reference exactly as the base produces it. Row lengths and
        /// ownership follow the base implementation.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double[][] dFdxdxMatrix()
        {
            return base.dFdxdxMatrix();
        }

        /// <summary>
        /// The name test is done entirely by the base. A null or differently cased name gives
        /// whatever result the base defines.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override bool hasComponent(string str)
        {
            return base.hasComponent(str);
        }

        /// <summary>
        /// getBi returns the inherited value. No per-phase adjustment is applied.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getBi()
        {
            return base.getBi();
        }

        /// <summary>
        /// The flag comes straight from the base state. This class keeps no override value of its
        /// own.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override bool isConstantPhaseVolume()
        {
            return base.isConstantPhaseVolume();
        }

        /// <summary>
        /// getEnthalpydP adds nothing to the inherited derivative. The sign and units are those of
        /// the base.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getEnthalpydP()
        {
            return base.getEnthalpydP();
        }

        /// <summary>
        /// FBV is forwarded without arguments, and the inherited value is returned.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double FBV()
        {
            return base.FBV();
        }

        /// <summary>
        /// getEnthalpydT returns the base derivative unchanged. It is independent of the
        /// getEnthalpydP wrapper above.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getEnthalpydT()
        {
            return base.getEnthalpydT();
        }

        /// <summary>
        /// FBT keeps its name as it stands and returns the base value directly.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double FBT()
        {
            return base.FBT();
        }

        /// <summary>
        /// calcf performs no local computation. Its result and any exception come from the base.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double calcf()
        {
            return base.calcf();
        }

        /// <summary>
        /// calcg mirrors calcf and forwards with no arguments. The value returned is the inherited
        /// one.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double calcg()
        {
            return base.calcg();
        }

        /// <summary>
        /// The parameterless derivative goes to the base. It is not the same as getdUdVdVSn, which
        /// takes a phase argument.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double getdUdSVn()
        {
            return base.getdUdSVn();
        }

        /// <summary>
        /// This three-argument overload passes the int and both doubles in order. Any change in
        /// moles happens only inside the base code.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override void addMolesChemReac(int i, double d1, double d2)
        {
            base.addMolesChemReac(i, d1, d2);
        }

        /// <summary>
        /// The two-argument form binds to the matching base overload. It does not route through the
        /// three-argument version here.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override void addMolesChemReac(int i, double d)
        {
            base.addMolesChemReac(i, d);
        }

        /// <summary>
        /// Fn takes no arguments and returns the inherited value unchanged.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double Fn()
        {
            return base.Fn();
        }

        /// <summary>
        /// FBD, under its name as it stands, is the last pass-through. Like every member here, it
        /// adds no behaviour beyond calling its base version.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [global::IKVM.Attributes.Modifiers(global::IKVM.Attributes.Modifiers.Public | global::IKVM.Attributes.Modifiers.Bridge | global::IKVM.Attributes.Modifiers.Synthetic)]
        [global::IKVM.Attributes.LineNumberTable(1)]
        public override double FBD()
        {
            return base.FBD();
        }
    }
}
