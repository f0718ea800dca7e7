/*
 * Models a UNIFAC liquid phase whose components are ComponentGEUnifacPSRK objects and which also
 * loads two group-interaction matrices, bij and cij, from the NeqSim database. The parameterised
 * constructor creates one component per column of alpha and then calls setMixingRule(2). That
 * override applies the base rule, checks the UNIFAC groups once, and fills bij and then cij by
 * running one query per group pair and reading one column from each result. getExessGibbsEnergy
 * adds up each mole fraction times the log of that component's activity coefficient, then scales
 * the sum by R, the phase temperature and the phase moles. The remaining overrides pass straight
 * through to PhaseGEUnifac.
 */
using System;
using System.Runtime.CompilerServices;
using ikvm.@internal;
using IKVM.Attributes;
using IKVM.Runtime;
using System.Runtime.Serialization;
using neqsim.thermo.component;
using neqsim.thermo.system;
using neqsim.util.database;
using neqsim.physicalProperties.physicalPropertySystem;
using org.apache.logging.log4j;

namespace neqsim {
namespace thermo {
namespace phase
{
	/// <summary>
	/// Keeps the UNIFAC PSRK components in componentArray and the group interaction values in bij
	/// and cij. The protected SerializationInfo constructor near the end lets deserialization
	/// rebuild the object through the base class.
	/// </summary>
	[Serializable]
	public class PhaseGEUnifacPSRK : PhaseGEUnifac
	{
		/// <summary>
		/// Version tag for the serialized form of this class; it has no effect on any calculation.
		/// </summary>
		private const long serialVersionUID = 1000L;

		/// <summary>
		/// Shared by all instances and set once in the static constructor. calcbij and calccij log
		/// each failed lookup here as an error and log a progress line when their matrix is done.
		/// </summary>
		internal static Logger logger;

		[LineNumberTable(new byte[]{159, 186, 111, 111, 100, 121, 109, 109, 242, 61, 33, 235, 70, 105})]
		public PhaseGEUnifacPSRK(PhaseInterface phase, double[][] alpha, double[][] Dij, string[][] mixRule, double[][] intparam) : base(phase, alpha, Dij, mixRule, intparam)
		{
			// The component count comes from the row length of alpha, not from the phase. The
			// source phase must therefore hold at least alpha[0].Length components, or the loop
			// below fails on getComponents()[i].
			this.componentArray = new ComponentGEUnifac[alpha[0].Length];
			for (int i = 0; i < alpha[0].Length; i++)
			{
				// Each new component copies the name, total moles, moles in this phase and
				// component number from the matching component of the source phase. So slot i here
				// matches slot i there.
				this.componentArray[i] = new ComponentGEUnifacPSRK(phase.getComponents()[i].getName(), phase.getComponents()[i].getNumberOfmoles(), phase.getComponents()[i].getNumberOfMolesInPhase(), phase.getComponents()[i].getComponentNumber());
			}
			// Type 2 is passed through to the virtual setMixingRule override below. That call runs
			// the group check and fills both interaction matrices, so bij and cij are ready once
			// the constructor returns.
			this.setMixingRule(2);
		}

		/// <summary>
		/// Applies a mixing rule and then rebuilds the PSRK group matrices. Every call, even with
		/// an unchanged type, re-queries the database for all group pairs.
		/// </summary>
		[LineNumberTable(new byte[]{17, 103, 104, 134, 102, 104})]
		public override void setMixingRule(int type)
		{
			// The base rule runs first, so any base state it sets is in place before the groups
			// are checked and the matrices are read.
			base.setMixingRule(type);
			// checkedGroups guards checkGroups so the group check runs only once per phase instead
			// of on every mixing-rule change.
			if (!base.checkedGroups)
			{
				this.checkGroups();
			}
			// bij is filled before cij. Each method allocates its own matrix, so neither depends
			// on the other's values.
			this.calcbij();
			this.calccij();
		}

