/*
 * Models a solid gas-hydrate phase on top of the general Phase class. The constructor sets a
 * string, hydrateModel, and addcomponent uses it to pick the component class it stores. The three
 * CPA fluid-model names lead to ComponentHydrateGF, and every other name leads to
 * ComponentHydratePVTsim. molarVolume treats each component as a ComponentHydrate and reads the
 * lattice structure from component 0. It adds up per-component cavity terms over two cavity types
 * and divides by the lattice molar volume at the given temperature. setSolidRefFluidPhase passes a
 * reference phase to components named water. Construction sets the model string before any
 * addcomponent call, and the other overrides forward to Phase unchanged.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using System.Security.Permissions;
using IKVM.Attributes;
using IKVM.Runtime;
using ikvm.@internal;
using java.io;
using java.lang;
using neqsim.physicalProperties;
using neqsim.physicalProperties.physicalPropertySystem;
using neqsim.thermo;
using neqsim.thermo.component;
using neqsim.thermo.system;
using neqsim.util.exception;
namespace neqsim.thermo.phase
{
  /// <summary>
  /// The class is Serializable and has a protected constructor taking SerializationInfo, so .NET
  /// serialization can rebuild an instance through Phase's own deserialization constructor.
  /// hydrateModel is the only instance field this subclass adds.
  /// </summary>
  [Serializable]
  public class PhaseHydrate : Phase
  {
    /// <summary>
    /// Java-style serialization version tag; no member of this class reads it.
    /// </summary>
    private const long serialVersionUID = 1000L;
    /// <summary>
    /// Holds PVTsimHydrateModel or CPAHydrateModel, as assigned by the public constructors.
    /// addcomponent compares it as exact, case-sensitive text, so any other value selects the
    /// PVTsim component class, including the CPA name with different casing. The field is internal,
    /// so code elsewhere in the assembly can change it. A change affects only components added
    /// after it, because existing array slots are not rebuilt.
    /// </summary>
    internal string hydrateModel;

    /// <summary>
    /// Type initializer: runs once before the first use of PhaseHydrate and does nothing except
    /// call Phase.clu.
    /// </summary>
    [HideFromJava]
    static PhaseHydrate()
    {
      Phase.clu();
    }

    /// <summary>
    /// Deserialization path: passes info and context to Phase and assigns nothing itself.
    /// hydrateModel and phaseTypeName therefore hold only what the base restores, not the defaults
    /// the public constructors assign.
    /// </summary>
    [HideFromJava]
    protected PhaseHydrate(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
    }

    /// <summary>
    /// Parameterless constructor: always selects the PVTsim model, so later addcomponent calls
    /// create ComponentHydratePVTsim objects, and it stores hydrate as the phase type name.
    /// </summary>
    [LineNumberTable(new byte[] {159, 172, 232, 57, 235, 72, 107})]
    public PhaseHydrate()
      : base()
    {
      this.hydrateModel = "PVTsimHydrateModel";
      this.phaseTypeName = "hydrate";
    }

    /// <summary>
    /// Chooses the hydrate model from a fluid model name. Matching is exact and case-sensitive:
    /// CPA-SRK-EOS gives CPAHydrateModel, while cpa-srk-eos or SRK-EOS give PVTsimHydrateModel.
    /// </summary>
    [LineNumberTable(new byte[] {159, 183, 232, 46, 235, 83, 104, 107, 124, 109, 107, 98, 139})]
    public PhaseHydrate(string fluidModel)
      : base()
    {
      // The default is assigned first so the field holds a value before any branch runs; the
      // empty-string and fall-through branches restate the same value.
      this.hydrateModel = "PVTsimHydrateModel";
      if (java.lang.String.instancehelper_isEmpty(fluidModel))
      {
        this.hydrateModel = "PVTsimHydrateModel";
      }
      else if (java.lang.String.instancehelper_equals(fluidModel, "CPAs-SRK-EOS-miberix") || java.lang.String.instancehelper_equals(fluidModel, "CPAs-SRK-EOS") || java.lang.String.instancehelper_equals(fluidModel, "CPA-SRK-EOS"))
      {
        // Any of the three CPA name variants ends here, and addcomponent will then build
        // ComponentHydrateGF objects.
        this.hydrateModel = "CPAHydrateModel";
      }
      else
      {
        // Every other non-empty name, for example SRK-EOS, keeps the PVTsim model.
        this.hydrateModel = "PVTsimHydrateModel";
      }
    }

    /// <summary>
    /// Returns the component at index i from Phase. molarVolume casts what this returns to
    /// ComponentHydrate, and setSolidRefFluidPhase does the same with componentArray entries, so
    /// both need hydrate components in those slots.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override ComponentInterface getComponent(int i)
    {
      return base.getComponent(i);
    }

    /// <summary>
    /// Computes the hydrate molar volume from cavity terms. The result is 1 plus, over cavity types
    /// 0 and 1 and over the components, the sum of getCavprwat(s,c) times calcYKI(s,c,this),
    /// divided by getMolarVolumeHydrate(s,T), where s is the structure of component 0. With two
    /// components, products of 0.05 and 0.06 for cavity 0 and 0.12 and 0 for cavity 1 give a
    /// numerator of 1.23, and a lattice volume of 2.0 returns 0.615. The pressure, A, B and phase
    /// arguments are not read.
    /// </summary>
    [Throws(new string[] {"neqsim.util.exception.IsNaNException", "neqsim.util.exception.TooManyIterationsException"})]
    [LineNumberTable(new byte[] {20, 102, 114, 100, 100, 116, 52, 36, 45, 232, 70, 110, 34})]
    public override double molarVolume(
      double pressure,
      double temperature,
      double A,
      double B,
      int phase)
    {
      // Because the sum starts at 1.0, a phase with no components, or with all products zero,
      // yields 1 divided by the lattice molar volume.
      double numerator = 1.0;
      // The structure comes from component 0 alone and is applied to every component. Component 0
      // must therefore exist and be a ComponentHydrate even when numberOfComponents is zero.
      int hydrateStructure = ((ComponentHydrate) this.getComponent(0)).getHydrateStructure();
      int cavityType = 0;
      // Two cavity types, indices 0 and 1, are summed; the outer loop runs exactly twice.
      while (cavityType < 2)
      {
        int componentIndex = 0;
        // The loop is bounded by the numberOfComponents field, not by the length of
        // componentArray, so slots past that count are never visited.
        while (componentIndex < this.numberOfComponents)
        {
          // calcYKI receives this phase object as an argument. It is called once per component and
          // cavity type on every molarVolume call, so with three components there are six calls.
          numerator += ((ComponentHydrate) this.getComponent(componentIndex)).getCavprwat(hydrateStructure, cavityType) * ((ComponentHydrate) this.getComponent(componentIndex)).calcYKI(hydrateStructure, cavityType, this);
          ++componentIndex;
        }
        ++cavityType;
      }
      // This is plain floating-point division, so a zero lattice volume yields infinity or NaN
      // rather than an exception.
      return numerator / ((ComponentHydrate) this.getComponent(0)).getMolarVolumeHydrate(hydrateStructure, temperature);
    }

    /// <summary>
    /// Copies the phase through Phase.clone and casts the result to PhaseHydrate. If a Java-type
    /// exception is raised, it is logged and null is returned, so callers need a null check; other
    /// exceptions propagate to the caller.
    /// </summary>
    [LineNumberTable(new byte[] {5, 130, 127, 4, 99, 176})]
    public virtual PhaseHydrate clone()
    {
      PhaseHydrate phaseHydrate = null;
      try
      {
        phaseHydrate = (PhaseHydrate) base.clone();
      }
      catch (System.Exception ex)
      {
        // Converts the caught .NET exception to its java.lang.Exception form. A null result means
        // no such form exists, and the original exception is rethrown unchanged.
        java.lang.Exception exception = ByteCodeHelper.MapException<java.lang.Exception>(ex, ByteCodeHelper.MapFlags.None);
        if (exception == null)
          throw;
        // After logging, phaseHydrate is still null and is returned as such.
        Phase.logger.error("Cloning failed.", exception);
      }
      return phaseHydrate;
    }

    /// <summary>
    /// Adds a component in slot compNumber. Phase's single-argument addcomponent receives only
    /// molesInPhase, and then the slot is overwritten with a hydrate component whose class depends
    /// on hydrateModel. compNumber must be a valid index of componentArray, and any object already
    /// in that slot is replaced.
    /// </summary>
    [LineNumberTable(new byte[] {37, 168, 114, 104, 44, 161, 98, 104, 44, 225, 72})]
    public override void addcomponent(
      string componentName,
      double moles,
      double molesInPhase,
      int compNumber)
    {
      base.addcomponent(molesInPhase);
      // The exact text CPAHydrateModel is the one value that selects ComponentHydrateGF; anything
      // else falls to the PVTsim class.
      if (java.lang.String.instancehelper_equals(this.hydrateModel, "CPAHydrateModel"))
        this.componentArray[compNumber] = new ComponentHydrateGF(componentName, moles, molesInPhase, compNumber);
      else
        this.componentArray[compNumber] = new ComponentHydratePVTsim(componentName, moles, molesInPhase, compNumber);
    }

    /// <summary>
    /// The full initialisation forwards all five arguments to Phase in the same order and adds no
    /// hydrate-specific step.
    /// </summary>
    [LineNumberTable(new byte[] {59, 113})]
    public override void init(
      double totalNumberOfMoles,
      int numberOfComponents,
      int type,
      int phase,
      double beta)
    {
      base.init(totalNumberOfMoles, numberOfComponents, type, phase, beta);
    }

    /// <summary>
    /// The body is empty, so any mixing-rule type passed here is ignored and the phase state does
    /// not change.
    /// </summary>
    public override void resetMixingRule(int type)
    {
    }

    /// <summary>
    /// Passes refPhase to each component named exactly water among the first numberOfComponents
    /// slots; other components keep their current reference. With no water component nothing
    /// happens, and two water entries would both receive the same refPhase object.
    /// </summary>
    [LineNumberTable(new byte[] {74, 100, 121, 19, 237, 69})]
    public virtual void setSolidRefFluidPhase(PhaseInterface refPhase)
    {
      for (int index = 0; index < this.numberOfComponents; ++index)
      {
        // The cast requires the water component to be a ComponentHydrate. Names are compared
        // case-sensitively, so an entry named Water is skipped.
        if (java.lang.String.instancehelper_equals(this.componentArray[index].getName(), "water"))
          ((ComponentHydrate) this.componentArray[index]).setSolidRefFluidPhase(refPhase);
      }
    }

    /// <summary>
    /// The pressure derivative is forwarded to Phase; this class supplies no hydrate-specific
    /// version.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getdPdTVn()
    {
      return base.getdPdTVn();
    }

    /// <summary>
    /// Forwarded to Phase unchanged; this phase adds no pseudo-critical calculation of its own.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getPseudoCriticalPressure()
    {
      return base.getPseudoCriticalPressure();
    }

    /// <summary>
    /// This equation-of-state derivative is forwarded to Phase. Of the calculations shown in this
    /// class, molarVolume above is the volume routine overridden with its own body.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double FVV()
    {
      return base.FVV();
    }

    /// <summary>
    /// The unit string is passed through untouched, so Phase decides which units are accepted.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getDensity(string str)
    {
      return base.getDensity(str);
    }

    /// <summary>
    /// Density in Phase's default unit; this class adds no conversion or hydrate-specific density.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getDensity()
    {
      return base.getDensity();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getAiT()
    {
      return base.getAiT();
    }

    /// <summary>
    /// Residual entropy at constant temperature and volume, forwarded unchanged to Phase.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getSresTV()
    {
      return base.getSresTV();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double FnB()
    {
      return base.FnB();
    }

    /// <summary>
    /// The unit string is forwarded as given; the obsolete getConductivity pair further down
    /// forwards in the same way.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getThermalConductivity(
      string str)
    {
      return base.getThermalConductivity(str);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getThermalConductivity()
    {
      return base.getThermalConductivity();
    }

    /// <summary>
    /// All six arguments go to Phase in their original order, and this class keeps no copy of the
    /// parameter arrays.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override void setParams(
      PhaseInterface pi,
      double[][] darr1,
      double[][] darr2,
      double[][] darr3,
      string[][] strarr,
      double[][] darr4)
    {
      base.setParams(pi, darr1, darr2, darr3, strarr, darr4);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getDensity_AGA8()
    {
      return base.getDensity_AGA8();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getSresTP()
    {
      return base.getSresTP();
    }

    /// <summary>
    /// The no-argument init forwards to Phase; the five-argument init above also only forwards, so
    /// neither adds hydrate-specific work.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override void init()
    {
      base.init();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getMoleFraction()
    {
      return base.getMoleFraction();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getExessGibbsEnergy()
    {
      return base.getExessGibbsEnergy();
    }

    /// <summary>
    /// The name lookup is done entirely by Phase. setSolidRefFluidPhase does not call this but runs
    /// its own exact-name scan over componentArray.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override bool hasComponent(string str)
    {
      return base.hasComponent(str);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getg()
    {
      return base.getg();
    }

    /// <summary>
    /// Arguments are passed through in order. Removing a component leaves hydrateModel as it was,
    /// so components added afterwards follow the same model.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override void removeComponent(string str, double d1, double d2, int i)
    {
      base.removeComponent(str, d1, d2, i);
    }

    /// <summary>
    /// The overloads with and without the boolean flag both forward to Phase with their arguments
    /// unchanged.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getPureComponentFugacity(int i, bool b)
    {
      return base.getPureComponentFugacity(i, b);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getPureComponentFugacity(int i)
    {
      return base.getPureComponentFugacity(i);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getGresTP()
    {
      return base.getGresTP();
    }

    /// <summary>
    /// Forwards the type to Phase, unlike resetMixingRule, whose body is empty in this class.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override void setMixingRule(int i)
    {
      base.setMixingRule(i);
    }

    /// <summary>
    /// Mixing-rule quantity b is forwarded with all four arguments; geta below does the same for a.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getb(PhaseInterface pi, double d1, double d2, int i)
    {
      return base.getb(pi, d1, d2, i);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double geta(PhaseInterface pi, double d1, double d2, int i)
    {
      return base.geta(pi, d1, d2, i);
    }

    /// <summary>
    /// Returns what Phase returns for the component array. addcomponent writes its hydrate
    /// components into componentArray, the field that molarVolume and setSolidRefFluidPhase read
    /// from.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override ComponentInterface[] getcomponentArray()
    {
      return base.getcomponentArray();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getActivityCoefficientUnSymetric(int i)
    {
      return base.getActivityCoefficientUnSymetric(i);
    }

    /// <summary>
    /// The compressibility factor is forwarded to Phase; nothing here derives it from molarVolume.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getZ()
    {
      return base.getZ();
    }

    /// <summary>
    /// Marked Obsolete. Like getThermalConductivity, it has a string form and a no-argument form,
    /// and both forward to Phase.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [Obsolete]
    public override double getConductivity(string str)
    {
      return base.getConductivity(str);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    [Obsolete]
    public override double getConductivity()
    {
      return base.getConductivity();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getHresdP()
    {
      return base.getHresdP();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double Fn()
    {
      return base.Fn();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getMolalMeanIonicActivity(int i1, int i2)
    {
      return base.getMolalMeanIonicActivity(i1, i2);
    }

    /// <summary>
    /// Forwarded to Phase. The loops in molarVolume and setSolidRefFluidPhase stop at the
    /// numberOfComponents field, so the component count bounds both.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override void setNumberOfComponents(int i)
    {
      base.setNumberOfComponents(i);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double dFdT()
    {
      return base.dFdT();
    }

    /// <summary>
    /// Normalisation happens in Phase; hydrate components get no extra treatment here.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override void normalize()
    {
      base.normalize();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double dFdV()
    {
      return base.dFdV();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getActivityCoefficient(int i1, int i2)
    {
      return base.getActivityCoefficient(i1, i2);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getActivityCoefficient(int i)
    {
      return base.getActivityCoefficient(i);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getB()
    {
      return base.getB();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getA()
    {
      return base.getA();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double FTV()
    {
      return base.FTV();
    }

    /// <summary>
    /// The flag is stored through Phase; this class never reads it.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override void setConstantPhaseVolume(bool b)
    {
      base.setConstantPhaseVolume(b);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getHelmholtzEnergy()
    {
      return base.getHelmholtzEnergy();
    }

    /// <summary>
    /// Forwarded to Phase; initPhysicalProperties and setPhysicalProperties further down also
    /// forward without adding anything.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override PhysicalPropertiesInterface getPhysicalProperties()
    {
      return base.getPhysicalProperties();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double FTT()
    {
      return base.FTT();
    }

    /// <summary>
    /// The getter and setTotalVolume below both forward to Phase, and molarVolume above does not
    /// read the total volume.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getTotalVolume()
    {
      return base.getTotalVolume();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override void setTotalVolume(double d)
    {
      base.setTotalVolume(d);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double FV()
    {
      return base.FV();
    }

    /// <summary>
    /// Returns Phase's view of the components; its entries are the objects addcomponent stored.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override ComponentInterface[] getComponents()
    {
      return base.getComponents();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getGamma()
    {
      return base.getGamma();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override void setMixingRuleDefined(bool b)
    {
      base.setMixingRuleDefined(b);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double fVV()
    {
      return base.fVV();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double FT()
    {
      return base.FT();
    }

    /// <summary>
    /// Reference-phase setup forwards to Phase in both overloads. The water-specific reference set
    /// by setSolidRefFluidPhase is a separate call.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override void initRefPhases(bool b, string str)
    {
      base.initRefPhases(b, str);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override void initRefPhases(bool b)
    {
      base.initRefPhases(b);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getJouleThomsonCoefficient(
      string str)
    {
      return base.getJouleThomsonCoefficient(str);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getJouleThomsonCoefficient()
    {
      return base.getJouleThomsonCoefficient();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getCv(string str)
    {
      return base.getCv(str);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getCv()
    {
      return base.getCv();
    }

    /// <summary>
    /// The pressure is stored through Phase; molarVolume above does not read its own pressure
    /// argument.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override void setPressure(double d)
    {
      base.setPressure(d);
    }

    /// <summary>
    /// Returns whatever Phase reports as the phase object, without casting to PhaseHydrate.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override PhaseInterface getPhase()
    {
      return base.getPhase();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getCp(string str)
    {
      return base.getCp(str);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getCp()
    {
      return base.getCp();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double FD()
    {
      return base.FD();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double[] getMolarComposition()
    {
      return base.getMolarComposition();
    }

    /// <summary>
    /// Both overloads pass the component index and amounts to Phase unchanged.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override void addMolesChemReac(int i, double d1, double d2)
    {
      base.addMolesChemReac(i, d1, d2);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override void addMolesChemReac(int i, double d)
    {
      base.addMolesChemReac(i, d);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double FB()
    {
      return base.FB();
    }

    /// <summary>
    /// The binary attraction term is passed through with all six arguments. resetMixingRule in this
    /// class has an empty body, so it does not alter what this returns.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double calcAij(
      int i1,
      int i2,
      PhaseInterface pi,
      double d1,
      double d2,
      int i3)
    {
      return base.calcAij(i1, i2, pi, d1, d2, i3);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double gBV()
    {
      return base.gBV();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getCp0()
    {
      return base.getCp0();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getMass()
    {
      return base.getMass();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getPressure()
    {
      return base.getPressure();
    }

    /// <summary>
    /// The temperature derivative of the attraction term is forwarded with all five arguments.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double calcAiT(
      int i1,
      PhaseInterface pi,
      double d1,
      double d2,
      int i2)
    {
      return base.calcAiT(i1, pi, d1, d2, i2);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double gBB()
    {
      return base.gBB();
    }

    /// <summary>
    /// molarVolume takes temperature as an argument rather than calling this getter, so the value a
    /// caller passes there can differ from the one stored here.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getTemperature()
    {
      return base.getTemperature();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override void useVolumeCorrection(bool b)
    {
      base.useVolumeCorrection(b);
    }

    /// <summary>
    /// Stores the temperature through Phase. molarVolume uses the temperature it receives as an
    /// argument, not this stored value.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override void setTemperature(double d)
    {
      base.setTemperature(d);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double calcDiElectricConstant(double d)
    {
      return base.calcDiElectricConstant(d);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getBi()
    {
      return base.getBi();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override void setPhysicalPropertyType(int i)
    {
      base.setPhysicalPropertyType(i);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getActivityCoefficientSymetric(
      int i)
    {
      return base.getActivityCoefficientSymetric(i);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getLogInfiniteDiluteFugacity(
      int i1,
      int i2)
    {
      return base.getLogInfiniteDiluteFugacity(i1, i2);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getLogInfiniteDiluteFugacity(
      int i)
    {
      return base.getLogInfiniteDiluteFugacity(i);
    }

    /// <summary>
    /// Returns the name Phase holds. The parameterless constructor sets phaseTypeName to hydrate,
    /// and setPhaseTypeName can overwrite it.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override string getPhaseTypeName()
    {
      return base.getPhaseTypeName();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double gb()
    {
      return base.gb();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getMixGibbsEnergy()
    {
      return base.getMixGibbsEnergy();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override void resetPhysicalProperties()
    {
      base.resetPhysicalProperties();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getFugacity(string str)
    {
      return base.getFugacity(str);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getFugacity(int i)
    {
      return base.getFugacity(i);
    }

    /// <summary>
    /// Forwarded to Phase; whether that path reaches the molarVolume override above is decided
    /// inside Phase.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override void calcMolarVolume(bool b)
    {
      base.calcMolarVolume(b);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double fv()
    {
      return base.fv();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double gV()
    {
      return base.gV();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getLogActivityCoefficient(int i1, int i2)
    {
      return base.getLogActivityCoefficient(i1, i2);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getInternalEnergy()
    {
      return base.getInternalEnergy();
    }

    /// <summary>
    /// Index lookup forwarded to Phase with no cast applied here.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override ComponentInterface getComponentWithIndex(
      int i)
    {
      return base.getComponentWithIndex(i);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getHID()
    {
      return base.getHID();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override bool isMixingRuleDefined()
    {
      return base.isMixingRuleDefined();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getSoundSpeed()
    {
      return base.getSoundSpeed();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override void setAttractiveTerm(int i)
    {
      base.setAttractiveTerm(i);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double fb()
    {
      return base.fb();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getKappa()
    {
      return base.getKappa();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getHresTP()
    {
      return base.getHresTP();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getAT()
    {
      return base.getAT();
    }

    /// <summary>
    /// Returns the molar volume stored by Phase; this getter does not call molarVolume above.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getMolarVolume()
    {
      return base.getMolarVolume();
    }

    /// <summary>
    /// Stores a molar volume through Phase, which may differ from what molarVolume above would
    /// compute.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override void setMolarVolume(double d)
    {
      base.setMolarVolume(d);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double FDV()
    {
      return base.FDV();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double FDT()
    {
      return base.FDT();
    }

    /// <summary>
    /// Physical-property setup with a model name is forwarded unchanged; the no-argument overload
    /// below does the same.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override void initPhysicalProperties(string str)
    {
      base.initPhysicalProperties(str);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override void initPhysicalProperties()
    {
      base.initPhysicalProperties();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getpH_old()
    {
      return base.getpH_old();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getInfiniteDiluteFugacity(
      int i1,
      int i2)
    {
      return base.getInfiniteDiluteFugacity(i1, i2);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getInfiniteDiluteFugacity(
      int i)
    {
      return base.getInfiniteDiluteFugacity(i);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double[] getComposition(string str)
    {
      return base.getComposition(str);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getpH()
    {
      return base.getpH();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double[] groupTBPfractions()
    {
      return base.groupTBPfractions();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double[] getProperties_GERG2008()
    {
      return base.getProperties_GERG2008();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double dFdVdV()
    {
      return base.dFdVdV();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getOsmoticCoefficient(
      int i)
    {
      return base.getOsmoticCoefficient(i);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override string getThermoPropertyModelName()
    {
      return base.getThermoPropertyModelName();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double calcBi(
      int i1,
      PhaseInterface pi,
      double d1,
      double d2,
      int i2)
    {
      return base.calcBi(i1, pi, d1, d2, i2);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getWtFraction(SystemInterface si)
    {
      return base.getWtFraction(si);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double gVV()
    {
      return base.gVV();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getMeanIonicActivity(int i1, int i2)
    {
      return base.getMeanIonicActivity(i1, i2);
    }

    /// <summary>
    /// The array is handed to Phase as is; this override does not check it against
    /// numberOfComponents.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override void setMoleFractions(double[] darr)
    {
      base.setMoleFractions(darr);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override bool isConstantPhaseVolume()
    {
      return base.isConstantPhaseVolume();
    }

    /// <summary>
    /// The component count is read from Phase; the loops above compare against the
    /// numberOfComponents field directly.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override int getNumberOfComponents()
    {
      return base.getNumberOfComponents();
    }

    /// <summary>
    /// Copies properties from another phase via Phase; this override does not read or set
    /// hydrateModel.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override void setProperties(PhaseInterface pi)
    {
      base.setProperties(pi);
    }

    /// <summary>
    /// Adds moles of component i through Phase; the component object in that slot stays in place.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override void addMoles(int i, double d)
    {
      base.addMoles(i, d);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double calcBij(
      int i1,
      int i2,
      PhaseInterface pi,
      double d1,
      double d2,
      int i3)
    {
      return base.calcBij(i1, i2, pi, d1, d2, i3);
    }

    /// <summary>
    /// Both enthalpy overloads forward to Phase; the string form passes its unit text unchanged.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getEnthalpy(string str)
    {
      return base.getEnthalpy(str);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getEnthalpy()
    {
      return base.getEnthalpy();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double calcDiElectricConstantdT(
      double d)
    {
      return base.calcDiElectricConstantdT(d);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getdrhodT()
    {
      return base.getdrhodT();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getExessGibbsEnergySymetric()
    {
      return base.getExessGibbsEnergySymetric();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double calcAi(
      int i1,
      PhaseInterface pi,
      double d1,
      double d2,
      int i2)
    {
      return base.calcAi(i1, pi, d1, d2, i2);
    }

    /// <summary>
    /// The init type is stored by Phase and read back through getInitType further down.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override void setInitType(int i)
    {
      base.setInitType(i);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getdrhodP()
    {
      return base.getdrhodP();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getdrhodN()
    {
      return base.getdrhodN();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double FBT()
    {
      return base.FBT();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double FBV()
    {
      return base.FBV();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getAntoineVaporPressure(double d)
    {
      return base.getAntoineVaporPressure(d);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getEnthalpydT()
    {
      return base.getEnthalpydT();
    }

    /// <summary>
    /// Forwarded to Phase; hydrateModel is left as it was, so later addcomponent calls use the same
    /// model.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override void setEmptyFluid()
    {
      base.setEmptyFluid();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override void setPhysicalProperties(int i)
    {
      base.setPhysicalProperties(i);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override void setPhysicalProperties()
    {
      base.setPhysicalProperties();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getEnthalpydP()
    {
      return base.getEnthalpydP();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getCvres()
    {
      return base.getCvres();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getNumberOfMolesInPhase()
    {
      return base.getNumberOfMolesInPhase();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double calcAT(
      int i1,
      PhaseInterface pi,
      double d1,
      double d2,
      int i2)
    {
      return base.calcAT(i1, pi, d1, d2, i2);
    }

    /// <summary>
    /// Overwrites the phase type name through Phase, replacing the hydrate label the parameterless
    /// constructor sets.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override void setPhaseTypeName(string str)
    {
      base.setPhaseTypeName(str);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double FBD()
    {
      return base.FBD();
    }

    /// <summary>
    /// The GE model name goes to Phase unchanged.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override void setMixingRuleGEModel(string str)
    {
      base.setMixingRuleGEModel(str);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override int getInitType()
    {
      return base.getInitType();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double FBB()
    {
      return base.FBB();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double calcDiElectricConstantdTdT(
      double d)
    {
      return base.calcDiElectricConstantdTdT(d);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getCpres()
    {
      return base.getCpres();
    }

    /// <summary>
    /// Weight fraction by index, forwarded; the string overload below looks the component up by
    /// name in Phase.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getWtFrac(int i)
    {
      return base.getWtFrac(i);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getWtFrac(string str)
    {
      return base.getWtFrac(str);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getATT()
    {
      return base.getATT();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getLogPureComponentFugacity(
      int i,
      bool b)
    {
      return base.getLogPureComponentFugacity(i, b);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getLogPureComponentFugacity(int i)
    {
      return base.getLogPureComponentFugacity(i);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double dFdTdV()
    {
      return base.dFdTdV();
    }

    /// <summary>
    /// Both overloads forward to Phase. setSolidRefFluidPhase above is the method in this class
    /// that hands a reference phase to water components.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override void setRefPhase(int i, PhaseInterface pi)
    {
      base.setRefPhase(i, pi);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override void setRefPhase(PhaseInterface[] piarr)
    {
      base.setRefPhase(piarr);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double dFdTdT()
    {
      return base.dFdTdT();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getWtFractionOfWaxFormingComponents()
    {
      return base.getWtFractionOfWaxFormingComponents();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getGibbsEnergy()
    {
      return base.getGibbsEnergy();
    }

    /// <summary>
    /// The four-argument addcomponent calls base.addcomponent directly, so it reaches Phase's
    /// version rather than this override. The result is the same because this override only
    /// forwards.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override void addcomponent(double d)
    {
      base.addcomponent(d);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getFlowRate(string str)
    {
      return base.getFlowRate(str);
    }

    /// <summary>
    /// Volume with and without a unit string, both forwarded to Phase.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getVolume(string str)
    {
      return base.getVolume(str);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getVolume()
    {
      return base.getVolume();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override bool hasPlusFraction()
    {
      return base.hasPlusFraction();
    }

    /// <summary>
    /// Returns the reference phase at index i from Phase; the no-argument overload returns the
    /// whole array.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override PhaseInterface getRefPhase(int i)
    {
      return base.getRefPhase(i);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override PhaseInterface[] getRefPhase()
    {
      return base.getRefPhase();
    }

    /// <summary>
    /// Forwarded to Phase; molarVolume above does not use it.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double calcR()
    {
      return base.calcR();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getdPdrho()
    {
      return base.getdPdrho();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double fBV()
    {
      return base.fBV();
    }

    /// <summary>
    /// A name-based lookup forwarded to Phase. molarVolume uses the int overload near the top of
    /// the class.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override ComponentInterface getComponent(
      string str)
    {
      return base.getComponent(str);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getDensity_GERG2008()
    {
      return base.getDensity_GERG2008();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getdPdVTn()
    {
      return base.getdPdVTn();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getEntropydT()
    {
      return base.getEntropydT();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getEntropydP()
    {
      return base.getEntropydP();
    }

    /// <summary>
    /// The b term is forwarded with its four arguments, and the calcA overloads below do the same
    /// for the a term.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double calcB(
      PhaseInterface pi,
      double d1,
      double d2,
      int i)
    {
      return base.calcB(pi, d1, d2, i);
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getViscosity(string str)
    {
      return base.getViscosity(str);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getViscosity()
    {
      return base.getViscosity();
    }

    /// <summary>
    /// Both calcA overloads forward their arguments to Phase unchanged.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double calcA(
      int i1,
      PhaseInterface pi,
      double d1,
      double d2,
      int i2)
    {
      return base.calcA(i1, pi, d1, d2, i2);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double calcA(
      PhaseInterface pi,
      double d1,
      double d2,
      int i)
    {
      return base.calcA(pi, d1, d2, i);
    }

    /// <summary>
    /// Entropy with and without a unit string, forwarded to Phase.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getEntropy(string str)
    {
      return base.getEntropy(str);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getEntropy()
    {
      return base.getEntropy();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getPseudoCriticalTemperature()
    {
      return base.getPseudoCriticalTemperature();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double fBB()
    {
      return base.fBB();
    }

    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override double getCorrectedVolume()
    {
      return base.getCorrectedVolume();
    }

    /// <summary>
    /// Replaces the component array through Phase. If the new array holds components that are not
    /// ComponentHydrate, the casts in molarVolume fail with InvalidCastException, and so do those
    /// in setSolidRefFluidPhase for a non-hydrate water entry.
    /// </summary>
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    [LineNumberTable(1)]
    public override void setComponentArray(ComponentInterface[] ciarr)
    {
      base.setComponentArray(ciarr);
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override bool hasTBPFraction()
    {
      return base.hasTBPFraction();
    }

    /// <summary>
    /// Forwarded to Phase; this class adds no water-specific calculation here, unlike
    /// setSolidRefFluidPhase.
    /// </summary>
    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double getOsmoticCoefficientOfWater()
    {
      return base.getOsmoticCoefficientOfWater();
    }

    [LineNumberTable(1)]
    [Modifiers(Modifiers.Public | Modifiers.Bridge | Modifiers.Synthetic)]
    public override double FnV()
    {
      return base.FnV();
    }

    /// <summary>
    /// A static method with an empty body; calling it changes nothing.
    /// </summary>
    [SpecialName]
    public static void cpa()
    {
    }
  }
}
