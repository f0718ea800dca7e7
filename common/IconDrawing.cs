// IconDrawing: the vector-icon helpers of the unit-operation plug-ins 012, 013, 014, 015 and 016.
// One definition, compiled into each of those projects (linked source). The plug-ins name it in
// their own `…Shared` namespaces, so each namespace below holds an empty subclass of it.
using System;
using SkiaSharp;

namespace WELNOLIO.UnitOperations
{
    /// <summary>
    /// Draws the vessel shapes the icons are made of: a light-to-fill gradient body with an
    /// outline, a soft drop shadow, and catalyst beads. In <see cref="SilhouetteMode"/> every
    /// shape is one flat dark colour and shadows are left out.
    /// </summary>
    internal class IconDrawing
    {
        protected IconDrawing() { }

        /// <summary>Draws every shape in one flat colour (draw mode 1). Callers reset it.</summary>
        public static bool SilhouetteMode { get; set; }

        static readonly SKColor Silhouette = new SKColor(60, 60, 60);

        /// <summary>A stroke paint for outlines, pipes and ticks. The caller disposes it.</summary>
        public static SKPaint CreateBorder(SKColor color, float width)
        {
            return new SKPaint
            {
                Color = SilhouetteMode ? Silhouette : color,
                Style = SKPaintStyle.Stroke,
                StrokeWidth = width,
                StrokeCap = SKStrokeCap.Round,
                IsAntialias = true
            };
        }

        static SKPaint CreateFill(SKRect bounds, SKColor fill)
        {
            var paint = new SKPaint { Style = SKPaintStyle.Fill, IsAntialias = true };
            if (SilhouetteMode) { paint.Color = Silhouette; return paint; }
            // Lighter at the top-left, the plain fill colour at the bottom-right.
            var light = new SKColor((byte)(fill.Red + (255 - fill.Red) / 2), (byte)(fill.Green + (255 - fill.Green) / 2),
                                    (byte)(fill.Blue + (255 - fill.Blue) / 2), fill.Alpha);
            paint.Shader = SKShader.CreateLinearGradient(new SKPoint(bounds.Left, bounds.Top), new SKPoint(bounds.Right, bounds.Bottom),
                new[] { light, fill }, null, SKShaderTileMode.Clamp);
            return paint;
        }

        // The shadow is offset by 4 % of the icon's smaller side (at least 1 px) and drawn translucent.
        static void DrawShadow(SKCanvas canvas, SKColor color, int w, int h, Action<SKPaint> draw)
        {
            if (SilhouetteMode) return;
            float d = Math.Max(1f, Math.Min(w, h) * 0.04f);
            using (var paint = new SKPaint { Color = color.WithAlpha(60), Style = SKPaintStyle.Fill, IsAntialias = true })
            {
                canvas.Save();
                canvas.Translate(d, d);
                draw(paint);
                canvas.Restore();
            }
        }

        public static void DrawRoundRectShadow(SKCanvas canvas, SKRect rect, float rx, float ry, SKColor color, int w, int h)
            => DrawShadow(canvas, color, w, h, p => canvas.DrawRoundRect(rect, rx, ry, p));

        public static void DrawOvalShadow(SKCanvas canvas, SKRect rect, SKColor color, int w, int h)
            => DrawShadow(canvas, color, w, h, p => canvas.DrawOval(rect, p));

        public static void DrawPathShadow(SKCanvas canvas, SKPath path, SKColor color, int w, int h)
            => DrawShadow(canvas, color, w, h, p => canvas.DrawPath(path, p));

        static void DrawVessel(SKColor fill, SKColor stroke, SKRect bounds, Action<SKPaint> draw)
        {
            using (var f = CreateFill(bounds, fill)) draw(f);
            using (var s = CreateBorder(stroke, 1.5f)) draw(s);
        }

        public static void DrawVesselRect(SKCanvas canvas, SKRect rect, SKColor fill, SKColor stroke)
            => DrawVessel(fill, stroke, rect, p => canvas.DrawRect(rect, p));

        public static void DrawVesselOval(SKCanvas canvas, SKRect rect, SKColor fill, SKColor stroke)
            => DrawVessel(fill, stroke, rect, p => canvas.DrawOval(rect, p));

        public static void DrawVesselRoundRect(SKCanvas canvas, SKRect rect, float rx, float ry, SKColor fill, SKColor stroke)
            => DrawVessel(fill, stroke, rect, p => canvas.DrawRoundRect(rect, rx, ry, p));

        public static void DrawVesselPath(SKCanvas canvas, SKPath path, SKColor fill, SKColor stroke)
            => DrawVessel(fill, stroke, path.Bounds, p => canvas.DrawPath(path, p));

        /// <summary>
        /// Scatters <paramref name="count"/> beads over the rectangle. The same seed always gives
        /// the same pattern, so an icon does not flicker between redraws.
        /// </summary>
        public static void DrawCatalystBed(SKCanvas canvas, SKRect rect, SKColor color, int seed = 17, int count = 24)
        {
            var rnd = new Random(seed);
            float r = Math.Max(0.8f, Math.Min(rect.Width, rect.Height) * 0.06f);
            using (var paint = new SKPaint { Color = SilhouetteMode ? Silhouette : color.WithAlpha(200), Style = SKPaintStyle.Fill, IsAntialias = true })
            {
                for (int i = 0; i < count; i++)
                {
                    float x = rect.Left + r + (float)rnd.NextDouble() * Math.Max(0f, rect.Width - 2 * r);
                    float y = rect.Top + r + (float)rnd.NextDouble() * Math.Max(0f, rect.Height - 2 * r);
                    canvas.DrawCircle(x, y, r, paint);
                }
            }
        }
    }
}

namespace WELNOLIO.UnitOperations.CopperBedMercuryAdsorber.Shared { internal sealed class IconDrawing : global::WELNOLIO.UnitOperations.IconDrawing { } }
namespace WELNOLIO.UnitOperations.ElectrolyteOps.Shared { internal sealed class IconDrawing : global::WELNOLIO.UnitOperations.IconDrawing { } }
namespace WELNOLIO.UnitOperations.Refining.Shared { internal sealed class IconDrawing : global::WELNOLIO.UnitOperations.IconDrawing { } }
namespace WELNOLIO.UnitOperations.VaporCompressionChiller.Shared { internal sealed class IconDrawing : global::WELNOLIO.UnitOperations.IconDrawing { } }
namespace WELNOLIO.UnitOperations.ZeoliteAdsorber.Shared { internal sealed class IconDrawing : global::WELNOLIO.UnitOperations.IconDrawing { } }
