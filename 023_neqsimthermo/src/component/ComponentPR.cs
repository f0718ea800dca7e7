namespace neqsim.thermo.component
{
	[System.Serializable]
	public class ComponentPR : neqsim.thermo.component.ComponentEos
	{
		private const long serialVersionUID = 1000l;

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[IKVM.Attributes.LineNumberTable(new byte[] { 11, 130, 127, 4, 99, 176 })]
		public virtual neqsim.thermo.component.ComponentPR clone()
		{
			neqsim.thermo.component.ComponentPR component = null;
			// Only exceptions that map to java.lang.Exception are caught. They are logged and the
			// method returns null, so callers must handle a null clone. Any other exception is
			// rethrown.
			try
			{
				component = (neqsim.thermo.component.ComponentPR)base.clone();
			}
			catch (System.Exception exception)
			{
				java.lang.Exception ex = IKVM.Runtime.ByteCodeHelper.MapException<java.lang.Exception
					>(exception, IKVM.Runtime.ByteCodeHelper.MapFlags.None);
				if (ex == null)
				{
					throw;
				}
				logger.error("Cloning failed.", ex);
			}
			return component;
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[IKVM.Attributes.LineNumberTable(new byte[] { 159, 169, 143, 127, 6, 222, 123, 123, 140, 127, 24, 103 })]
		public ComponentPR(string component_name, double moles, double molesInPhase, int 
			compnumber) : base(component_name, moles, molesInPhase, compnumber)
		{
			// a and b use the same expressions as calca and calcb, so a change to one must be made
			// to the other. For example, with criticalTemperature 300 and criticalPressure 50, b =
			// 0.6468928634821793*300/50 ≈ 3.881.
			a = 31.609359666876976 * criticalTemperature * criticalTemperature / criticalPressure;
			b = 0.6468928634821793 * criticalTemperature / criticalPressure;
			// delta1 and delta2 add up to 2 and multiply to -1.
			delta1 = 1 + java.lang.Math.sqrt(2);
			delta2 = 1 - java.lang.Math.sqrt(2);
			// The attractive term is built after a and b are set, and it receives this component.
			setAttractiveParameter(new neqsim.thermo.component.attractiveEosTerm.AttractiveTermPr
				(this));
			// getSurfaceTenisionInfluenceParameter uses these four coefficients: the first pair
			// builds k1 and the second pair builds k2.
			surfTensInfluenceParam = new double[] { 1.319200, 1.6606e0, 1.1173e0, 0.8443e0 };
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[IKVM.Attributes.LineNumberTable(new byte[] { 5, 118 })]
		public ComponentPR(int number, double TC, double PC, double M, double a, double moles
			) : base(number, TC, PC, M, a, moles)
		{
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[IKVM.Attributes.LineNumberTable(new byte[] { 25, 115 })]
		public override void init(double temperature, double pressure, double totalNumberOfMoles
			, double beta, int type)
		{
			base.init(temperature, pressure, totalNumberOfMoles, beta, type);
		}

		public override double calca()
		{
			return 31.609359666876976 * criticalTemperature * criticalTemperature / criticalPressure;
		}

		public override double calcb()
		{
			return 0.6468928634821793 * criticalTemperature / criticalPressure;
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[IKVM.Attributes.LineNumberTable(new byte[] { 43, 104, 134, 118, 110, 118, 159, 2
			 })]
		public override double getVolumeCorrection()
		{
			// A component with any nonzero ionic charge gets no volume correction.
			if (ionicCharge != 0)
			{
				return 0;
			}
			// A stored correction constant larger than 1e-10 in magnitude takes priority and is
			// scaled by b.
			if (java.lang.Math.abs(getVolumeCorrectionConst()) > 1e-10)
			{
				return getVolumeCorrectionConst() * b;
			}
			if (java.lang.Math.abs(getRacketZ()) < 1e-10)
			{
				// A zero racketZ is replaced by an estimate from the acentric factor and stored.
				// For example, acentric factor 0.1 gives 0.29056-0.008775 = 0.281785.
				racketZ = 0.29056 - 0.08775 * getAcentricFactor();
			}
			return 0.50033 * (0.25969 - getRacketZ()) * 8.3144621 * criticalTemperature / criticalPressure;
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[IKVM.Attributes.LineNumberTable(113)]
		public virtual double getQpure(double temperature)
		{
			// The result depends on getaT and getb, so it is only current after an earlier init
			// has set them.
			return getaT() / (getb() * 8.3144621 * temperature);
		}

		public virtual double getdQpuredT(double temperature)
		{
			// The temperature argument is ignored, and the method returns whatever value was last
			// stored.
			return dqPuredT;
		}

		public virtual double getdQpuredTdT(double temperature)
		{
			return dqPuredTdT;
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		[IKVM.Attributes.LineNumberTable(new byte[] { 93, 113, 104, 170, 63, 3, 162, 63
			, 3, 226, 69, 114, 106, 170, 114, 138 })]
		public override double getSurfaceTenisionInfluenceParameter(double temperature)
		{
			double Q1 = 1 - temperature / getTC();
			// Above the critical temperature Q1 would be negative, so it is set to 0.5.
			if (Q1 < 0)
			{
				Q1 = 0.5;
			}
			double k1 = -1.0e-16 / (surfTensInfluenceParam[0] + surfTensInfluenceParam[1] * getAcentricFactor
				());
			double k2 = 1.0e-16 / (surfTensInfluenceParam[2] + surfTensInfluenceParam[3] * getAcentricFactor
				());
			// Name matches are exact and case-sensitive. water replaces k1 and k2, while MEG
			// returns a fixed value for any temperature.
			if (java.lang.String.instancehelper_equals(componentName, "water"))
			{
				k1 = -6.99632E-17;
				k2 = 5.68347E-17;
			}
			if (java.lang.String.instancehelper_equals(componentName, "MEG"))
			{
				return 7.101030813216131E-20;
			}
			// aT is scaled by 1e-5, and b scaled by 1e-5 is raised to 2/3. This is multiplied by
			// k1*Q1+k2, which is linear in Q1.
			return aT * 1.0e-5 * java.lang.Math.pow(b * 1.0e-5, 2.0 / 3.0) * (k1 * Q1 + k2);
		}
	}
}
