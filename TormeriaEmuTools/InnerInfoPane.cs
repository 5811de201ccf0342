/*
 * Draws one string at its top-left corner and sizes itself to fit that text each time it paints.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Tormeria.EmuTools
{
	public class InnerInfoPane : System.Windows.Forms.UserControl
	{
		private System.ComponentModel.Container components = null;
		private string drawText = string.Empty;

		public InnerInfoPane()
		{
			InitializeComponent();
			this.Paint += new PaintEventHandler(InnerInfoPane_Paint);
		}
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		#region Component Designer generated code

		private void InitializeComponent()
		{
            //
            // InnerInfoPane
            //
            this.Name = "InnerInfoPane";
            this.Size = new System.Drawing.Size(104, 152);
        }

		#endregion

		public string DrawText
		{
			set
			{
				drawText = value;
				// Paints at once with a temporary Graphics, then Invalidate queues a normal
				// repaint.
				DrawDisplayText();
				this.Invalidate();
			}
		}


		private void InnerInfoPane_Paint(object sender, PaintEventArgs e)
		{
			DrawDisplayText(e.Graphics);
		}

		private void DrawDisplayText()
		{
			Graphics graphics = this.CreateGraphics();

			// OnPaint raises Paint, which reaches InnerInfoPane_Paint and the Graphics overload
			// below.
			this.OnPaint(new System.Windows.Forms.PaintEventArgs(graphics, this.ClientRectangle));

			graphics.Dispose();
		}

		private void DrawDisplayText(Graphics g)
		{
			SizeF textSize = g.MeasureString(drawText, this.Font);

			// The control's size follows the measured text, so an auto-scrolling parent can scroll
			// long text.
			this.Size = textSize.ToSize();

			g.DrawString(drawText, this.Font, SystemBrushes.ControlText, 0, 0);
		}
	}
}
