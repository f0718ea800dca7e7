/*
 * Opens the electrolyte phase diagram window for the flowsheet handed over through SetFlowsheet,
 * which must be called before Run or the form receives null. Run attaches an assembly resolver to
 * the current AppDomain before building the form. The resolver looks up missing assemblies by file
 * name in the plugin, application, ppacks and working directories. ReleaseResources detaches that
 * resolver and drops the flowsheet reference.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.IO;
using System.Windows.Forms;
using WELNOLIO.Interfaces;
using System.Collections.Generic;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.PhaseDiagram
{
    public class ElecPhaseDiagramHandler : Interfaces.IExtender, Interfaces.IExtender3
    {
        private IFlowsheet _flowsheet;

        public string ID
        {
            get
            {
                return "77DE3A04-D6A6-419E-9143-BEB2D0473525";
            }
        }

        public string DisplayText
        {
            get
            {
                return "Phase Diagram (Electrolytes)";
            }
        }

        public Bitmap DisplayImage
        {
            get
            {
                return Properties.Resources.Test_Tube;
            }
        }

        public int InsertAtPosition
        {
            get
            {
                return -1;
            }
        }

        public void SetMainWindow(Form mainwindow)
        {

        }

        public void SetFlowsheet(Interfaces.IFlowsheet form)
        {
            _flowsheet = form;
        }

        public void Run()
        {
            // Attached before the form is created, so assemblies the form loads can be found
            // through LoadAssembly.
            AppDomain.CurrentDomain.AssemblyResolve += handler;

            // The setting picks the form type: the old-UI Windows Forms form opens modally, and
            // the other form opens without blocking.
            if (WELNOLIO.GlobalSettings.Settings.OldUI)
            {
                var form = new WELNOLIO.Extensions.PropertyPackages.Electrolytes.PropertyPackages.Forms.FormPhaseDiagram(_flowsheet);
                // ShowDialog blocks until the window closes, while Show below returns at once.
                form.ShowDialog();
            }
            else
            {
                var form = new WELNOLIO.Extensions.PropertyPackages.Electrolytes.PhaseDiagram.FormsEto.FormPhaseDiagramEto(_flowsheet);
                form.Show();
            }
        }

        public void ReleaseResources()
        {
            _flowsheet = null;
            AppDomain.CurrentDomain.AssemblyResolve -= handler;
        }

        /// <summary>
        /// Kept in one field so the removal in ReleaseResources gets the same delegate instance
        /// that Run attached.
        /// </summary>
        private ResolveEventHandler handler = new ResolveEventHandler(LoadAssembly);

        /// <summary>
        /// Checks the folders in list order and loads the first matching file. Returning null tells
        /// the runtime that this handler did not find the assembly.
        /// </summary>
        private static Assembly LoadAssembly(object sender, ResolveEventArgs args)
        {

            var locations = new System.Collections.Generic.List<string>();

            locations.Add(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location));
            locations.Add(Path.GetDirectoryName(Assembly.GetEntryAssembly().Location));
            locations.Add(Path.Combine(Path.GetDirectoryName(Assembly.GetEntryAssembly().Location), "ppacks"));
            locations.Add(Directory.GetCurrentDirectory());

            foreach (var location in locations)
            {
                string file = Path.Combine(location, new AssemblyName(args.Name).Name + ".dll");
                if (File.Exists(file))
                {
                    return Assembly.LoadFrom(file);
                }
            }

            return null;
        }
    }
}