		/// <summary>
		/// Fills bij[i][j] for every ordered pair of UNIFAC groups on component 0. It queries the
		/// unifacinterparamb table for the row whose MainGroup matches group i's main group, then
		/// reads the column named "n" plus group j's main group. With 3 groups this opens 9
		/// separate connections and runs 9 queries. A pair whose lookup or parse fails is logged
		/// and left at 0.0.
		/// </summary>
		[LineNumberTable(new byte[]
		{
			50, 109, 113, 31, 7, 165, 103, 135, 103, 131, 
			108, 63, 2, 135, 104, 127, 0, 127, 8, 103, 
			108, 63, 2, 135, 191, 5, 107, 63, 12, 172, 
			103, 127, 6, 100, 243, 42, 59, 251, 91, 111
		})]
		public virtual void calcbij()
		{
			// Both the matrix size and every group index below come from component 0. Groups are
			// counted and numbered as that component defines them.
			int numberOfGroups = ((ComponentGEUnifac)getComponent(0)).getNumberOfUNIFACgroups();
			// A new jagged array replaces any earlier bij, so nothing carries over from a previous
			// mixing-rule call. Entries start at 0.0 until a lookup succeeds.
			this.bij = new double[numberOfGroups][];
			for (int k = 0; k < numberOfGroups; k++)
			{
				this.bij[k] = new double[numberOfGroups];
			}
			int i = 0;
			while (i < ((ComponentGEUnifac)getComponent(0)).getNumberOfUNIFACgroups())
			{
				int j = 0;
				// Runs j over all groups, including j equal to i. When j reaches the group count,
				// i advances and control returns to the outer while.
				while (true)
				{
					if (j >= ((ComponentGEUnifac)getComponent(0)).getNumberOfUNIFACgroups())
					{
						i++;
						break;
					}
					try
					{
						// A fresh database object is created for each pair. The finally block
						// below closes its connection, so no connection stays open between pairs.
						NeqSimDataBase database = new NeqSimDataBase();
						java.sql.ResultSet dataSet = null;
						try
						{
							// The WHERE value is the main group number of group i, built into the
							// SQL text. Two groups that share a main group produce the same query
							// and read the same row.
							dataSet = database.getResultSet(new java.lang.StringBuilder().append("SELECT * FROM unifacinterparamb WHERE MainGroup=").append(((ComponentGEUnifac)getComponent(0)).getUnifacGroup(i).getMainGroup()).toString());
							// Moves the cursor onto the first matching row. The column reads below
							// take their values from that row.
							dataSet.next();
							// Reading MainGroup as a Clob acts as a probe. If it throws, the catch
							// closes this result set and runs the same query again.
							dataSet.getClob("MainGroup");
						}
						catch (Exception)
						{
							// Only a failure inside the inner try reaches here, after which the
							// query is repeated and the cursor advanced once more. If getResultSet
							// itself threw, dataSet is still null here, and the exception that
							// follows is caught and logged by the outer catch.
							dataSet.close();
							dataSet = database.getResultSet(new java.lang.StringBuilder().append("SELECT * FROM unifacinterparamb WHERE MainGroup=").append(((ComponentGEUnifac)getComponent(0)).getUnifacGroup(i).getMainGroup()).toString());
							dataSet.next();
						}
						try
						{
							// The column name is "n" followed by group j's main group number. For
							// example, a main group of 5 reads column "n5". The text value is then
							// parsed with Double.parseDouble, so a missing or non-numeric value
							// throws and the entry stays 0.0.
							this.bij[i][j] = java.lang.Double.parseDouble(dataSet.getString(new java.lang.StringBuilder().append("n").append(((ComponentGEUnifac)getComponent(0)).getUnifacGroup(j).getMainGroup()).toString()));
						}
						finally
						{
							// The finally block runs even if the read or parse throws, so the
							// result set and connection are released before the outer catch logs
							// the error.
							dataSet.close();
							database.getConnection().close();
						}
					}
					catch (Exception ex)
					{
						// Errors are logged with their stack trace and the loop goes on to the
						// next j. One bad pair never stops the rest of the matrix from loading.
						PhaseGEUnifacPSRK.logger.error(ex.ToString(), ex);
					}
					// j is incremented here, outside the try, so it advances whether the lookup
					// for this pair worked or failed.
					j++;
				}
			}
			// Logged once, after all pairs have been tried, even if some lookups failed.
			PhaseGEUnifacPSRK.logger.info("finished finding interaction coefficient...B");
		}

