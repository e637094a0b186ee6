/*
 * Checks PatchCodeLabel's geometry: its preferred size, the bar positions it draws into a bitmap,
 * and the offset it keeps when printed at a position given in hundredths of an inch. Each expected
 * pixel value comes from converting hundredths of an inch with the surface's DPI.
 */
using System.Drawing;
using System.Drawing.Printing;
using System.Linq;
using System.Windows.Forms;
using Galtarix.SeparatorSheet.Forms;
using Xunit;

namespace Galtarix.Tests.SeparatorSheet
{
    public class PatchCodeLabelTests
    {
        [Fact]
        public void PreferredSizeStacksFatAndThinBars()
        {
            using (PatchCodeLabel label = new PatchCodeLabel { PatchCode = PatchCode.PatchT, Orientation = Orientation.Vertical })
            using (Graphics graphics = label.CreateGraphics())
            {
                // Patch T = thin, fat, thin, fat from bit 0: (8+8) + (16+8) + (8+8) + 16 hundredths.
                Size size = label.GetPreferredSize(Size.Empty);
                float dpi = graphics.DpiX;
                Assert.Equal(100, size.Height);
                // Every width is truncated to whole pixels separately before summing. At 96 dpi
                // this is 15 + 15 + 23 + 15 = 68 px.
                Assert.Equal((int)(16 * dpi / 100) * 2 + (int)(24 * dpi / 100) + (int)(16 * dpi / 100), size.Width);
            }
        }

        [Fact]
        public void TheBarsAreDrawnApartInHundredthsOfAnInch()
        {
            using (PatchCodeLabel label = new PatchCodeLabel { PatchCode = PatchCode.Patch1, Orientation = Orientation.Vertical, Size = new Size(100, 100), ForeColor = Color.Black })
            using (Bitmap bitmap = new Bitmap(100, 100))
            {
                // Patch I from the left at 96 dpi: fat bar 0-15 px, gap to 23, fat bar to 38, gap to 46.
                label.DrawToBitmap(bitmap, new Rectangle(0, 0, 100, 100));
                // The red channel tells black bars (0) from gaps (255). The samples fall at x 8
                // and 30 inside the two fat bars, and at x 19 and 42 in the gaps after them.
                Assert.Equal(new[] { 0, 255, 0, 255 }, new[] { 8, 19, 30, 42 }.Select(x => (int)bitmap.GetPixel(x, 50).R));
            }
        }

        [Fact]
        public void APrintedLabelStandsWhereItsCallerPutsIt()
        {
            using (PatchCodeLabel label = new PatchCodeLabel { PatchCode = PatchCode.Patch1, Orientation = Orientation.Vertical, Size = new Size(100, 100), ForeColor = Color.Black })
            using (Bitmap bitmap = new Bitmap(200, 100))
            using (Graphics graphics = Graphics.FromImage(bitmap))
            {
                // 50 hundredths of an inch to the right, at the top: the bars of Patch I 48 px on.
                graphics.Clear(Color.White);
                // The page bounds are empty and the page settings are null, so the placement can
                // come only from the 50, 0 arguments. At the bitmap's 96 dpi, 50 hundredths is 48
                // px.
                label.Print(new PrintPageEventArgs(graphics, Rectangle.Empty, Rectangle.Empty, null), 50, 0);
                // x 8 lies left of the label and stays white. x 56, 67, 78 and 90 are the previous
                // test's 8, 19, 30 and 42 shifted by 48 px.
                Assert.Equal(new[] { 255, 0, 255, 0, 255 }, new[] { 8, 56, 67, 78, 90 }.Select(x => (int)bitmap.GetPixel(x, 20).R));
            }
        }
    }
}
