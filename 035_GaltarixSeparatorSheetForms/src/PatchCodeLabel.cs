using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Design;
using System.Drawing.Printing;

namespace Galtarix.SeparatorSheet.Forms
{
    /// <summary>
    /// Implements a <see cref="System.Windows.Forms.Control"/> that renders 'Patch Code' bar codes.
    /// </summary>
    public class PatchCodeLabel : UserControl
    {

        private Orientation orientation;
        private PatchCode patchCode;
        private float fatBarWidth = 16;
        private float thinBarWidth = 8;
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Initializes a new instance of the <see cref="PatchCodeLabel"/> class.
        /// </summary>
        public PatchCodeLabel()
        {
            InitializeComponent();
        }


        /// <summary>Gets or sets the label orientation.</summary>
        /// <value>The label orientation.</value>
        public Orientation Orientation
        {
            get { return orientation; }
            set
            {
                // The parent's layout is re-run so that auto-sizing containers query
                // GetPreferredSize again.
                orientation = value;
                this.Invalidate();
                if (this.Parent != null) this.Parent.PerformLayout(this, "Orientation");
            }
        }


        /// <summary>
        /// Gets or sets the Patch Code.
        /// </summary>
        /// <value>The Patch Code.</value>
        public PatchCode PatchCode
        {
            get { return patchCode; }
            set
            {
                patchCode = value;
                this.Invalidate();
                if (this.Parent != null) this.Parent.PerformLayout(this, "PatchCode");
            }
        }


        /// <summary>
        /// Gets or sets the thick bar width in hundredths of an inch. 
        /// Default width is 16 hundredths of an inch, 0.16" = 4mm.
        /// </summary>
        /// <value>The width of the thick vertical bars in hundredths of an inch.</value>
        public float FatBarWidth
        {
            get { return fatBarWidth; }
            set
            {
                fatBarWidth = value;
                this.Invalidate();
                if (this.Parent != null) this.Parent.PerformLayout(this, "FatBarWidth");
            }
        }


        /// <summary>
        /// Gets or sets the thin bar width. Default width is 8 hundredths of an inch, 0.08" = 2mm.
        /// </summary>
        /// <value>The width of the thin bars.</value>
        public float ThinBarWidth
        {
            get { return thinBarWidth; }
            set
            {
                thinBarWidth = value;
                this.Invalidate();
                if (this.Parent != null) this.Parent.PerformLayout(this, "ThinBarWidth");
            }
        }


        /// <summary>
        /// Retrieves the size of a rectangular area into which a control can be fitted.
        /// </summary>
        /// <param name="proposedSize">The custom-sized area for a control.</param>
        /// <returns>
        /// An ordered pair of type <see cref="T:System.Drawing.Size"/> representing the width and height of a rectangle.
        /// </returns>
        public override Size GetPreferredSize(Size proposedSize)
        {
            // A Graphics object is created here only to read the screen DPI, which converts
            // hundredths of an inch to pixels. It is disposed in the finally block.
            Graphics graphics = this.CreateGraphics();
            Size preferredSize = Padding.Size;
            try
            {
                // The bar length is a fixed 100 that is not scaled by DPI. Only the stacked bar
                // thicknesses are converted.
                if (Orientation.Horizontal == orientation)
                {
                    preferredSize.Width += 100;  // 1.0"
                }
                else
                {
                    preferredSize.Height += 100; // 1.0"
                }

                // Bit i of the code picks bar i, starting from the least significant bit: a set
                // bit gives a fat bar, a clear bit a thin one. Only the low four bits are read, so
                // None gives four thin bars. Bars are separated by a thin-width gap, with no gap
                // after the fourth. Example: Patch1 at 96 dpi gives bars of 16+8, 16+8, 8+8 and 8
                // hundredths, truncated to 23+23+15+7 = 68 pixels.
                int patch = (int)patchCode;
                for (int i = 0; i < 4; i++)
                {
                    float width = ((1 == (patch & 1)) ? fatBarWidth : thinBarWidth);

                    if (Orientation.Horizontal == orientation)
                    {
                        preferredSize.Height += (int)((width + ((i < 3) ? thinBarWidth : 0)) * graphics.DpiY / 100);
                    }
                    else
                    {
                        preferredSize.Width += (int)((width + ((i < 3) ? thinBarWidth : 0)) * graphics.DpiX / 100);
                    }

                    patch >>= 1;
                }
            }
            finally
            {
                graphics.Dispose();
            }

            return preferredSize;
        }


        protected override void OnResize(System.EventArgs e)
        {
            // The bar length follows the control size, so a resize needs a repaint.
            Invalidate();
        }

        protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
        {
            base.OnPaint(e);
            Draw(e.Graphics);
        }


        public void Print(PrintPageEventArgs e, float x, float y)
        {
            // The graphics state is restored so the offset does not stay on the caller's page
            // Graphics.
            System.Drawing.Drawing2D.GraphicsState gs = e.Graphics.Save();
            try
            {
                if (Orientation.Vertical == Orientation)
                {
                    // Draw does not rotate a vertical label, so x and y are not swapped for it.
                    // Because Draw switches to hundredths of an inch, the appended offset is
                    // measured in those units.
                    e.Graphics.TranslateTransform(x, y, System.Drawing.Drawing2D.MatrixOrder.Append);
                }
                else
                {
                    e.Graphics.TranslateTransform(x, y, System.Drawing.Drawing2D.MatrixOrder.Append);
                }

                Draw(e.Graphics);
            }
            finally
            {
                e.Graphics.Restore(gs);
            }
        }

        private void Draw(Graphics graphics)
        {
            // The saved state undoes the unit and scale changes below, so the caller's Graphics is
            // left as it was.
            System.Drawing.Drawing2D.GraphicsState state = graphics.Save();
            try
            {
                graphics.PageUnit = GraphicsUnit.Pixel;
                graphics.ScaleTransform(graphics.DpiX / 100, graphics.DpiY / 100, System.Drawing.Drawing2D.MatrixOrder.Append); // 1/100 of an inch

                using (Brush drawBrush = new SolidBrush(this.ForeColor))
                {
                    int patch = (int)patchCode;
                    float x = this.Padding.Left * 100 / graphics.DpiX;
                    float y = this.Padding.Top * 100 / graphics.DpiY;

                    for (int i = 0; i < 4; i++)
                    {
                        // This uses the same bit order as GetPreferredSize: bit 0 is the top bar
                        // when horizontal and the left bar when vertical.
                        float width = ((1 == (patch & 1)) ? fatBarWidth : thinBarWidth);

                        if (Orientation.Horizontal == orientation)
                        {
                            graphics.FillRectangle(drawBrush, x, y,
                                (this.Width - this.Padding.Horizontal) * 100 / graphics.DpiX, width);
                            // Horizontal orientation stacks full-width bars downward. Vertical
                            // orientation places full-height bars side by side.
                            y += width + thinBarWidth;
                        }
                        else
                        {
                            graphics.FillRectangle(drawBrush, x, y, width,
                                (this.Height - this.Padding.Vertical) * 100 / graphics.DpiY);
                            x += width + thinBarWidth;
                        }
                        patch >>= 1;
                    }
                }
            }
            finally
            {
                graphics.Restore(state);
            }
        }

        private void PatchCodeLabel_PaddingChanged(object sender, EventArgs e)
        {
            // Padding shifts where the bars start, so the control is repainted.
            Invalidate();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // PatchCodeLabel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Window;
            this.Name = "PatchCodeLabel";
            this.PaddingChanged += new System.EventHandler(this.PatchCodeLabel_PaddingChanged);
            this.ResumeLayout(false);

        }


    }
}
