// 017: the AI status label. Its states start and stop the rainbow animation's timer.
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using AILabel;
using Xunit;

namespace WELNOLIO.Tests
{
    public class F017AILabelTests
    {
        [Fact]
        public void StatusAnimatesAndErrorStopsTheFrames()
        {
            using (var form = new Form())
            {
                // Docking fills the shown form, which gives the label a non-zero size to draw
                // into.
                var control = new AILabelControl { Dock = DockStyle.Fill };
                form.Controls.Add(control);
                // Showing the form creates the control handles, which the rainbow animation's
                // timer ticks need.
                form.Show();
                var label = control.LabelStatus;

                control.SetStatus("Thinking...");
                // Comparing two snapshots 500 ms apart shows whether any frame was drawn in
                // between.
                byte[] first = Snap(label);
                Pump();
                byte[] later = Snap(label);
                Assert.False(first.SequenceEqual(later), "SetStatus: the colours and dots move");

                // While in Error no frame advances: back in Thinking the label draws as it left off.
                label.State = LlmAnimationState.Error;
                Pump();
                // The snapshot is taken right after switching back, before any events are pumped.
                // It only matches if nothing advanced while the label was in Error.
                label.State = LlmAnimationState.Thinking;
                Assert.True(later.SequenceEqual(Snap(label)), "Error stops the timer");
            }
        }

        /// <summary>
        /// Pump runs the message loop for about half a second so timer ticks and repaints are
        /// handled on this thread. Sleeping between passes keeps the wait from spinning.
        /// </summary>
        static void Pump()
        {
            var watch = Stopwatch.StartNew();
            while (watch.ElapsedMilliseconds < 500)
            {
                Application.DoEvents();
                Thread.Sleep(10);
            }
        }

        /// <summary>
        /// Snap renders the control to a bitmap and returns it as BMP bytes, so two frames can be
        /// compared byte by byte.
        /// </summary>
        static byte[] Snap(Control c)
        {
            using (var bmp = new Bitmap(c.Width, c.Height))
            using (var ms = new MemoryStream())
            {
                c.DrawToBitmap(bmp, new Rectangle(Point.Empty, c.Size));
                bmp.Save(ms, ImageFormat.Bmp);
                return ms.ToArray();
            }
        }
    }
}
