using System;
using System.Drawing;
using System.IO;
using System.Drawing.Imaging;

namespace Evvono.Drawing {

    public partial class BitmapImporter {
        /// <summary>
        /// Passes fixed arguments to LoadInternal.
        /// </summary>
        public static Bitmap LoadTGA(string Filename) {
            return LoadInternal(Filename, 17, true);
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