		/// <summary>
		/// Fills cij the same way calcbij fills bij, but reads from the unifacinterparamc table. It
		/// walks the same group pairs, opens one connection per pair, and keeps the same rule that
		/// a failed pair is logged and left at 0.0. With n groups it runs n squared queries.
		/// </summary>
		[LineNumberTable(new byte[]
		{
			89, 109, 113, 31, 7, 165, 103, 135, 103, 131, 
			108, 63, 2, 135, 104, 127, 0, 127, 8, 103, 
			108, 63, 2, 135, 191, 5, 107, 63, 12, 172, 
			103, 127, 6, 100, 243, 42, 59, 251, 91, 111
		})]
		public virtual void calccij()
		{
			int numberOfGroups = ((ComponentGEUnifac)getComponent(0)).getNumberOfUNIFACgroups();
			// cij is rebuilt from scratch each time, sized by the group count of component 0, with
			// every entry starting at 0.0.
			this.cij = new double[numberOfGroups][];
			for (int k = 0; k < numberOfGroups; k++)
			{
				this.cij[k] = new double[numberOfGroups];
			}
			int i = 0;
			while (i < ((ComponentGEUnifac)getComponent(0)).getNumberOfUNIFACgroups())
			{
				int j = 0;
				while (true)
				{
					if (j >= ((ComponentGEUnifac)getComponent(0)).getNumberOfUNIFACgroups())
					{
						i++;
						break;
					}
					try
					{
						NeqSimDataBase database = new NeqSimDataBase();
						java.sql.ResultSet dataSet = null;
						try
						{
							// Selects the row for group i's main group, this time from the
							// c-parameter table.
							dataSet = database.getResultSet(new java.lang.StringBuilder().append("SELECT * FROM unifacinterparamc WHERE MainGroup=").append(((ComponentGEUnifac)getComponent(0)).getUnifacGroup(i).getMainGroup()).toString());
							dataSet.next();
							// Same probe as in calcbij. If reading MainGroup as a Clob throws, the
							// query is re-run in the catch below.
							dataSet.getClob("MainGroup");
						}
						catch (Exception)
						{
							dataSet.close();
							dataSet = database.getResultSet(new java.lang.StringBuilder().append("SELECT * FROM unifacinterparamc WHERE MainGroup=").append(((ComponentGEUnifac)getComponent(0)).getUnifacGroup(i).getMainGroup()).toString());
							dataSet.next();
						}
						try
						{
							// Reads column "n" plus group j's main group and parses it as a
							// double. A missing column or bad text leaves cij[i][j] at 0.0 and
							// logs the error.
							this.cij[i][j] = java.lang.Double.parseDouble(dataSet.getString(new java.lang.StringBuilder().append("n").append(((ComponentGEUnifac)getComponent(0)).getUnifacGroup(j).getMainGroup()).toString()));
						}
						finally
						{
							// Closes the result set and this pair's connection whether or not the
							// parse worked.
							dataSet.close();
							database.getConnection().close();
						}
					}
					catch (Exception ex)
					{
						PhaseGEUnifacPSRK.logger.error(ex.ToString(), ex);
					}
					j++;
				}
			}
			// Marks the end of the cij load, logged once even if some pairs failed.
			PhaseGEUnifacPSRK.logger.info("finished finding interaction coefficient...C");
		}

		/// <summary>
		/// Returns the base component at index i. calcbij and calccij cast the result to
		/// ComponentGEUnifac to read the group list of component 0.
		/// </summary>
		[HideFromJava]
		public override ComponentInterface getComponent(int i)
		{
			return base.getComponent(i);
		}

		[LineNumberTable(19)]
		static PhaseGEUnifacPSRK()
		{
			// Runs once before the type is first used, so the logger is set before any constructor
			// reaches calcbij or calccij.
			PhaseGEUnifacPSRK.logger = LogManager.getLogger(ClassLiteral<PhaseGEUnifacPSRK>.Value);
		}

		/// <summary>
		/// This constructor makes an empty phase with room for 100 components. Components are then
		/// placed by compNumber through addcomponent, so each compNumber must be below 100.
		/// </summary>
		[LineNumberTable(new byte[]
		{
			159, 169, 104, 109
		})]
		public PhaseGEUnifacPSRK()
		{
			this.componentArray = new ComponentGEUnifacPSRK[100];
		}

		/// <summary>
		/// Registers a component in this phase. The base overload updates the phase's moles count
		/// first, and then slot compNumber gets a ComponentGEUnifacPSRK.
		/// </summary>
		[LineNumberTable(new byte[]
		{
			9, 104, 104, 44, 129
		})]
		public override void addcomponent(string componentName, double moles, double molesInPhase, int compNumber)
		{
			base.addcomponent(molesInPhase);
			// Any earlier component at the same compNumber is overwritten, not added alongside it.
			this.componentArray[compNumber] = new ComponentGEUnifacPSRK(componentName, moles, molesInPhase, compNumber);
		}

		[LineNumberTable(new byte[]
		{
			29, 113
		})]
		public override void init(double totalNumberOfMoles, int numberOfComponents, int type, int phase, double beta)
		{
			base.init(totalNumberOfMoles, numberOfComponents, type, phase, beta);
		}

