/*
 * Hosts an InnerInfoPane in an auto-scrolling pane and passes DrawText through to it, so scroll
 * bars appear when the inner pane's text outgrows this pane.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Tormeria.EmuTools
{
	public class InfoPane : System.Windows.Forms.UserControl
	{
		private System.ComponentModel.Container components = null;
        private InnerInfoPane innerInfoPane1;

		public InfoPane()
		{
			InitializeComponent();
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
            this.innerInfoPane1 = new InnerInfoPane();
            this.SuspendLayout();
            //
            // innerInfoPane1
            //
            this.innerInfoPane1.Location = new System.Drawing.Point(0, 0);
            this.innerInfoPane1.Name = "innerInfoPane1";
            this.innerInfoPane1.Size = new System.Drawing.Size(56, 24);
            this.innerInfoPane1.TabIndex = 0;
            //
            // InfoPane
            //
            this.AutoScroll = true;
            this.BackColor = System.Drawing.SystemColors.InactiveCaptionText;
            this.Controls.Add(this.innerInfoPane1);
            this.Name = "InfoPane";
            this.Size = new System.Drawing.Size(80, 64);
            this.ResumeLayout(false);

		}
		#endregion
        public string DrawText { set { innerInfoPane1.DrawText = value; } }
	}
}
