/*
 * Produces small arrow bitmaps: InlineBitmap paints them pixel by pixel, while a private helper
 * wraps an 8-bit indexed pixel buffer as a Bitmap and keys out the colour found at its top-left
 * pixel.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;

namespace Evvono.Drawing
{
    public class InlineBitmaps
    {
        private InlineBitmaps(){ }
        private static unsafe Bitmap BitmapFromArray(byte* arrayData, int width, int height, int stride)
        {
            System.IntPtr imagePtr = new IntPtr(arrayData);
            Bitmap newBitmap =
            new Bitmap(width, height, stride, PixelFormat.Format8bppIndexed, imagePtr);
            Color transparencyColor = newBitmap.GetPixel(0, 0);
            newBitmap.MakeTransparent(transparencyColor);
            return newBitmap;
        }
        public enum Bitmaps : int
        {
            UpArrow = 0,
            DownArrow = 1,
            DropArrow = 2,
            /// <summary>
            /// Shares value 2 with DropArrow, so both names draw the same 5x3 glyph.
            /// </summary>
            DropDownArrow = DropArrow,
        }

        /// <summary>
        /// Draws the arrow asked for as a black triangle on a transparent 32bpp bitmap: the up and
        /// down arrows 7x7 pixels, the drop-down arrow 5x3.
        /// </summary>
        public static Bitmap InlineBitmap(Bitmaps which)
        {
            int width = which == Bitmaps.DropArrow ? 5 : 7;
            // Row i covers x from i to width-1-i, so width 7 gives rows of 7, 5, 3 and 1 pixels,
            // and width 5 gives 5, 3 and 1.
            int rows = (width + 1) / 2;
            Bitmap result = new Bitmap(width, which == Bitmaps.DropArrow ? rows : width, PixelFormat.Format32bppArgb);
            // Centres vertically: a 7x7 bitmap with 4 rows gives top (7-4)/2 = 1, so the rows fill
            // y 1 to 4.
            int top = (result.Height - rows) / 2;
            for (int i = 0; i < rows; i++)
                for (int x = i; x < width - i; x++)
                    result.SetPixel(x, top + (which == Bitmaps.UpArrow ? rows - 1 - i : i), Color.Black);
            return result;
        }
    }
}