		/// <summary>
		/// Computes excess Gibbs energy as R · T · n · Σ xᵢ ln γᵢ. Example: with n = 1, x = 0.5 and
		/// 0.5, γ = 2 and 1, the sum is 0.5 · ln 2 ≈ 0.3466, so the result is about 0.3466 · R · T.
		/// </summary>
		[LineNumberTable(new byte[]
		{
			36, 102, 100, 123, 46, 41, 200
		})]
		public override double getExessGibbsEnergy(PhaseInterface phase, int numberOfComponents, double temperature, double pressure, int phasetype)
		{
			double sum = 0.0;
			// Only the first numberOfComponents entries are summed, so the argument must not
			// exceed the components held in componentArray.
			for (int i = 0; i < numberOfComponents; i++)
			{
				// Mole fractions come from the phase argument, but each γ comes from this object's
				// componentArray. That entry must be a ComponentGEUniquac for the cast to work;
				// the temperature, pressure and phase type passed in go straight to getGamma.
				sum += phase.getComponents()[i].getx() * Math.Log(((ComponentGEUniquac)this.componentArray[i]).getGamma(phase, numberOfComponents, temperature, pressure, phasetype));
			}
			// The prefactor uses the phase's own temperature and moles, not the temperature
			// argument. A γ of 1 for every component gives 0.
			return R * phase.getTemperature() * sum * phase.getNumberOfMolesInPhase();
		}

		/// <summary>
		/// From here on, each override only forwards to the PhaseGEUnifac method of the same name
		/// and signature. Changing one of them changes this phase without affecting the base class.
		/// </summary>
		[HideFromJava]
		public override double getdrhodP()
		{
			return base.getdrhodP();
		}

		[HideFromJava]
		public override double getPressure()
		{
			return base.getPressure();
		}

		[HideFromJava]
		public override double getdrhodN()
		{
			return base.getdrhodN();
		}

		[HideFromJava]
		public override double getAiT()
		{
			return base.getAiT();
		}

		[HideFromJava]
		public override void initPhysicalProperties(string str)
		{
			base.initPhysicalProperties(str);
		}

		[HideFromJava]
		public override void initPhysicalProperties()
		{
			base.initPhysicalProperties();
		}

		[HideFromJava]
		public override void setPhysicalPropertyType(int i)
		{
			base.setPhysicalPropertyType(i);
		}

		[HideFromJava]
		public override double getMolalMeanIonicActivity(int i1, int i2)
		{
			return base.getMolalMeanIonicActivity(i1, i2);
		}

		[HideFromJava]
		public override void setConstantPhaseVolume(bool b)
		{
			base.setConstantPhaseVolume(b);
		}

		[HideFromJava]
		public override double getFugacity(string str)
		{
			return base.getFugacity(str);
		}

		[HideFromJava]
		public override double getFugacity(int i)
		{
			return base.getFugacity(i);
		}

		[HideFromJava]
		public override double getFlowRate(string str)
		{
			return base.getFlowRate(str);
		}

		[HideFromJava]
		public override double fVV()
		{
			return base.fVV();
		}

		[HideFromJava]
		public override void setTemperature(double d)
		{
			base.setTemperature(d);
		}

		[HideFromJava]
		public override bool isMixingRuleDefined()
		{
			return base.isMixingRuleDefined();
		}

		[HideFromJava]
		public override void setRefPhase(int i, PhaseInterface pi)
		{
			base.setRefPhase(i, pi);
		}

		[HideFromJava]
		public override void setRefPhase(PhaseInterface[] piarr)
		{
			base.setRefPhase(piarr);
		}

		[HideFromJava]
		public override double getNumberOfMolesInPhase()
		{
			return base.getNumberOfMolesInPhase();
		}

		[HideFromJava]
		public override string getPhaseTypeName()
		{
			return base.getPhaseTypeName();
		}

		[HideFromJava]
		public override void setMolarVolume(double d)
		{
			base.setMolarVolume(d);
		}

		[HideFromJava]
		public override double getCorrectedVolume()
		{
			return base.getCorrectedVolume();
		}

		[HideFromJava]
		public override double getPureComponentFugacity(int i, bool b)
		{
			return base.getPureComponentFugacity(i, b);
		}

		[HideFromJava]
		public override double getPureComponentFugacity(int i)
		{
			return base.getPureComponentFugacity(i);
		}

		[HideFromJava]
		public override double getMoleFraction()
		{
			return base.getMoleFraction();
		}

		[HideFromJava]
		public override double getThermalConductivity(string str)
		{
			return base.getThermalConductivity(str);
		}

		[HideFromJava]
		public override double getThermalConductivity()
		{
			return base.getThermalConductivity();
		}

		[HideFromJava]
		public override double getCp0()
		{
			return base.getCp0();
		}

		/// <summary>
		/// The bij, aij and related calculations below forward to the base class. Only bij and cij
		/// themselves are loaded in this class.
		/// </summary>
		[HideFromJava]
		public override double calcBij(int i1, int i2, PhaseInterface pi, double d1, double d2, int i3)
		{
			return base.calcBij(i1, i2, pi, d1, d2, i3);
		}

		/// <summary>
		/// Returns the base clone as a Phase. cloneObject at the end of the class exposes the same
		/// result as object.
		/// </summary>
		[HideFromJava]
		public override Phase clone()
		{
			return base.clone();
		}

