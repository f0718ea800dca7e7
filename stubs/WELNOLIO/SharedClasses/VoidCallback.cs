// Stand-in for the host simulator: the delegate its editors pass to BeginInvoke.
namespace WELNOLIO.SharedClasses
{
    public delegate void VoidCallback();
}
