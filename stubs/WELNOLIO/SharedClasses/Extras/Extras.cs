// Stand-in for the host simulator: the namespace of its extra shared classes. The plug-ins
// import it but use none of its types, so the class is empty.
namespace WELNOLIO.SharedClasses.Extras
{
    public static class Extras { }
}