		[HideFromJava]
		public override PhaseInterface getPhase()
		{
			return base.getPhase();
		}

		[HideFromJava]
		public override void setNumberOfComponents(int i)
		{
			base.setNumberOfComponents(i);
		}

		[HideFromJava]
		public override double getdPdTVn()
		{
			return base.getdPdTVn();
		}

		[HideFromJava]
		public override double getJouleThomsonCoefficient(string str)
		{
			return base.getJouleThomsonCoefficient(str);
		}

		[HideFromJava]
		public override double getMass()
		{
			return base.getMass();
		}

		[HideFromJava]
		public override double gb()
		{
			return base.gb();
		}

		[HideFromJava]
		public override double getViscosity(string str)
		{
			return base.getViscosity(str);
		}

		[HideFromJava]
		public override double getViscosity()
		{
			return base.getViscosity();
		}

		[HideFromJava]
		public override PhaseInterface getRefPhase(int i)
		{
			return base.getRefPhase(i);
		}

		[HideFromJava]
		public override PhaseInterface[] getRefPhase()
		{
			return base.getRefPhase();
		}

		[HideFromJava]
		public override double fv()
		{
			return base.fv();
		}

		/// <summary>
		/// The no-argument init forwards to the base. Unlike the five-argument init above, it also
		/// does not reload the group matrices.
		/// </summary>
		[HideFromJava]
		public override void init()
		{
			base.init();
		}

		[HideFromJava]
		public override double gV()
		{
			return base.gV();
		}

		[HideFromJava]
		public override double getg()
		{
			return base.getg();
		}

		[HideFromJava]
		public override double getHID()
		{
			return base.getHID();
		}

		[HideFromJava]
		public override double getb(PhaseInterface pi, double d1, double d2, int i)
		{
			return base.getb(pi, d1, d2, i);
		}

		[HideFromJava]
		public override double geta(PhaseInterface pi, double d1, double d2, int i)
		{
			return base.geta(pi, d1, d2, i);
		}

		[HideFromJava]
		public override double fb()
		{
			return base.fb();
		}

		[HideFromJava]
		public override ComponentInterface getComponent(string str)
		{
			return base.getComponent(str);
		}

		[HideFromJava]
		public override double getKappa()
		{
			return base.getKappa();
		}

		[HideFromJava]
		public override double getOsmoticCoefficient(int i)
		{
			return base.getOsmoticCoefficient(i);
		}

		[HideFromJava]
		public override double getMeanIonicActivity(int i1, int i2)
		{
			return base.getMeanIonicActivity(i1, i2);
		}

		[HideFromJava]
		public override double getInternalEnergy()
		{
			return base.getInternalEnergy();
		}

		[HideFromJava]
		public override double getGresTP()
		{
			return base.getGresTP();
		}

		[HideFromJava]
		public override double dFdVdV()
		{
			return base.dFdVdV();
		}

		[HideFromJava]
		public override double getB()
		{
			return base.getB();
		}

		[HideFromJava]
		public override double getA()
		{
			return base.getA();
		}

		[HideFromJava]
		public override ComponentInterface[] getComponents()
		{
			return base.getComponents();
		}

		[HideFromJava]
		public override double getAntoineVaporPressure(double d)
		{
			return base.getAntoineVaporPressure(d);
		}

		[HideFromJava]
		public override void setEmptyFluid()
		{
			base.setEmptyFluid();
		}

		[HideFromJava]
		public override double calcBi(int i1, PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcBi(i1, pi, d1, d2, i2);
		}

		[HideFromJava]
		public override double getdPdrho()
		{
			return base.getdPdrho();
		}

		[HideFromJava]
		public override double calcDiElectricConstantdT(double d)
		{
			return base.calcDiElectricConstantdT(d);
		}

		[HideFromJava]
		public override double getpH_old()
		{
			return base.getpH_old();
		}

		[HideFromJava]
		public override double getHresTP()
		{
			return base.getHresTP();
		}

		[HideFromJava]
		public override double calcAi(int i1, PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcAi(i1, pi, d1, d2, i2);
		}

		[HideFromJava]
		public override void useVolumeCorrection(bool b)
		{
			base.useVolumeCorrection(b);
		}

		[HideFromJava]
		public override double dFdV()
		{
			return base.dFdV();
		}

		[HideFromJava]
		public override double getActivityCoefficient(int i1, int i2)
		{
			return base.getActivityCoefficient(i1, i2);
		}

		[HideFromJava]
		public override double dFdT()
		{
			return base.dFdT();
		}

		[HideFromJava]
		public override double calcAT(int i1, PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcAT(i1, pi, d1, d2, i2);
		}

