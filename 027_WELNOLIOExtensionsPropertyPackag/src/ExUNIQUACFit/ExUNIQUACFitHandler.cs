/*
 * Lets the host open the Extended UNIQUAC fitting dialog as a modal window. Run hooks an assembly
 * resolver onto the current AppDomain before showing the dialog, so dependencies the default probe
 * misses can still be found. ReleaseResources removes that same delegate.
 */
using WELNOLIO.Interfaces;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace WELNOLIO.Extensions.PropertyPackages.Electrolytes.ExUNIQUACFit
{
    public class ExUNIQUACFitHandler : IExtender, IExtender3
    {
        public string ID => "1D4C9F2A-7B18-4D3E-9A71-5C0A3E8F1AA2";

        public string DisplayText => "ExUNIQUAC Parameter Fitter";

        public Bitmap DisplayImage => Properties.Resources.Dumbbell;

        public int InsertAtPosition => -1;

        public void SetMainWindow(Form mainwindow)
        {
        }

        public void SetFlowsheet(IFlowsheet form)
        {
        }

        public void Run()
        {
            // Hooked before the form is built, so any failed assembly load while the dialog is
            // created or used reaches the resolver.
            AppDomain.CurrentDomain.AssemblyResolve += handler;
            var form = new FormExUNIQUACFit();
            // ShowDialog blocks until the window is closed.
            form.ShowDialog();
        }

        public void ReleaseResources()
        {
            AppDomain.CurrentDomain.AssemblyResolve -= handler;
        }

        /// <summary>
        /// Kept in one field so the delegate that Run adds is the one that ReleaseResources
        /// removes.
        /// </summary>
        private ResolveEventHandler handler = new ResolveEventHandler(LoadAssembly);

        private static Assembly LoadAssembly(object sender, ResolveEventArgs args)
        {
            // Folders are searched in this order: this assembly's folder, the entry application's
            // folder, its ppacks subfolder, then the working directory. The first existing file
            // wins.
            List<string> dirs = new List<string>();
            dirs.Add(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location));
            dirs.Add(Path.GetDirectoryName(Assembly.GetEntryAssembly().Location));
            dirs.Add(Path.Combine(Path.GetDirectoryName(Assembly.GetEntryAssembly().Location), "ppacks"));
            dirs.Add(Directory.GetCurrentDirectory());
            foreach (string str in dirs)
            {
                // Only the simple name is taken from the requested full name, so version and
                // culture play no part in the match.
                string path = Path.Combine(str, new AssemblyName(args.Name).Name + ".dll");
                if (File.Exists(path))
                    return Assembly.LoadFrom(path);
            }
            // Null tells the runtime that this resolver could not supply the assembly.
            return null;
        }
    }
}
