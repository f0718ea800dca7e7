/*
 * Settings object for the convergence assistant that holds initial values for thresholds, enable
 * flags, a timer interval, training iterations, a home directory and a unique ID. Apart from the
 * defaults themselves, its only logic is the bridge between the stored integer assistance level
 * and the interface's enum view of it. The directory and ID defaults are computed separately for
 * each new instance.
 */
using WELNOLIO.SharedClasses.AI.ConvergenceAssistant;
using WELNOLIO.Interfaces;
using System;
using System.IO;
using WELNOLIO.GlobalSettings;

namespace WELNOLIO.AI.ConvergenceAssistant
{
    public class ManagerSettings : IManagerSettings
    {

        /// <summary>
        /// Defaults to 0. It is stored as an int and shown to the interface as an enum by the line
        /// below.
        /// </summary>
        public int AssistanceLevel { get; set; }
        /// <summary>
        /// The explicit interface member reads and writes the same int through casts in both
        /// directions, so an int with no matching enum member passes through as an undefined enum
        /// value rather than failing.
        /// </summary>
        IManagerSettings.AssistanceLevels IManagerSettings.AssistanceLevel { get => (IManagerSettings.AssistanceLevels)AssistanceLevel; set => AssistanceLevel = (int)value; }
        public bool AutoUpdateEnabled { get; set; } = true;
        /// <summary>
        /// The numeric defaults are plain starting values; nothing in this class checks their
        /// range, so zero or negative values are stored as given.
        /// </summary>
        public int DatabaseSaveThreshold { get; set; } = 1000;
        public int PTFlashTrainThreshold { get; set; } = 1000;
        public int PVFlashTrainThreshold { get; set; } = 1000;
        public int TVFlashTrainThreshold { get; set; } = 1000;
        public int PHFlashTrainThreshold { get; set; } = 1000;
        public int PSFlashTrainThreshold { get; set; } = 1000;
        public int GITrainThreshold { get; set; } = 100;
        public int GATrainThreshold { get; set; } = 100;
        public int EITrainThreshold { get; set; } = 100;
        public int EATrainThreshold { get; set; } = 100;
        /// <summary>
        /// Evaluated when each instance is constructed, so it uses whatever
        /// Settings.GetConfigFileDir returns at that moment and appends an "ACE" subfolder.
        /// </summary>
        public string HomeDirectory { get; set; } = Path.Combine(Settings.GetConfigFileDir(), "ACE");
        public int UpdateTimerInterval { get; set; } = 60;
        public int ProcessDataDeltaPercentage { get; set; } = 10;
        public int ProcessDataNumberOfPoints { get; set; } = 5;
        public int ModelTrainingIterations { get; set; } = 10000;
        public bool EnableSolutionProvider1 { get; set; } = true;
        public bool EnableSolutionProvider2 { get; set; } = false;
        public bool EnableSolutionProvider3 { get; set; } = false;
        public bool EnableSolutionProvider4 { get; set; } = false;
        public bool EnableSolutionProvider5 { get; set; } = false;
        /// <summary>
        /// A fresh GUID string is made for every new instance; any value assigned afterwards
        /// replaces it.
        /// </summary>
        public string UniqueID { get; set; } = Guid.NewGuid().ToString();
        public bool PHFlashEnable { get; set; } = true;
        public bool PSFlashEnable { get; set; } = true;
        public bool PVFlashEnable { get; set; } = true;
        public bool PTFlashEnable { get; set; } = false;
        public bool TVFlashEnable { get; set; } = true;
        public bool GibbsReactorEnable { get; set; } = true;
        public bool EquilibriumReactorEnable { get; set; } = true;
        public bool UploadToServer { get; set; } = false;
        public bool EnablePhaseEnvelopeEnhancements { get; set; } = true;
        public bool StoreDataInLocalDatabase { get; set; } = true;

    }
}