		[HideFromJava]
		public override void setParams(PhaseInterface pi, double[][] darr1, double[][] darr2, double[][] darr3, string[][] strarr, double[][] darr4)
		{
			base.setParams(pi, darr1, darr2, darr3, strarr, darr4);
		}

		[HideFromJava]
		public override double getWtFrac(int i)
		{
			return base.getWtFrac(i);
		}

		[HideFromJava]
		public override double getWtFrac(string str)
		{
			return base.getWtFrac(str);
		}

		[HideFromJava]
		public override string getThermoPropertyModelName()
		{
			return base.getThermoPropertyModelName();
		}

		[HideFromJava]
		public override double getCvres()
		{
			return base.getCvres();
		}

		[HideFromJava]
		public override void setComponentArray(ComponentInterface[] ciarr)
		{
			base.setComponentArray(ciarr);
		}

		[HideFromJava]
		public override double calcAij(int i1, int i2, PhaseInterface pi, double d1, double d2, int i3)
		{
			return base.calcAij(i1, i2, pi, d1, d2, i3);
		}

		[HideFromJava]
		public override double getMixGibbsEnergy()
		{
			return base.getMixGibbsEnergy();
		}

		[HideFromJava]
		public override void setInitType(int i)
		{
			base.setInitType(i);
		}

		[HideFromJava]
		public override double getCv(string str)
		{
			return base.getCv(str);
		}

		[HideFromJava]
		public override double FDV()
		{
			return base.FDV();
		}

		[HideFromJava]
		public override double calcAiT(int i1, PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcAiT(i1, pi, d1, d2, i2);
		}

		[HideFromJava]
		public override double getCp(string str)
		{
			return base.getCp(str);
		}

		[HideFromJava]
		public override double FDT()
		{
			return base.FDT();
		}

		[HideFromJava]
		public override double getInfiniteDiluteFugacity(int i1, int i2)
		{
			return base.getInfiniteDiluteFugacity(i1, i2);
		}

		[HideFromJava]
		public override double getInfiniteDiluteFugacity(int i)
		{
			return base.getInfiniteDiluteFugacity(i);
		}

		[HideFromJava]
		public override void setPhaseTypeName(string str)
		{
			base.setPhaseTypeName(str);
		}

		[HideFromJava]
		public override bool hasComponent(string str)
		{
			return base.hasComponent(str);
		}

		[HideFromJava]
		public override double getBi()
		{
			return base.getBi();
		}

		[HideFromJava]
		public override bool isConstantPhaseVolume()
		{
			return base.isConstantPhaseVolume();
		}

		[HideFromJava]
		public override double FBV()
		{
			return base.FBV();
		}

		[HideFromJava]
		public override double getEnthalpydT()
		{
			return base.getEnthalpydT();
		}

		[HideFromJava]
		public override double FBT()
		{
			return base.FBT();
		}

		[HideFromJava]
		public override double getEnthalpydP()
		{
			return base.getEnthalpydP();
		}

		[HideFromJava]
		public override void addMolesChemReac(int i, double d1, double d2)
		{
			base.addMolesChemReac(i, d1, d2);
		}

		[HideFromJava]
		public override void addMolesChemReac(int i, double d)
		{
			base.addMolesChemReac(i, d);
		}

		[HideFromJava]
		public override double Fn()
		{
			return base.Fn();
		}

		[HideFromJava]
		public override double FBD()
		{
			return base.FBD();
		}

		[HideFromJava]
		public override double FBB()
		{
			return base.FBB();
		}

		[HideFromJava]
		public override double gBV()
		{
			return base.gBV();
		}

		[HideFromJava]
		public override int getInitType()
		{
			return base.getInitType();
		}

		[HideFromJava]
		public override double calcR()
		{
			return base.calcR();
		}

		[HideFromJava]
		public override double getAT()
		{
			return base.getAT();
		}

		[HideFromJava]
		public override double calcB(PhaseInterface pi, double d1, double d2, int i)
		{
			return base.calcB(pi, d1, d2, i);
		}

		[HideFromJava]
		public override void addcomponent(double d)
		{
			base.addcomponent(d);
		}

		[HideFromJava]
		public override double FV()
		{
			return base.FV();
		}

		[HideFromJava]
		public override double getWtFraction(SystemInterface si)
		{
			return base.getWtFraction(si);
		}

		[HideFromJava]
		public override double FT()
		{
			return base.FT();
		}

		[HideFromJava]
		public override double gBB()
		{
			return base.gBB();
		}

		[HideFromJava]
		public override double getSresTV()
		{
			return base.getSresTV();
		}

		[HideFromJava]
		public override double calcA(int i1, PhaseInterface pi, double d1, double d2, int i2)
		{
			return base.calcA(i1, pi, d1, d2, i2);
		}

