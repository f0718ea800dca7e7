// 017's example program: a window holding AILabelControl shows SetStatus (animated rainbow text),
// then SetText, and writes a screenshot PNG of each step into the folder named on the command line.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;

namespace AILabel.Example
{
    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            string dir = args.Length > 0 ? args[0] : ".";
            Directory.CreateDirectory(dir);
            var form = new Form { Text = "AILabel example", ClientSize = new Size(600, 60) };
            var label = new AILabelControl { Dock = DockStyle.Fill };
            form.Controls.Add(label);
            int step = 0;
            // Each 600 ms tick runs the next case and advances step: set the status, capture,
            // capture again one tick later, set the text, then a last capture that stops the timer
            // and closes the form, ending Application.Run.
            var timer = new Timer { Interval = 600 };
            timer.Tick += (s, e) =>
            {
                switch (step++)
                {
                    case 0: label.SetStatus("Thinking about the flowsheet..."); break;
                    case 1: Shot(form, dir, "017-status-1.png"); break;
                    case 2: Shot(form, dir, "017-status-2.png"); label.SetText("Raise the reflux ratio to 1.8."); break;
                    case 3: Shot(form, dir, "017-text.png"); timer.Stop(); form.Close(); break;
                }
            };
            // Starting on Shown holds the first tick until the window is on screen, which
            // CopyFromScreen needs because it reads screen pixels.
            form.Shown += (s, e) => timer.Start();
            Application.Run(form);
        }

        static void Shot(Form form, string dir, string name)
        {
            string path = Path.Combine(dir, name);
            using (var bmp = new Bitmap(form.ClientSize.Width, form.ClientSize.Height))
            {
                using (var g = Graphics.FromImage(bmp))
                    g.CopyFromScreen(form.PointToScreen(Point.Empty), Point.Empty, form.ClientSize);
                bmp.Save(path, ImageFormat.Png);
            }
            Console.WriteLine("wrote " + path);
        }
    }
}
