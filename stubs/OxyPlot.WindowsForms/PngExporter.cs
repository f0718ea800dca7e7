// Stand-in for OxyPlot.WindowsForms (not served): writes a PlotModel as a PNG of the given size,
// drawn with System.Drawing on the given background.
using System.Drawing;
using System.IO;

namespace OxyPlot.WindowsForms
{
    public class PngExporter
    {
        public int Width { get; set; } = 700;
        public int Height { get; set; } = 400;
        public OxyColor Background { get; set; } = OxyColors.White;

        public void Export(IPlotModel model, Stream stream)
        {
            using (var bmp = new Bitmap(Width, Height))
            {
                using (var g = Graphics.FromImage(bmp))
                {
                    g.Clear(Color.FromArgb(Background.A, Background.R, Background.G, Background.B));
                    model.Update(true);
                    model.Render(new GraphicsRenderContext(g), Width, Height);
                }
                bmp.Save(stream, System.Drawing.Imaging.ImageFormat.Png);
            }
        }
    }
}