		[HideFromJava]
		public override double calcA(PhaseInterface pi, double d1, double d2, int i)
		{
			return base.calcA(pi, d1, d2, i);
		}

		[HideFromJava]
		public override double getSresTP()
		{
			return base.getSresTP();
		}

		[HideFromJava]
		public override void normalize()
		{
			base.normalize();
		}

		[HideFromJava]
		public override double FD()
		{
			return base.FD();
		}

		[HideFromJava]
		public override double FB()
		{
			return base.FB();
		}

		[HideFromJava]
		public override double getpH()
		{
			return base.getpH();
		}

		[HideFromJava]
		public override double getCpres()
		{
			return base.getCpres();
		}

		[HideFromJava]
		public override double getPseudoCriticalPressure()
		{
			return base.getPseudoCriticalPressure();
		}

		[HideFromJava]
		public override bool hasPlusFraction()
		{
			return base.hasPlusFraction();
		}

		[HideFromJava]
		public override ComponentInterface getComponentWithIndex(int i)
		{
			return base.getComponentWithIndex(i);
		}

		[HideFromJava]
		public override double getdPdVTn()
		{
			return base.getdPdVTn();
		}

		[HideFromJava]
		public override void setMixingRuleDefined(bool b)
		{
			base.setMixingRuleDefined(b);
		}

		[HideFromJava]
		public override double calcDiElectricConstantdTdT(double d)
		{
			return base.calcDiElectricConstantdTdT(d);
		}

		[HideFromJava]
		public override double[] getComposition(string str)
		{
			return base.getComposition(str);
		}

		[HideFromJava]
		public override double[] getMolarComposition()
		{
			return base.getMolarComposition();
		}

		[HideFromJava]
		public override double getOsmoticCoefficientOfWater()
		{
			return base.getOsmoticCoefficientOfWater();
		}

		[HideFromJava]
		public override double getDensity_GERG2008()
		{
			return base.getDensity_GERG2008();
		}

		[HideFromJava]
		public override double getExessGibbsEnergySymetric()
		{
			return base.getExessGibbsEnergySymetric();
		}

		[HideFromJava]
		public override double getEnthalpy(string str)
		{
			return base.getEnthalpy(str);
		}

		[HideFromJava]
		public override double FnV()
		{
			return base.FnV();
		}

		/// <summary>
		/// Both conductivity getters are marked Obsolete, and they still forward unchanged to the
		/// base results.
		/// </summary>
		[HideFromJava]
		[Obsolete]
		public override double getConductivity(string str)
		{
			return base.getConductivity(str);
		}

		[HideFromJava]
		[Obsolete]
		public override double getConductivity()
		{
			return base.getConductivity();
		}

		[HideFromJava]
		public override double getHresdP()
		{
			return base.getHresdP();
		}

		[HideFromJava]
		public override PhysicalPropertiesInterface getPhysicalProperties()
		{
			return base.getPhysicalProperties();
		}

		[HideFromJava]
		public override double FVV()
		{
			return base.FVV();
		}

		[HideFromJava]
		public override void setProperties(PhaseInterface pi)
		{
			base.setProperties(pi);
		}

		[HideFromJava]
		public override ComponentInterface[] getcomponentArray()
		{
			return base.getcomponentArray();
		}

		[HideFromJava]
		public override double FnB()
		{
			return base.FnB();
		}

		[HideFromJava]
		public override double getActivityCoefficientUnSymetric(int i)
		{
			return base.getActivityCoefficientUnSymetric(i);
		}

		[HideFromJava]
		public override double gVV()
		{
			return base.gVV();
		}

		[HideFromJava]
		public override void initRefPhases(bool b, string str)
		{
			base.initRefPhases(b, str);
		}

		[HideFromJava]
		public override void initRefPhases(bool b)
		{
			base.initRefPhases(b);
		}

		[HideFromJava]
		public override bool hasTBPFraction()
		{
			return base.hasTBPFraction();
		}

		[HideFromJava]
		public override void resetPhysicalProperties()
		{
			base.resetPhysicalProperties();
		}

		[HideFromJava]
		public override double getEntropydT()
		{
			return base.getEntropydT();
		}

		[HideFromJava]
		public override double getEntropydP()
		{
			return base.getEntropydP();
		}

		[HideFromJava]
		public override void addMoles(int i, double d)
		{
			base.addMoles(i, d);
		}

		[HideFromJava]
		public override double getDensity_AGA8()
		{
			return base.getDensity_AGA8();
		}

		[HideFromJava]
		public override double FTV()
		{
			return base.FTV();
		}

		[HideFromJava]
		public override double FTT()
		{
			return base.FTT();
		}

