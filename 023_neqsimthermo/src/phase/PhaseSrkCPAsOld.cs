/*
 * Gives an SRK-CPA phase whose components are ComponentSrkCPAs and whose radial distribution
 * function is g = 1/(1 - y), where y = 0.475·B/V, using getB and getTotalVolume from the base
 * phase. calc_g returns g, and the calc_lngV, calc_lngVV and calc_lngVVV overrides return the
 * first, second and third volume derivatives of ln g built from the same y.
 */
#pragma warning disable 1591, 0162, 0219, 0414

namespace neqsim.thermo.phase
{
	[global::System.Serializable]
	public class PhaseSrkCPAsOld : PhaseSrkCPAs
	{
		private const long serialVersionUID = 1000L;

		[global::IKVM.Attributes.LineNumberTable(159, 179, 130, 127, 4, 99, 144)]
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public virtual PhaseSrkCPAsOld clone()
		{
			global::neqsim.thermo.phase.PhaseSrkCPAsOld tmpPhase = null;
			try
			{
				tmpPhase = (global::neqsim.thermo.phase.PhaseSrkCPAsOld)base.clone();
			}
			catch (global::System.Exception exception)
			{
				// A mapped Java exception is logged and null is returned, so callers must handle a
				// null clone; any other exception is rethrown.
				global::java.lang.Exception ex = global::IKVM.Runtime.ByteCodeHelper.MapException<global::java.lang.Exception>(exception, global::IKVM.Runtime.ByteCodeHelper.MapFlags.None);
				if (ex == null)
				{
					throw;
				}
				global::neqsim.thermo.phase.PhaseSrkCPA.logger.error("Cloning failed.", ex);
			}
			return tmpPhase;
		}

		[global::IKVM.Attributes.LineNumberTable(159, 164, 104)]
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public PhaseSrkCPAsOld() : base()
		{
		}

		[global::IKVM.Attributes.LineNumberTable(159, 171, 109, 104, 44, 129)]
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public override void addcomponent(string componentName, double moles, double molesInPhase, int compNumber)
		{
			// The base call runs first, and then the entry at compNumber is overwritten, so
			// compNumber must index within componentArray.
			base.addcomponent(componentName, moles, molesInPhase, compNumber);
			this.componentArray[compNumber] = new global::neqsim.thermo.component.ComponentSrkCPAs(componentName, moles, molesInPhase, compNumber);
		}

		[global::IKVM.Attributes.LineNumberTable(159, 191, 121, 143)]
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public override double calc_g()
		{
			// For example, B = 1 and V = 4.75 give y = 0.1 and g = 1/0.9 ≈ 1.111; V at or near
			// 0.475·B divides by zero or flips the sign.
			double y = 0.475 * this.getB() / this.getTotalVolume();
			double x = 1f / (1f - y);
			return x;
		}

		[global::IKVM.Attributes.LineNumberTable(8, 121, 114)]
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public override double calc_lngV()
		{
			double y = 0.475 * this.getB() / this.getTotalVolume();
			// This is -y/(V·(1 - y)), the derivative of -ln(1 - y); with the example values it
			// gives -0.1/4.75/0.9 ≈ -0.0234.
			double x = y / this.getTotalVolume() / (1f - y);
			return -x;
		}

		[global::IKVM.Attributes.LineNumberTable(16, 121, 127, 1, 137, 125, 56, 131)]
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public override double calc_lngVV()
		{
			double y = 0.475 * this.getB() / this.getTotalVolume();
			// x is dy/dV, that is -0.475·B/V².
			double x = -(0.475 * this.getB() / (this.getTotalVolume() * this.getTotalVolume()));
			double oneMinusY = 1f - y;
			double dlngVV = -y / (this.getTotalVolume() * this.getTotalVolume() * oneMinusY) + x / (this.getTotalVolume() * oneMinusY) - y / (this.getTotalVolume() * oneMinusY * oneMinusY) * -1d * x;
			return -dlngVV;
		}

		[global::IKVM.Attributes.LineNumberTable(33, 104, 105, 133, 159, 0, 127, 9, 61, 129, 20, 33, 195)]
		[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public override double calc_lngVVV()
		{
			double volume = this.getTotalVolume();
			double volume4 = volume * volume * volume * volume;
			double volume5 = volume4 * volume;
			double oneMinusY = 1f - 0.475 * this.getB() / this.getTotalVolume();
			// The constants are 2·0.475³, 6·0.475² and 6·0.475, the coefficients of the B³/V⁶,
			// B²/V⁵ and B/V⁴ terms of the third derivative.
			double result = -0.21434375 / (oneMinusY * oneMinusY * oneMinusY) * this.getB() * this.getB() * this.getB() / (volume5 * volume) - 1.35375 / (oneMinusY * oneMinusY) * this.getB() * this.getB() / volume5 - 2.85 / oneMinusY * this.getB() / volume4;
			return result;
		}
	}
}
