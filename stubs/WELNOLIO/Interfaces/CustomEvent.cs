// Stand-in for the host simulator: the handler type of the solver's events.
namespace WELNOLIO.Interfaces
{
    public delegate void CustomEvent(object sender, System.EventArgs e, object extrainfo);
}
