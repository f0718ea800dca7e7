// Stand-in for the host simulator: the subscription check. It always refuses: there is no subscription here,
// and nothing changes that.
namespace WELNOLIO.Support
{
    public static class Initialization
    {
        public static bool GetSupportStatus() => false;

        public static int GetAccessLevel() => 0;
    }
}
