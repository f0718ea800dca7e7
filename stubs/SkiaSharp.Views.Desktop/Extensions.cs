// Stand-in for SkiaSharp.Views.Desktop: converts between SkiaSharp images and System.Drawing bitmaps by
// copying the pixels (32-bit BGRA, premultiplied on the Skia side).
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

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

        public static SKBitmap ToSKBitmap(this Bitmap bitmap)
        {
            var info = new SKImageInfo(bitmap.Width, bitmap.Height, SKColorType.Bgra8888, SKAlphaType.Premul);
            var sk = new SKBitmap(info);
            using (var src = new Bitmap(bitmap.Width, bitmap.Height, PixelFormat.Format32bppPArgb))
            {
                using (var g = Graphics.FromImage(src)) g.DrawImage(bitmap, new Rectangle(0, 0, bitmap.Width, bitmap.Height));
                var data = src.LockBits(new Rectangle(0, 0, src.Width, src.Height), ImageLockMode.ReadOnly, src.PixelFormat);
                var buf = new byte[data.Stride * data.Height];
                Marshal.Copy(data.Scan0, buf, 0, buf.Length);
                src.UnlockBits(data);
                var dst = sk.GetPixels();
                for (int y = 0; y < info.Height; y++)
                    Marshal.Copy(buf, y * data.Stride, dst + y * sk.RowBytes, info.Width * 4);
            }
            return sk;
        }

        public static SKImage ToSKImage(this Bitmap bitmap)
        {
            using (var sk = bitmap.ToSKBitmap()) return SKImage.FromBitmap(sk);
        }
    }
}
