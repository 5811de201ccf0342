/*
 * Shows RK, SL and Tier preset lists, each with its own Apply button, plus a profession list used
 * with Tier. The lists show Name and return Value; the form wires none of its buttons except
 * Close, which is the cancel button, so Escape also closes it.
 */
using System.Windows.Forms;

namespace Tormeria.EmuTools.Armor
{
	/// <summary>
	/// Chooses an RK, SL or Tier armor preset; the Armor page fills the lists and handles the
	/// Apply buttons.
	/// </summary>
	public class FormPreset : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label4;
		public System.Windows.Forms.ComboBox cbRK;
		public System.Windows.Forms.ComboBox cbSL;
		public System.Windows.Forms.ComboBox cbTier;
		public System.Windows.Forms.ComboBox cbProfession;
		public System.Windows.Forms.Button btnApplyRK;
		public System.Windows.Forms.Button btnApplySL;
		public System.Windows.Forms.Button btnApplyTier;
		private System.Windows.Forms.Button btnClose;

		public FormPreset()
		{
			InitializeComponent();
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this.cbRK = new System.Windows.Forms.ComboBox();
			this.cbSL = new System.Windows.Forms.ComboBox();
			this.cbTier = new System.Windows.Forms.ComboBox();
			this.cbProfession = new System.Windows.Forms.ComboBox();
			this.btnApplyRK = new System.Windows.Forms.Button();
			this.btnApplySL = new System.Windows.Forms.Button();
			this.btnApplyTier = new System.Windows.Forms.Button();
			this.btnClose = new System.Windows.Forms.Button();
			this.SuspendLayout();
			//
			// label1
			//
			this.label1.Location = new System.Drawing.Point(8, 11);
			this.label1.Size = new System.Drawing.Size(64, 16);
			this.label1.Text = "RK";
			//
			// cbRK
			//
			this.cbRK.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbRK.Location = new System.Drawing.Point(80, 8);
			this.cbRK.Name = "cbRK";
			this.cbRK.Size = new System.Drawing.Size(200, 21);
			this.cbRK.DisplayMember = "Name";
			this.cbRK.ValueMember = "Value";
			//
			// btnApplyRK
			//
			this.btnApplyRK.Location = new System.Drawing.Point(288, 7);
			this.btnApplyRK.Name = "btnApplyRK";
			this.btnApplyRK.Size = new System.Drawing.Size(64, 23);
			this.btnApplyRK.Text = "Apply";
			//
			// label2
			//
			this.label2.Location = new System.Drawing.Point(8, 41);
			this.label2.Size = new System.Drawing.Size(64, 16);
			this.label2.Text = "SL";
			//
			// cbSL
			//
			this.cbSL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbSL.Location = new System.Drawing.Point(80, 38);
			this.cbSL.Name = "cbSL";
			this.cbSL.Size = new System.Drawing.Size(200, 21);
			this.cbSL.DisplayMember = "Name";
			this.cbSL.ValueMember = "Value";
			//
			// btnApplySL
			//
			this.btnApplySL.Location = new System.Drawing.Point(288, 37);
			this.btnApplySL.Name = "btnApplySL";
			this.btnApplySL.Size = new System.Drawing.Size(64, 23);
			this.btnApplySL.Text = "Apply";
			//
			// label3
			//
			this.label3.Location = new System.Drawing.Point(8, 71);
			this.label3.Size = new System.Drawing.Size(64, 16);
			this.label3.Text = "Tier";
			//
			// cbTier
			//
			this.cbTier.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbTier.Location = new System.Drawing.Point(80, 68);
			this.cbTier.Name = "cbTier";
			this.cbTier.Size = new System.Drawing.Size(200, 21);
			this.cbTier.DisplayMember = "Name";
			this.cbTier.ValueMember = "Value";
			//
			// label4
			//
			this.label4.Location = new System.Drawing.Point(8, 101);
			this.label4.Size = new System.Drawing.Size(64, 16);
			this.label4.Text = "Profession";
			//
			// cbProfession
			//
			this.cbProfession.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbProfession.Location = new System.Drawing.Point(80, 98);
			this.cbProfession.Name = "cbProfession";
			this.cbProfession.Size = new System.Drawing.Size(200, 21);
			//
			// btnApplyTier
			//
			this.btnApplyTier.Location = new System.Drawing.Point(288, 97);
			this.btnApplyTier.Name = "btnApplyTier";
			this.btnApplyTier.Size = new System.Drawing.Size(64, 23);
			this.btnApplyTier.Text = "Apply";
			//
			// btnClose
			//
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Location = new System.Drawing.Point(288, 132);
			this.btnClose.Name = "btnClose";
			this.btnClose.Size = new System.Drawing.Size(64, 23);
			this.btnClose.Text = "Close";
			//
			// FormPreset
			//
			this.CancelButton = this.btnClose;
			this.ClientSize = new System.Drawing.Size(360, 164);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
				this.label1, this.cbRK, this.btnApplyRK, this.label2, this.cbSL, this.btnApplySL,
				this.label3, this.cbTier, this.label4, this.cbProfession, this.btnApplyTier, this.btnClose});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FormPreset";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Select Preset";
			this.ResumeLayout(false);
		}
		#endregion
	}
}
