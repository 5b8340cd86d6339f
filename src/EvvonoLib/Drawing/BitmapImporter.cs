using System;
using System.Drawing;
using System.IO;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace Evvono.Drawing {

    public partial class BitmapImporter {
        /// <summary>
        /// Loads a TGA file as a 32bpp ARGB bitmap; null when it cannot be read.
        /// </summary>
        public static Bitmap LoadTGA(string Filename) {
            return LoadInternal(Filename, 17, true);
        }

        [DllImport("libfreeimage.so.3")]
        private static extern IntPtr FreeImage_Load(int format, string filename, int flags);
        [DllImport("libfreeimage.so.3")]
        private static extern IntPtr FreeImage_ConvertTo32Bits(IntPtr dib);
        [DllImport("libfreeimage.so.3")]
        private static extern void FreeImage_Unload(IntPtr dib);
        [DllImport("libfreeimage.so.3")]
        private static extern int FreeImage_GetWidth(IntPtr dib);
        [DllImport("libfreeimage.so.3")]
        private static extern int FreeImage_GetHeight(IntPtr dib);
        [DllImport("libfreeimage.so.3")]
        private static extern int FreeImage_GetPitch(IntPtr dib);
        [DllImport("libfreeimage.so.3")]
        private static extern IntPtr FreeImage_GetBits(IntPtr dib);

        /// <summary>
        /// Loads the file through FreeImage in the given format (17 is TARGA) and copies it into a
        /// 32bpp ARGB bitmap; null when FreeImage cannot read it. FreeImage keeps the rows bottom-up,
        /// so flipRows turns them the right way up. FreeImage opens the path as given, so it gets the
        /// full path, in which MONO_IOMAP has turned any "\" into "/".
        /// </summary>
        private static Bitmap LoadInternal(string Filename, int format, bool flipRows) {
            IntPtr dib = FreeImage_Load(format, Path.GetFullPath(Filename), 0);
            if (dib == IntPtr.Zero) {
                return null;
            }
            IntPtr dib32 = FreeImage_ConvertTo32Bits(dib);
            FreeImage_Unload(dib);
            if (dib32 == IntPtr.Zero) {
                return null;
            }
            int width = FreeImage_GetWidth(dib32), height = FreeImage_GetHeight(dib32);
            Bitmap result = new Bitmap(width, height, PixelFormat.Format32bppArgb);
            BitmapData data = result.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb);
            IntPtr bits = FreeImage_GetBits(dib32);
            int pitch = FreeImage_GetPitch(dib32);
            byte[] row = new byte[width * 4];
            for (int y = 0; y < height; y++) {
                Marshal.Copy(bits + (flipRows ? height - 1 - y : y) * pitch, row, 0, row.Length);
                Marshal.Copy(row, 0, data.Scan0 + y * data.Stride, row.Length);
            }
            result.UnlockBits(data);
            FreeImage_Unload(dib32);
            return result;
        }

        /// <summary>
        /// Load the PNG/JPEG/etc and convert it to 32BPP ARGB
        /// </summary>
        public static Bitmap LoadImage(string Filename) {
            // A missing file returns null instead of throwing.
            if (!File.Exists(Filename)) {
                return null;
            }
            Stream stream = null;
            try {
                stream = File.OpenRead(Filename);
                Bitmap OrigImg = new Bitmap(stream);
                // The image is redrawn onto a new 32bpp ARGB bitmap so every caller gets the same
                // pixel format whatever the source was.
                Bitmap NewImg = new Bitmap(OrigImg.Width, OrigImg.Height, PixelFormat.Format32bppArgb);
                System.Drawing.Graphics gfx = System.Drawing.Graphics.FromImage(NewImg);
                Rectangle rc = new Rectangle(0, 0, OrigImg.Width, OrigImg.Height);
                gfx.DrawImage(OrigImg, rc);
                OrigImg.Dispose();
                stream.Close();
                return NewImg;
            } catch (Exception) {
                // If OpenRead threw, stream is null and Close throws; that exception is swallowed
                // here.
                try {stream.Close();} catch (Exception) {}
                // Any file GDI+ cannot decode is retried as TGA.
                return LoadTGA(Filename);
            }
        }
    }
}
