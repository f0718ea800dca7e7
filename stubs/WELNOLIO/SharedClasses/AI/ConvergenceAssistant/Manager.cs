// Stand-in for the host simulator: the convergence assistant's manager. It holds the settings (the add-in's
// IManagerSettings class) and the solver data: once initialised,
// every converged flash is recorded, and SaveDatabaseToFile writes the records to database.json there.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Newtonsoft.Json;
using WELNOLIO.Interfaces;

namespace WELNOLIO.SharedClasses.AI.ConvergenceAssistant
{
    public static class Manager
    {
        private static readonly object dblock = new object();
        private static IManagerSettings settings;
        private static readonly ManagerInstance instance = new ManagerInstance();

        public static bool Initialized { get; private set; }

        public static IManagerSettings Settings
        {
            get { if (settings == null) Initialize(); return settings; }
            set { settings = value; }
        }

        /// <summary>The recorded solver data.</summary>
        public static List<SolverData> Database { get; } = new List<SolverData>();

        public static ManagerInstance GetInstance() => instance;

        public static string DatabaseFile => Path.Combine(Settings.HomeDirectory, "database.json");

        /// <summary>Creates the add-in's settings (the loaded class that implements IManagerSettings) unless set,
        /// takes the saved solver data from the home directory and starts recording.</summary>
        public static void Initialize()
        {
            lock (dblock)
            {
                if (settings == null)
                {
                    var t = AppDomain.CurrentDomain.GetAssemblies().SelectMany(a => { try { return a.GetTypes(); } catch { return new Type[0]; } })
                        .First(x => typeof(IManagerSettings).IsAssignableFrom(x) && x.IsClass && !x.IsAbstract);
                    settings = (IManagerSettings)Activator.CreateInstance(t);
                }
                if (!Initialized && File.Exists(DatabaseFile))
                    Database.AddRange(JsonConvert.DeserializeObject<List<SolverData>>(File.ReadAllText(DatabaseFile)));
                Initialized = true;
            }
        }

        /// <summary>Records a converged flash (when initialised and local storage is on).</summary>
        public static void StoreData(SolverData data)
        {
            if (!Initialized || !settings.StoreDataInLocalDatabase) return;
            lock (dblock) Database.Add(data);
        }

        public static void SaveDatabaseToFile()
        {
            lock (dblock)
            {
                Directory.CreateDirectory(Settings.HomeDirectory);
                File.WriteAllText(DatabaseFile, JsonConvert.SerializeObject(Database));
            }
        }

        /// <summary>Shows the settings in a Windows Forms property grid.</summary>
        public static void DisplayEditor(IFlowsheet flowsheet)
        {
            var f = new System.Windows.Forms.Form { Text = "Convergence Enhancer Settings", Width = 480, Height = 600 };
            f.Controls.Add(new System.Windows.Forms.PropertyGrid { Dock = System.Windows.Forms.DockStyle.Fill, SelectedObject = Settings });
            flowsheet.DisplayForm(f);
        }
    }

    /// <summary>The manager as an instance (what GetInstance returns).</summary>
    public class ManagerInstance
    {
        public IManagerSettings Settings => Manager.Settings;
    }
}
