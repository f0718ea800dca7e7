/*
 * Adds a main-window entry that opens the eNRTL fitting dialog modally. Run attaches an
 * assembly-resolve handler to the current AppDomain before showing the form, and ReleaseResources
 * detaches that same delegate, so the two calls pair up. While attached, any assembly the runtime
 * cannot find is looked up by simple name as a .dll in four folders, in order: this assembly's
 * folder, the entry executable's folder, its "ppacks" subfolder, and the working directory.
 */
using WELNOLIO.Interfaces;
using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using System.IO;
using System.Collections.Generic;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.ENRTLFit
{
    public class ENRTLFitHandler : IExtender, IExtender3
    {
        /// <summary>
        /// A single delegate instance is kept so that the -= in ReleaseResources removes exactly
        /// what Run added.
        /// </summary>
        ResolveEventHandler handler = new ResolveEventHandler(LoadAssembly);

        public System.Drawing.Bitmap DisplayImage
        {
            get
            {
                return Properties.Resources.Dumbbell2;
            }
        }

        public string ID
        {
            get
            {
                return "2E5DA03B-8C29-4E4F-AB82-6D1B4F9E2BB3";
            }
        }

        public string DisplayText
        {
            get
            {
                return "eNRTL Parameter Fitter";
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

        public void SetFlowsheet(IFlowsheet form)
        {

        }

        public void Run()
        {
            AppDomain.CurrentDomain.AssemblyResolve += handler;

            var form = new FormENRTLFit();

            // ShowDialog blocks until the dialog closes, and the handler stays attached until
            // ReleaseResources.
            form.ShowDialog();
        }

        public void ReleaseResources()
        {
            AppDomain.CurrentDomain.AssemblyResolve -= handler;
        }

        static Assembly LoadAssembly(object sender, ResolveEventArgs args)
        {

            var dirs = new List<string>();
            dirs.Add(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location));
            dirs.Add(Path.GetDirectoryName(Assembly.GetEntryAssembly().Location));
            dirs.Add(Path.Combine(Path.GetDirectoryName(Assembly.GetEntryAssembly().Location), "ppacks"));
            dirs.Add(Directory.GetCurrentDirectory());

            foreach (var dir in dirs)
            {
                // A full name such as "ElectrolyteNRTL, Culture=neutral" becomes
                // ElectrolyteNRTL.dll.
                var path = Path.Combine(dir, new AssemblyName(args.Name).Name + ".dll");
                // The first folder in list order that holds the file wins.
                if (File.Exists(path)) return Assembly.LoadFrom(path);
            }
            return null;

        }

    }
}
