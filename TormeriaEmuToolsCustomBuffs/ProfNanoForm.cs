/*
 * Lays the dialog out in code at a fixed size: the tree, a detail group that starts disabled, and
 * Apply and Close buttons, all exposed as public fields. Close is also the CancelButton and
 * returns DialogResult.OK, so pressing Escape closes the dialog with OK.
 */
using System.Windows.Forms;

namespace Tormeria.EmuTools.CustomBuffs
{
	/// <summary>
	/// The nano picker: professions and their nanos in a tree, and the chosen nano's info, NCU,
	/// effects and requirements. NanoController fills and drives it.
	/// </summary>
	public class ProfNanoForm : System.Windows.Forms.Form
	{
		public System.Windows.Forms.TreeView treeView1;
		public System.Windows.Forms.GroupBox grpNano;
		public System.Windows.Forms.Label lblInfo;
		public System.Windows.Forms.CheckBox chkNCU;
		private System.Windows.Forms.Label label1;
		public System.Windows.Forms.Label lblNCU;
		public Tormeria.EmuTools.Skills.Tools.EffectsSummary effectsSummary1;
		public Tormeria.EmuTools.Skills.Tools.RequirementsSummary requirementsSummary1;
		public System.Windows.Forms.Button btnApply;
		private System.Windows.Forms.Button btnClose;

		public ProfNanoForm()
		{
			InitializeComponent();
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.treeView1 = new System.Windows.Forms.TreeView();
			this.grpNano = new System.Windows.Forms.GroupBox();
			this.lblInfo = new System.Windows.Forms.Label();
			this.chkNCU = new System.Windows.Forms.CheckBox();
			this.label1 = new System.Windows.Forms.Label();
			this.lblNCU = new System.Windows.Forms.Label();
			this.effectsSummary1 = new Tormeria.EmuTools.Skills.Tools.EffectsSummary();
			this.requirementsSummary1 = new Tormeria.EmuTools.Skills.Tools.RequirementsSummary();
			this.btnApply = new System.Windows.Forms.Button();
			this.btnClose = new System.Windows.Forms.Button();
			this.grpNano.SuspendLayout();
			this.SuspendLayout();
			//
			// treeView1
			//
			this.treeView1.Location = new System.Drawing.Point(8, 8);
			this.treeView1.Name = "treeView1";
			this.treeView1.Size = new System.Drawing.Size(200, 376);
			//
			// lblInfo
			//
			this.lblInfo.Location = new System.Drawing.Point(8, 18);
			this.lblInfo.Name = "lblInfo";
			this.lblInfo.Size = new System.Drawing.Size(344, 16);
			//
			// chkNCU
			//
			this.chkNCU.Location = new System.Drawing.Point(8, 38);
			this.chkNCU.Name = "chkNCU";
			this.chkNCU.Size = new System.Drawing.Size(160, 20);
			this.chkNCU.Text = "Cast by self";
			//
			// label1
			//
			this.label1.Location = new System.Drawing.Point(224, 40);
			this.label1.Size = new System.Drawing.Size(32, 16);
			this.label1.Text = "NCU";
			//
			// lblNCU
			//
			this.lblNCU.Location = new System.Drawing.Point(264, 40);
			this.lblNCU.Name = "lblNCU";
			this.lblNCU.Size = new System.Drawing.Size(88, 16);
			//
			// effectsSummary1
			//
			this.effectsSummary1.AutoScroll = true;
			this.effectsSummary1.Location = new System.Drawing.Point(8, 64);
			this.effectsSummary1.Name = "effectsSummary1";
			this.effectsSummary1.Size = new System.Drawing.Size(344, 160);
			//
			// requirementsSummary1
			//
			this.requirementsSummary1.Location = new System.Drawing.Point(8, 232);
			this.requirementsSummary1.Name = "requirementsSummary1";
			this.requirementsSummary1.Size = new System.Drawing.Size(344, 100);
			//
			// grpNano
			//
			this.grpNano.Controls.Add(this.lblInfo);
			this.grpNano.Controls.Add(this.chkNCU);
			this.grpNano.Controls.Add(this.label1);
			this.grpNano.Controls.Add(this.lblNCU);
			this.grpNano.Controls.Add(this.effectsSummary1);
			this.grpNano.Controls.Add(this.requirementsSummary1);
			this.grpNano.Enabled = false;
			this.grpNano.Location = new System.Drawing.Point(216, 8);
			this.grpNano.Name = "grpNano";
			this.grpNano.Size = new System.Drawing.Size(360, 344);
			//
			// btnApply
			//
			this.btnApply.Location = new System.Drawing.Point(416, 360);
			this.btnApply.Name = "btnApply";
			this.btnApply.Size = new System.Drawing.Size(75, 23);
			this.btnApply.Text = "Apply";
			//
			// btnClose
			//
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnClose.Location = new System.Drawing.Point(500, 360);
			this.btnClose.Name = "btnClose";
			this.btnClose.Size = new System.Drawing.Size(75, 23);
			this.btnClose.Text = "Close";
			//
			// ProfNanoForm
			//
			this.CancelButton = this.btnClose;
			this.ClientSize = new System.Drawing.Size(584, 392);
			this.Controls.Add(this.treeView1);
			this.Controls.Add(this.grpNano);
			this.Controls.Add(this.btnApply);
			this.Controls.Add(this.btnClose);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ProfNanoForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Nanos";
			this.grpNano.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion
	}
}
