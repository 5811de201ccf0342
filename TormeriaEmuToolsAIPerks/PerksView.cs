/*
 * Lays out the AI Perks page as a user control with two tabs docked at the bottom. The Setup tab
 * stacks the profession, breed, level and AI level pickers, a points label and the perk list on
 * the left, perk options in the middle and an effects summary on the right. The Summary tab holds
 * a second effects summary that fills the tab.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Tormeria.EmuTools.AIPerks
{
	/// <summary>
	/// The AI Perks page: profession, breed, level, AI level and perk list with the levels of the
	/// chosen perk on the setup tab, and the effects of all taken perks on the summary tab.
	/// </summary>
	internal class PerksView : System.Windows.Forms.UserControl
	{
		public System.Windows.Forms.TabControl tabSetup;
		private System.Windows.Forms.TabPage tabPage1;
		private System.Windows.Forms.TabPage tabPage2;
		public System.Windows.Forms.ComboBox cbProfession;
		public System.Windows.Forms.ComboBox cbBreed;
		public Tormeria.EmuTools.ItemSelectEx selLevel;
		public Tormeria.EmuTools.ItemSelectEx selAILevel;
		public System.Windows.Forms.Label lblPoints;
		public System.Windows.Forms.ListBox lstPerks;
		/// <summary>
		/// Holds ten option boxes, built hidden in InitializeComponent and stacked 26 pixels apart
		/// from y 8 at x 192, so the fourth box (index 3) sits at y 86; callers show only as many
		/// as they need.
		/// </summary>
		public CustomCheckbox[] PerkOptions = new CustomCheckbox[10];
		public System.Windows.Forms.ToolTip tip;
		public Tormeria.EmuTools.Skills.Tools.EffectsSummary effectsSummary1;
		public Tormeria.EmuTools.Skills.Tools.EffectsSummary effectsSummary2;
		private System.ComponentModel.IContainer components;

		public PerksView()
		{
			InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
				components.Dispose();
			base.Dispose(disposing);
		}

		#region Component Designer generated code
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.tabSetup = new System.Windows.Forms.TabControl();
			this.tabPage1 = new System.Windows.Forms.TabPage();
			this.tabPage2 = new System.Windows.Forms.TabPage();
			this.cbProfession = new System.Windows.Forms.ComboBox();
			this.cbBreed = new System.Windows.Forms.ComboBox();
			this.selLevel = new Tormeria.EmuTools.ItemSelectEx();
			this.selAILevel = new Tormeria.EmuTools.ItemSelectEx();
			this.lblPoints = new System.Windows.Forms.Label();
			this.lstPerks = new System.Windows.Forms.ListBox();
			this.tip = new System.Windows.Forms.ToolTip(this.components);
			this.effectsSummary1 = new Tormeria.EmuTools.Skills.Tools.EffectsSummary();
			this.effectsSummary2 = new Tormeria.EmuTools.Skills.Tools.EffectsSummary();
			this.tabSetup.SuspendLayout();
			this.tabPage1.SuspendLayout();
			this.tabPage2.SuspendLayout();
			this.SuspendLayout();
			//
			// cbProfession
			//
			this.cbProfession.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbProfession.Location = new System.Drawing.Point(8, 8);
			this.cbProfession.Name = "cbProfession";
			this.cbProfession.Size = new System.Drawing.Size(176, 21);
			//
			// cbBreed
			//
			this.cbBreed.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbBreed.Location = new System.Drawing.Point(8, 34);
			this.cbBreed.Name = "cbBreed";
			this.cbBreed.Size = new System.Drawing.Size(176, 21);
			//
			// selLevel
			//
			this.selLevel.LabelWidth = 48;
			this.selLevel.Location = new System.Drawing.Point(8, 60);
			this.selLevel.Name = "selLevel";
			this.selLevel.Size = new System.Drawing.Size(176, 24);
			//
			// selAILevel
			//
			this.selAILevel.LabelWidth = 48;
			this.selAILevel.Location = new System.Drawing.Point(8, 86);
			this.selAILevel.Name = "selAILevel";
			this.selAILevel.Size = new System.Drawing.Size(176, 24);
			//
			// lblPoints
			//
			this.lblPoints.Location = new System.Drawing.Point(8, 114);
			this.lblPoints.Name = "lblPoints";
			this.lblPoints.Size = new System.Drawing.Size(176, 16);
			//
			// lstPerks
			//
			this.lstPerks.Location = new System.Drawing.Point(8, 134);
			this.lstPerks.Name = "lstPerks";
			this.lstPerks.Size = new System.Drawing.Size(176, 238);
			//
			// PerkOptions
			//
			for (int i = 0; i < this.PerkOptions.Length; i++)
			{
				this.PerkOptions[i] = new CustomCheckbox();
				this.PerkOptions[i].Location = new System.Drawing.Point(192, 8 + i * 26);
				this.PerkOptions[i].Name = "PerkOption" + (i + 1);
				this.PerkOptions[i].Visible = false;
				this.tabPage1.Controls.Add(this.PerkOptions[i]);
			}
			//
			// effectsSummary1
			//
			this.effectsSummary1.AutoScroll = true;
			this.effectsSummary1.Location = new System.Drawing.Point(464, 8);
			this.effectsSummary1.Name = "effectsSummary1";
			this.effectsSummary1.Size = new System.Drawing.Size(272, 364);
			//
			// tabPage1
			//
			this.tabPage1.Controls.Add(this.cbProfession);
			this.tabPage1.Controls.Add(this.cbBreed);
			this.tabPage1.Controls.Add(this.selLevel);
			this.tabPage1.Controls.Add(this.selAILevel);
			this.tabPage1.Controls.Add(this.lblPoints);
			this.tabPage1.Controls.Add(this.lstPerks);
			this.tabPage1.Controls.Add(this.effectsSummary1);
			this.tabPage1.Name = "tabPage1";
			this.tabPage1.Text = "Setup";
			//
			// effectsSummary2
			//
			this.effectsSummary2.AutoScroll = true;
			this.effectsSummary2.Dock = System.Windows.Forms.DockStyle.Fill;
			this.effectsSummary2.Name = "effectsSummary2";
			//
			// tabPage2
			//
			this.tabPage2.Controls.Add(this.effectsSummary2);
			this.tabPage2.Name = "tabPage2";
			this.tabPage2.Text = "Summary";
			//
			// tabSetup
			//
			this.tabSetup.Alignment = System.Windows.Forms.TabAlignment.Bottom;
			this.tabSetup.Controls.Add(this.tabPage1);
			this.tabSetup.Controls.Add(this.tabPage2);
			this.tabSetup.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tabSetup.Name = "tabSetup";
			//
			// PerksView
			//
			this.Controls.Add(this.tabSetup);
			this.Name = "PerksView";
			this.Size = new System.Drawing.Size(752, 424);
			this.tabPage1.ResumeLayout(false);
			this.tabPage2.ResumeLayout(false);
			this.tabSetup.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion
	}
}
