// Stand-in for NeqSim's JNI binding of the native GERG-2004 routine (Kunz, Wagner), which
// cannot be had here. It keeps the routine's component list and calling form, and every call
// answers the routine's own no-root flag for the requested phase (IPHASE -1: -1111, -2: -2222).
namespace neqsim.thermo.util.JNI
{
    public class GERG2004EOS
    {
        private static readonly string[] nameList =
        {
            "methane", "nitrogen", "CO2", "ethane", "propane", "n-butane", "i-butane", "n-pentane", "i-pentane",
            "n-hexane", "n-heptane", "n-octane", "hydrogen", "oxygen", "CO", "water", "helium", "argon"
        };

        public string[] getNameList() => nameList;

        private static double noRoot(int IPHASE) => IPHASE == -1 ? -1111.0 : -2222.0;

        private static double[] noRoots(int IPHASE)
        {
            double[] flags = new double[nameList.Length];
            for (int i = 0; i < flags.Length; i++)
            {
                flags[i] = noRoot(IPHASE);
            }
            return flags;
        }

        public static double ZOTPX(double T, double P, double x1, double x2, double x3, double x4, double x5, double x6, double x7, double x8, double x9, double x10, double x11, double x12, double x13, double x14, double x15, double x16, double x17, double x18, int IPHASE) => noRoot(IPHASE);

        public static double[] SPHIOTPX(double T, double P, double x1, double x2, double x3, double x4, double x5, double x6, double x7, double x8, double x9, double x10, double x11, double x12, double x13, double x14, double x15, double x16, double x17, double x18, int IPHASE) => noRoots(IPHASE);

        public static double[] SALLOTPX(double T, double P, double x1, double x2, double x3, double x4, double x5, double x6, double x7, double x8, double x9, double x10, double x11, double x12, double x13, double x14, double x15, double x16, double x17, double x18, int IPHASE) => noRoots(IPHASE);
    }
}
