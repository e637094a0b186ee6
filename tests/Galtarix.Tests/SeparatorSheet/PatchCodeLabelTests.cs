using System.Drawing;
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
                Assert.Equal((int)(16 * dpi / 100) * 2 + (int)(24 * dpi / 100) + (int)(16 * dpi / 100), size.Width);
            }
        }
    }
}
