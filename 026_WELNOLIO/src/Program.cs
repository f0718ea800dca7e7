/// <summary>
/// Starts the program by handing all control to ExtendedUNIQUAC.Demo.Run.
/// </summary>
class Program
{
    static void Main()
    {
        ExtendedUNIQUAC.Demo.Run();
    }
}