		[HideFromJava]
		public override double getGamma()
		{
			return base.getGamma();
		}

		[HideFromJava]
		public override double getTotalVolume()
		{
			return base.getTotalVolume();
		}

		[HideFromJava]
		public override double getLogActivityCoefficient(int i1, int i2)
		{
			return base.getLogActivityCoefficient(i1, i2);
		}

		[HideFromJava]
		public override void setPressure(double d)
		{
			base.setPressure(d);
		}

		[HideFromJava]
		public override double calcDiElectricConstant(double d)
		{
			return base.calcDiElectricConstant(d);
		}

		[HideFromJava]
		public override void setMoleFractions(double[] darr)
		{
			base.setMoleFractions(darr);
		}

		[HideFromJava]
		public override double getPseudoCriticalTemperature()
		{
			return base.getPseudoCriticalTemperature();
		}

		[HideFromJava]
		public override double getVolume(string str)
		{
			return base.getVolume(str);
		}

		[HideFromJava]
		public override double getVolume()
		{
			return base.getVolume();
		}

		[HideFromJava]
		public override double getWtFractionOfWaxFormingComponents()
		{
			return base.getWtFractionOfWaxFormingComponents();
		}

		[HideFromJava]
		public override double getHelmholtzEnergy()
		{
			return base.getHelmholtzEnergy();
		}

		[HideFromJava]
		public override void setAttractiveTerm(int i)
		{
			base.setAttractiveTerm(i);
		}

		[HideFromJava]
		public override double getLogPureComponentFugacity(int i, bool b)
		{
			return base.getLogPureComponentFugacity(i, b);
		}

		[HideFromJava]
		public override double getLogPureComponentFugacity(int i)
		{
			return base.getLogPureComponentFugacity(i);
		}

		[HideFromJava]
		public override double getEntropy(string str)
		{
			return base.getEntropy(str);
		}

		[HideFromJava]
		public override double getATT()
		{
			return base.getATT();
		}

		[HideFromJava]
		public override double dFdTdV()
		{
			return base.dFdTdV();
		}

		[HideFromJava]
		public override double dFdTdT()
		{
			return base.dFdTdT();
		}

		[HideFromJava]
		public override double fBV()
		{
			return base.fBV();
		}

		[HideFromJava]
		public override double getLogInfiniteDiluteFugacity(int i1, int i2)
		{
			return base.getLogInfiniteDiluteFugacity(i1, i2);
		}

		[HideFromJava]
		public override double getLogInfiniteDiluteFugacity(int i)
		{
			return base.getLogInfiniteDiluteFugacity(i);
		}

		/// <summary>
		/// Switching the GE model name goes to the base class. bij and cij stay as they are until
		/// setMixingRule runs again.
		/// </summary>
		[HideFromJava]
		public override void setMixingRuleGEModel(string str)
		{
			base.setMixingRuleGEModel(str);
		}

		[HideFromJava]
		public override double fBB()
		{
			return base.fBB();
		}

		[HideFromJava]
		public override void calcMolarVolume(bool b)
		{
			base.calcMolarVolume(b);
		}

		[HideFromJava]
		public override double getTemperature()
		{
			return base.getTemperature();
		}

		[HideFromJava]
		public override void removeComponent(string str, double d1, double d2, int i)
		{
			base.removeComponent(str, d1, d2, i);
		}

		[HideFromJava]
		public override int getNumberOfComponents()
		{
			return base.getNumberOfComponents();
		}

		[HideFromJava]
		public override double[] groupTBPfractions()
		{
			return base.groupTBPfractions();
		}

		[HideFromJava]
		public override void setPhysicalProperties(int i)
		{
			base.setPhysicalProperties(i);
		}

		[HideFromJava]
		public override void setPhysicalProperties()
		{
			base.setPhysicalProperties();
		}

		[HideFromJava]
		public override double[] getProperties_GERG2008()
		{
			return base.getProperties_GERG2008();
		}

		[HideFromJava]
		public override void setTotalVolume(double d)
		{
			base.setTotalVolume(d);
		}

		[HideFromJava]
		public override double getDensity(string str)
		{
			return base.getDensity(str);
		}

		[HideFromJava]
		public override double getdrhodT()
		{
			return base.getdrhodT();
		}

		/// <summary>
		/// Deserialization constructor. All state is restored by the base class, and no database
		/// lookup runs here.
		/// </summary>
		[HideFromJava]
		protected PhaseGEUnifacPSRK(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}

		/// <summary>
		/// Returns the result of clone() typed as object, so callers that expect object can copy
		/// this phase.
		/// </summary>
		[HideFromJava]
		public object cloneObject()
		{
			return this.clone();
		}
	}
}
}
}
