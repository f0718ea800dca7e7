// Stand-in for OxyPlot.WindowsForms (not served): an OxyPlot render context that draws with a
// System.Drawing Graphics (lines, polygons, text; OxyPlot's base class makes rectangles and ellipses
// of polygons). Font sizes are in pixels.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;

namespace OxyPlot.WindowsForms
{
    public class GraphicsRenderContext : RenderContextBase
    {
        private readonly Graphics g;

        public GraphicsRenderContext(Graphics graphics)
        {
            g = graphics;
            g.SmoothingMode = SmoothingMode.AntiAlias;
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
            RendersToScreen = true;
        }

        private static Color ToColor(OxyColor c) => Color.FromArgb(c.A, c.R, c.G, c.B);

        private static PointF[] ToPoints(IList<ScreenPoint> points) => points.Select(p => new PointF((float)p.X, (float)p.Y)).ToArray();

        private static Pen ToPen(OxyColor stroke, double thickness, double[] dashArray, LineJoin lineJoin)
        {
            var pen = new Pen(ToColor(stroke), (float)thickness);
            if (dashArray != null && dashArray.Length > 0) pen.DashPattern = dashArray.Select(d => (float)Math.Max(d, 0.1)).ToArray();
            pen.LineJoin = lineJoin == LineJoin.Round ? System.Drawing.Drawing2D.LineJoin.Round
                : lineJoin == LineJoin.Bevel ? System.Drawing.Drawing2D.LineJoin.Bevel : System.Drawing.Drawing2D.LineJoin.Miter;
            return pen;
        }

        private static Font ToFont(string fontFamily, double fontSize, double fontWeight) =>
            new Font(string.IsNullOrEmpty(fontFamily) ? FontFamily.GenericSansSerif.Name : fontFamily, (float)Math.Max(fontSize, 1),
                fontWeight >= 700 ? FontStyle.Bold : FontStyle.Regular, GraphicsUnit.Pixel);

        /// <summary>
        /// The aliased flag is ignored in this stub, so every line keeps the anti-aliasing set in
        /// the constructor; OxyPlot's own context turns smoothing off when aliased is true.
        /// </summary>
        public override void DrawLine(IList<ScreenPoint> points, OxyColor stroke, double thickness, double[] dashArray, LineJoin lineJoin, bool aliased)
        {
            if (points.Count < 2 || stroke.IsInvisible() || thickness <= 0) return;
            using (var pen = ToPen(stroke, thickness, dashArray, lineJoin)) g.DrawLines(pen, ToPoints(points));
        }

        /// <summary>
        /// As in DrawLine, aliased is ignored here, and polygon edges are always anti-aliased,
        /// unlike OxyPlot's context, which draws them without smoothing when aliased is true.
        /// </summary>
        public override void DrawPolygon(IList<ScreenPoint> points, OxyColor fill, OxyColor stroke, double thickness, double[] dashArray, LineJoin lineJoin, bool aliased)
        {
            if (points.Count < 2) return;
            var pts = ToPoints(points);
            if (fill.IsVisible()) using (var brush = new SolidBrush(ToColor(fill))) g.FillPolygon(brush, pts);
            if (stroke.IsVisible() && thickness > 0) using (var pen = ToPen(stroke, thickness, dashArray, lineJoin)) g.DrawPolygon(pen, pts);
        }

        public override void DrawText(ScreenPoint p, string text, OxyColor fill, string fontFamily, double fontSize, double fontWeight, double rotation,
            HorizontalAlignment halign, VerticalAlignment valign, OxySize? maxSize)
        {
            if (string.IsNullOrEmpty(text) || fill.IsInvisible()) return;
            using (var font = ToFont(fontFamily, fontSize, fontWeight))
            using (var brush = new SolidBrush(ToColor(fill)))
            {
                var size = g.MeasureString(text, font, PointF.Empty, StringFormat.GenericTypographic);
                if (maxSize.HasValue) size = new SizeF(Math.Min(size.Width, (float)maxSize.Value.Width), Math.Min(size.Height, (float)maxSize.Value.Height));
                float dx = halign == HorizontalAlignment.Center ? -size.Width / 2 : halign == HorizontalAlignment.Right ? -size.Width : 0;
                float dy = valign == VerticalAlignment.Middle ? -size.Height / 2 : valign == VerticalAlignment.Bottom ? -size.Height : 0;
                var state = g.Save();
                g.TranslateTransform((float)p.X, (float)p.Y);
                if (Math.Abs(rotation) > 1e-9) g.RotateTransform((float)rotation);
                g.DrawString(text, font, brush, new RectangleF(dx, dy, size.Width + 1, size.Height + 1), StringFormat.GenericTypographic);
                g.Restore(state);
            }
        }

        public override OxySize MeasureText(string text, string fontFamily, double fontSize, double fontWeight)
        {
            if (string.IsNullOrEmpty(text)) return OxySize.Empty;
            using (var font = ToFont(fontFamily, fontSize, fontWeight))
            {
                var size = g.MeasureString(text, font, PointF.Empty, StringFormat.GenericTypographic);
                return new OxySize(size.Width, size.Height);
            }
        }

        public override bool SetClip(OxyRect clippingRect)
        {
            g.SetClip(new RectangleF((float)clippingRect.Left, (float)clippingRect.Top, (float)clippingRect.Width, (float)clippingRect.Height));
            return true;
        }

        public override void ResetClip() => g.ResetClip();
    }
}
