// Stand-in for the log4j 2 API members 023 calls. Like log4j without a configuration file, it
// writes ERROR messages to the console (stderr) and drops INFO.
namespace org.apache.logging.log4j
{
    public sealed class Logger
    {
        private readonly string name;
        internal Logger(string name) { this.name = name; }

        public void error(string message, System.Exception t)
        {
            System.Console.Error.WriteLine("ERROR " + name + " - " + message + (t == null ? "" : System.Environment.NewLine + t));
        }

        public void info(string message) { }
    }

    public static class LogManager
    {
        public static Logger getLogger(java.lang.Class clazz) => new Logger(clazz.getName());
    }
}
