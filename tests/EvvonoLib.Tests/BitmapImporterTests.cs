/*
 * Writes a 2x2 uncompressed 24-bit TGA to the temp folder and checks that BitmapImporter.LoadImage
 * returns it as 32-bit ARGB with each pixel in the right place.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using Evvono.Drawing;
using Xunit;

public class BitmapImporterTests
{
    [Fact]
    public void LoadImageReadsATgaFileAs32bppWithItsPixels()
    {
        // A 2x2 uncompressed 24-bit TGA (BGR bytes, bottom row first): red, green over blue, white.
        string file = Path.Combine(Path.GetTempPath(), "importer-test.tga");
        // These are the 18 TGA header bytes: image type 2 (uncompressed true-colour), width 2 and
        // height 2 as little-endian shorts at offsets 12 and 14, 24 bits per pixel, and descriptor
        // 0, which means the rows are stored bottom-up.
        byte[] header = { 0, 0, 2, 0, 0, 0, 0, 0, 0, 0, 0, 0, 2, 0, 2, 0, 24, 0 };
        // The first triple (255,0,0) is blue in BGR order and goes to (0,1), the bottom-left
        // pixel, because the bottom row is stored first.
        byte[] pixels = { 255, 0, 0, 255, 255, 255, 0, 0, 255, 0, 255, 0 };
        using (FileStream fs = File.Create(file)) {
            fs.Write(header, 0, header.Length);
            fs.Write(pixels, 0, pixels.Length);
        }

        Bitmap bmp = BitmapImporter.LoadImage(file);

        // The source has 24 bits per pixel, so the loader must widen it to 32 bits and fill in an
        // alpha of 255.
        Assert.Equal(PixelFormat.Format32bppArgb, bmp.PixelFormat);
        // The colours are compared with ToArgb because Color.Equals also compares names, and
        // Color.White would not equal a colour built with FromArgb.
        Assert.Equal(Color.FromArgb(255, 255, 0, 0).ToArgb(), bmp.GetPixel(0, 0).ToArgb());
        Assert.Equal(Color.FromArgb(255, 0, 255, 0).ToArgb(), bmp.GetPixel(1, 0).ToArgb());
        Assert.Equal(Color.FromArgb(255, 0, 0, 255).ToArgb(), bmp.GetPixel(0, 1).ToArgb());
        Assert.Equal(Color.White.ToArgb(), bmp.GetPixel(1, 1).ToArgb());
    }
}
