// Stand-in for SkiaSharp.Views.Desktop: converts between SkiaSharp images and System.Drawing bitmaps by
// copying the pixels (32-bit BGRA, premultiplied on the Skia side).
using System.Drawing;
using System.Drawing.Imaging;

namespace SkiaSharp.Views.Desktop
{
    public static class Extensions
    {
        public static Bitmap ToBitmap(this SKImage image)
        {
            var bmp = new Bitmap(image.Width, image.Height, PixelFormat.Format32bppPArgb);
            var data = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.WriteOnly, bmp.PixelFormat);
            var info = new SKImageInfo(bmp.Width, bmp.Height, SKColorType.Bgra8888, SKAlphaType.Premul);
            image.ReadPixels(info, data.Scan0, data.Stride, 0, 0);
            bmp.UnlockBits(data);
            return bmp;
        }

        public static Bitmap ToBitmap(this SKBitmap bitmap)
        {
            using (var image = SKImage.FromBitmap(bitmap)) return image.ToBitmap();
        }

        public static SKImage ToSKImage(this Bitmap bitmap)
        {
            using (var src = new Bitmap(bitmap.Width, bitmap.Height, PixelFormat.Format32bppPArgb))
            {
                using (var g = Graphics.FromImage(src)) g.DrawImage(bitmap, new Rectangle(0, 0, bitmap.Width, bitmap.Height));
                var data = src.LockBits(new Rectangle(0, 0, src.Width, src.Height), ImageLockMode.ReadOnly, src.PixelFormat);
                try { return SKImage.FromPixelCopy(new SKImageInfo(src.Width, src.Height, SKColorType.Bgra8888, SKAlphaType.Premul), data.Scan0, data.Stride); }
                finally { src.UnlockBits(data); }
            }
        }
    }
}
