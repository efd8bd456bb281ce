/*
 * Draws a tab strip entirely by its own code: each tab is a fixed 65 by 75 cell with its caption
 * near the bottom and, when an image list is set, an icon near the top. Only the selected tab gets
 * the background image, which the constructor loads once from an embedded resource. OnPaint walks
 * the tabs in order, painting the background, then a two-pass caption, then the icon, so each
 * later item draws over the earlier ones.
 */
using System.Windows.Forms;
using System.Drawing;

namespace SelsaVio
{
    public class PushTabControl : System.Windows.Forms.TabControl
    {
        private Image backImage;
        private System.ComponentModel.IContainer components = null;

        public PushTabControl()
            : base()
        {
            // UserPaint hands all drawing to OnPaint. Double buffering with AllPaintingInWmPaint
            // avoids flicker, and ResizeRedraw repaints on resize; UpdateStyles applies the new
            // styles at once.
            this.SetStyle(ControlStyles.UserPaint
            | ControlStyles.ResizeRedraw
            | ControlStyles.SupportsTransparentBackColor
            | ControlStyles.AllPaintingInWmPaint
            | ControlStyles.OptimizedDoubleBuffer, true);
            this.UpdateStyles();
            this.SizeMode = TabSizeMode.Fixed;
            this.ItemSize = new Size(65, 75);
            // Loads an image resource embedded in this type's assembly, looked up by this type's
            // namespace plus the file name.
            this.backImage = new Bitmap(this.GetType(), "bg_tabcontrol.png");
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            for (int i = 0; i < this.TabCount; i++)
            {
                Rectangle tabRect = this.GetTabRect(i);
                PointF pf = new PointF();
                System.Drawing.SizeF sf = TextRenderer.MeasureText(this.TabPages[i].Text, this.Font);

                if (this.SelectedIndex == i)
                {
                    if (backImage != null)
                    {
                        e.Graphics.DrawImage(backImage, GetTabRect(i));
                    }
                }

                // Centers the caption: a 65-wide tab at X 0 with 40-wide text gives X 12.5. Y
                // places the text's bottom Padding.Y above the tab's bottom.
                pf.X = tabRect.X + (tabRect.Width - sf.Width) / 2;
                pf.Y = tabRect.Bottom - sf.Height - this.Padding.Y;

                // The caption is drawn in the light color first and then in the dark color one
                // pixel higher, leaving a light edge under the text.
                e.Graphics.DrawString(this.TabPages[i].Text, this.Font, SystemBrushes.ControlLightLight, pf.X, pf.Y);
                pf.Y -= 1;
                e.Graphics.DrawString(this.TabPages[i].Text, this.Font, SystemBrushes.ControlText, pf.X, pf.Y);

                if (ImageList != null)
                {
                    int imgIndex = TabPages[i].ImageIndex;
                    string imgKey = TabPages[i].ImageKey;
                    // A 1x1 placeholder is drawn when the tab has no image; a key, when set, wins
                    // over the index. The image list hands out copies, so each is disposed.
                    Image img = new Bitmap(1, 1);
                    if (imgIndex > -1)
                    {
                        img.Dispose();
                        img = ImageList.Images[imgIndex];
                    }
                    if (!string.IsNullOrEmpty(imgKey))
                    {
                        img.Dispose();
                        img = ImageList.Images[imgKey];
                    }
                    // The icon is centered horizontally and placed 10 pixels below the top
                    // padding.
                    e.Graphics.DrawImage(img, tabRect.X + (tabRect.Width - img.Width) / 2, tabRect.Top + this.Padding.Y + 10);
                    img.Dispose();

                }

            }
        }

        /// <summary>
        /// Disposes the components container, if one was created, before the base control's own
        /// disposal.
        /// </summary>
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
            components = new System.ComponentModel.Container();
        }
    }
}
