/*
 * A small fixed-size, centred window with no control box that shows a bold title and a status
 * line, which SetDisplay rewrites during startup.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Tormeria.EmuTools
{
	/// <summary>
	/// Splash window shown while the pages load; SetDisplay shows what is loading.
	/// </summary>
	public class StartupForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label lblTitle;
		private System.Windows.Forms.Label lblStatus;

		public StartupForm()
		{
			InitializeComponent();
		}

		#region Windows Form Designer generated code

		private void InitializeComponent()
		{
			this.lblTitle = new System.Windows.Forms.Label();
			this.lblStatus = new System.Windows.Forms.Label();
			this.SuspendLayout();
			//
			// lblTitle
			//
			this.lblTitle.Font = new System.Drawing.Font(this.Font.FontFamily, 14F, System.Drawing.FontStyle.Bold);
			this.lblTitle.Location = new System.Drawing.Point(8, 16);
			this.lblTitle.Name = "lblTitle";
			this.lblTitle.Size = new System.Drawing.Size(304, 32);
			this.lblTitle.Text = "Tormeria EmuTools";
			this.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			//
			// lblStatus
			//
			this.lblStatus.Location = new System.Drawing.Point(8, 64);
			this.lblStatus.Name = "lblStatus";
			this.lblStatus.Size = new System.Drawing.Size(304, 24);
			this.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			//
			// StartupForm
			//
			this.ClientSize = new System.Drawing.Size(320, 104);
			this.Controls.Add(this.lblTitle);
			this.Controls.Add(this.lblStatus);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.ControlBox = false;
			this.Name = "StartupForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Starting";
			this.ResumeLayout(false);
		}
		#endregion

		public void SetDisplay(string text)
		{
			lblStatus.Text = text;
			// Refresh repaints the label at once, so the new text shows even while loading keeps
			// the UI thread busy.
			lblStatus.Refresh();
		}
	}
}
