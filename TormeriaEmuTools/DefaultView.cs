/*
 * A user control that lays out a character editor as two bottom-aligned tabs. The "Main" tab holds
 * profession and breed drop-down lists, a level selector, six ability selectors, four stat labels
 * and a skills area with a list, a scrolling panel and a button. The "Total Stats" tab is filled
 * by an effects summary. The control has no logic of its own: its controls are internal or public
 * fields, so outside code fills the lists, reads the selectors and writes the labels. The
 * constructor must run InitializeComponent before any of these fields are used.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Tormeria.EmuTools
{
	/// <summary>
	/// Summary description for DefaultView.
	/// </summary>
	internal class DefaultView : System.Windows.Forms.UserControl
	{
		#region Variables declaration

		internal System.Windows.Forms.ComboBox cbBreeds;
		public System.Windows.Forms.ComboBox cbProfessions;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		public Tormeria.EmuTools.ItemSelectEx selLevel;
		private System.Windows.Forms.GroupBox Abilities;
		public Tormeria.EmuTools.ItemSelectEx selStrength;
		public Tormeria.EmuTools.ItemSelectEx selAgility;
		public Tormeria.EmuTools.ItemSelectEx selStamina;
		public Tormeria.EmuTools.ItemSelectEx selSense;
		public Tormeria.EmuTools.ItemSelectEx selPsychic;
		public Tormeria.EmuTools.ItemSelectEx selIntelligence;
		private System.Windows.Forms.GroupBox groupBox2;
		public System.Windows.Forms.Label lblIP;
		public System.Windows.Forms.Label lblTitleLevel;
		public System.Windows.Forms.Label lblLife;
		public System.Windows.Forms.Label lblNano;
		private System.Windows.Forms.GroupBox groupBox3;
		public System.Windows.Forms.ListBox lstSkillList;
		public System.Windows.Forms.Button btnMySkills;
		/// <summary>
		/// AutoScroll is on, so content placed here beyond its 552x240 area can be scrolled.
		/// </summary>
		public System.Windows.Forms.Panel panSkills;
		public System.Windows.Forms.TabControl tabControl1;
		private System.Windows.Forms.TabPage tabPage1;
		private System.Windows.Forms.TabPage tabPage2;
		/// <summary>
		/// Docked to fill the whole "Total Stats" tab.
		/// </summary>
		public Tormeria.EmuTools.Skills.Tools.EffectsSummary effectsSummary1;

		#endregion

		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public DefaultView()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		
		}
		
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// The container is released only on an explicit Dispose, not during finalization.
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.cbBreeds = new System.Windows.Forms.ComboBox();
			this.cbProfessions = new System.Windows.Forms.ComboBox();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.label2 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.selLevel = new Tormeria.EmuTools.ItemSelectEx();
			this.Abilities = new System.Windows.Forms.GroupBox();
			this.selIntelligence = new Tormeria.EmuTools.ItemSelectEx();
			this.selPsychic = new Tormeria.EmuTools.ItemSelectEx();
			this.selSense = new Tormeria.EmuTools.ItemSelectEx();
			this.selStamina = new Tormeria.EmuTools.ItemSelectEx();
			this.selAgility = new Tormeria.EmuTools.ItemSelectEx();
			this.selStrength = new Tormeria.EmuTools.ItemSelectEx();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.lblNano = new System.Windows.Forms.Label();
			this.lblLife = new System.Windows.Forms.Label();
			this.lblTitleLevel = new System.Windows.Forms.Label();
			this.lblIP = new System.Windows.Forms.Label();
			this.groupBox3 = new System.Windows.Forms.GroupBox();
			this.panSkills = new System.Windows.Forms.Panel();
			this.btnMySkills = new System.Windows.Forms.Button();
			this.lstSkillList = new System.Windows.Forms.ListBox();
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.tabPage2 = new System.Windows.Forms.TabPage();
			this.tabPage1 = new System.Windows.Forms.TabPage();
			this.effectsSummary1 = new Tormeria.EmuTools.Skills.Tools.EffectsSummary();
			this.groupBox1.SuspendLayout();
			this.Abilities.SuspendLayout();
			this.groupBox2.SuspendLayout();
			this.groupBox3.SuspendLayout();
			this.tabControl1.SuspendLayout();
			this.tabPage2.SuspendLayout();
			this.tabPage1.SuspendLayout();
			this.SuspendLayout();
			// 
			// cbBreeds
			// 
			this.cbBreeds.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbBreeds.Location = new System.Drawing.Point(72, 64);
			this.cbBreeds.Name = "cbBreeds";
			this.cbBreeds.Size = new System.Drawing.Size(112, 21);
			this.cbBreeds.TabIndex = 2;
			// 
			// cbProfessions
			// 
			this.cbProfessions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbProfessions.Location = new System.Drawing.Point(72, 40);
			this.cbProfessions.Name = "cbProfessions";
			this.cbProfessions.Size = new System.Drawing.Size(112, 21);
			this.cbProfessions.TabIndex = 3;
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.label2);
			this.groupBox1.Controls.Add(this.cbProfessions);
			this.groupBox1.Controls.Add(this.cbBreeds);
			this.groupBox1.Controls.Add(this.label1);
			this.groupBox1.Controls.Add(this.selLevel);
			this.groupBox1.Location = new System.Drawing.Point(4, 4);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(192, 96);
			this.groupBox1.TabIndex = 4;
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = "Profession";
			// 
			// label2
			// 
			this.label2.AutoSize = true;
			this.label2.Location = new System.Drawing.Point(32, 66);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(34, 16);
			this.label2.TabIndex = 6;
			this.label2.Text = "Breed";
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(8, 42);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(58, 16);
			this.label1.TabIndex = 5;
			this.label1.Text = "Profession";
			// 
			// selLevel
			// 
			this.selLevel.EditWidth = 42;
			this.selLevel.LabelWidth = 50;
			this.selLevel.Location = new System.Drawing.Point(24, 14);
			this.selLevel.MaxVisible = true;
			this.selLevel.MinVisible = true;
			this.selLevel.Name = "selLevel";
			this.selLevel.ShowFocus = false;
			this.selLevel.Size = new System.Drawing.Size(160, 24);
			this.selLevel.TabIndex = 5;
			// 
			// Abilities
			// 
			this.Abilities.Controls.Add(this.selIntelligence);
			this.Abilities.Controls.Add(this.selPsychic);
			this.Abilities.Controls.Add(this.selSense);
			this.Abilities.Controls.Add(this.selStamina);
			this.Abilities.Controls.Add(this.selAgility);
			this.Abilities.Controls.Add(this.selStrength);
			this.Abilities.Location = new System.Drawing.Point(202, 4);
			this.Abilities.Name = "Abilities";
			this.Abilities.Size = new System.Drawing.Size(376, 96);
			this.Abilities.TabIndex = 5;
			this.Abilities.TabStop = false;
			this.Abilities.Text = "Abilities";
			// 
			// selIntelligence
			// 
			this.selIntelligence.EditWidth = 42;
			this.selIntelligence.LabelWidth = 66;
			this.selIntelligence.Location = new System.Drawing.Point(192, 16);
			this.selIntelligence.MaxVisible = true;
			this.selIntelligence.MinVisible = true;
			this.selIntelligence.Name = "selIntelligence";
			this.selIntelligence.ShowFocus = true;
			this.selIntelligence.Size = new System.Drawing.Size(176, 24);
			this.selIntelligence.TabIndex = 11;
			// 
			// selPsychic
			// 
			this.selPsychic.EditWidth = 42;
			this.selPsychic.LabelWidth = 66;
			this.selPsychic.Location = new System.Drawing.Point(192, 64);
			this.selPsychic.MaxVisible = true;
			this.selPsychic.MinVisible = true;
			this.selPsychic.Name = "selPsychic";
			this.selPsychic.ShowFocus = true;
			this.selPsychic.Size = new System.Drawing.Size(176, 24);
			this.selPsychic.TabIndex = 10;
			// 
			// selSense
			// 
			this.selSense.EditWidth = 42;
			this.selSense.LabelWidth = 66;
			this.selSense.Location = new System.Drawing.Point(192, 40);
			this.selSense.MaxVisible = true;
			this.selSense.MinVisible = true;
			this.selSense.Name = "selSense";
			this.selSense.ShowFocus = true;
			this.selSense.Size = new System.Drawing.Size(176, 24);
			this.selSense.TabIndex = 9;
			// 
			// selStamina
			// 
			this.selStamina.EditWidth = 42;
			this.selStamina.LabelWidth = 66;
			this.selStamina.Location = new System.Drawing.Point(8, 64);
			this.selStamina.MaxVisible = true;
			this.selStamina.MinVisible = true;
			this.selStamina.Name = "selStamina";
			this.selStamina.ShowFocus = true;
			this.selStamina.Size = new System.Drawing.Size(176, 24);
			this.selStamina.TabIndex = 8;
			// 
			// selAgility
			// 
			this.selAgility.EditWidth = 42;
			this.selAgility.LabelWidth = 66;
			this.selAgility.Location = new System.Drawing.Point(8, 40);
			this.selAgility.MaxVisible = true;
			this.selAgility.MinVisible = true;
			this.selAgility.Name = "selAgility";
			this.selAgility.ShowFocus = true;
			this.selAgility.Size = new System.Drawing.Size(176, 24);
			this.selAgility.TabIndex = 7;
			// 
			// selStrength
			// 
			this.selStrength.EditWidth = 42;
			this.selStrength.LabelWidth = 66;
			this.selStrength.Location = new System.Drawing.Point(8, 16);
			this.selStrength.MaxVisible = true;
			this.selStrength.MinVisible = true;
			this.selStrength.Name = "selStrength";
			this.selStrength.ShowFocus = true;
			this.selStrength.Size = new System.Drawing.Size(176, 24);
			this.selStrength.TabIndex = 6;
			// 
			// groupBox2
			// 
			this.groupBox2.Controls.Add(this.lblNano);
			this.groupBox2.Controls.Add(this.lblLife);
			this.groupBox2.Controls.Add(this.lblTitleLevel);
			this.groupBox2.Controls.Add(this.lblIP);
			this.groupBox2.Location = new System.Drawing.Point(586, 4);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.Size = new System.Drawing.Size(155, 96);
			this.groupBox2.TabIndex = 6;
			this.groupBox2.TabStop = false;
			this.groupBox2.Text = "Stats";
			// 
			// lblNano
			// 
			this.lblNano.Location = new System.Drawing.Point(8, 70);
			this.lblNano.Name = "lblNano";
			this.lblNano.Size = new System.Drawing.Size(136, 16);
			this.lblNano.TabIndex = 3;
			this.lblNano.Text = "Nano:";
			// 
			// lblLife
			// 
			this.lblLife.Location = new System.Drawing.Point(8, 52);
			this.lblLife.Name = "lblLife";
			this.lblLife.Size = new System.Drawing.Size(136, 16);
			this.lblLife.TabIndex = 2;
			this.lblLife.Text = "Life:";
			// 
			// lblTitleLevel
			// 
			this.lblTitleLevel.Location = new System.Drawing.Point(8, 34);
			this.lblTitleLevel.Name = "lblTitleLevel";
			this.lblTitleLevel.Size = new System.Drawing.Size(136, 16);
			this.lblTitleLevel.TabIndex = 1;
			this.lblTitleLevel.Text = "Title lvl:";
			// 
			// lblIP
			// 
			this.lblIP.Location = new System.Drawing.Point(8, 16);
			this.lblIP.Name = "lblIP";
			this.lblIP.Size = new System.Drawing.Size(136, 16);
			this.lblIP.TabIndex = 0;
			this.lblIP.Text = "IP:";
			// 
			// groupBox3
			// 
			this.groupBox3.Controls.Add(this.panSkills);
			this.groupBox3.Controls.Add(this.btnMySkills);
			this.groupBox3.Controls.Add(this.lstSkillList);
			this.groupBox3.Location = new System.Drawing.Point(4, 100);
			this.groupBox3.Name = "groupBox3";
			this.groupBox3.Size = new System.Drawing.Size(738, 288);
			this.groupBox3.TabIndex = 7;
			this.groupBox3.TabStop = false;
			this.groupBox3.Text = "Skills";
			// 
			// panSkills
			// 
			this.panSkills.AutoScroll = true;
			this.panSkills.Location = new System.Drawing.Point(176, 16);
			this.panSkills.Name = "panSkills";
			this.panSkills.Size = new System.Drawing.Size(552, 240);
			this.panSkills.TabIndex = 3;
			// 
			// btnMySkills
			// 
			this.btnMySkills.Location = new System.Drawing.Point(176, 256);
			this.btnMySkills.Name = "btnMySkills";
			this.btnMySkills.Size = new System.Drawing.Size(88, 23);
			this.btnMySkills.TabIndex = 2;
			this.btnMySkills.Text = "Set My Skills";
			// 
			// lstSkillList
			// 
			this.lstSkillList.Location = new System.Drawing.Point(16, 16);
			this.lstSkillList.Name = "lstSkillList";
			this.lstSkillList.Size = new System.Drawing.Size(152, 264);
			this.lstSkillList.TabIndex = 0;
			// 
			// tabControl1
			// 
			this.tabControl1.Alignment = System.Windows.Forms.TabAlignment.Bottom;
			this.tabControl1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left)));
			this.tabControl1.Controls.Add(this.tabPage2);
			this.tabControl1.Controls.Add(this.tabPage1);
			this.tabControl1.Location = new System.Drawing.Point(0, 0);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new System.Drawing.Size(752, 424);
			this.tabControl1.TabIndex = 8;
			// 
			// tabPage2
			// 
			this.tabPage2.Controls.Add(this.groupBox1);
			this.tabPage2.Controls.Add(this.groupBox2);
			this.tabPage2.Controls.Add(this.groupBox3);
			this.tabPage2.Controls.Add(this.Abilities);
			this.tabPage2.Location = new System.Drawing.Point(4, 4);
			this.tabPage2.Name = "tabPage2";
			this.tabPage2.Size = new System.Drawing.Size(744, 398);
			this.tabPage2.TabIndex = 1;
			this.tabPage2.Text = "Main";
			// 
			// tabPage1
			// 
			this.tabPage1.Controls.Add(this.effectsSummary1);
			this.tabPage1.Location = new System.Drawing.Point(4, 4);
			this.tabPage1.Name = "tabPage1";
			this.tabPage1.Size = new System.Drawing.Size(744, 398);
			this.tabPage1.TabIndex = 0;
			this.tabPage1.Text = "Total Stats";
			// 
			// effectsSummary1
			// 
			this.effectsSummary1.AutoScroll = true;
			this.effectsSummary1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.effectsSummary1.Location = new System.Drawing.Point(0, 0);
			this.effectsSummary1.Name = "effectsSummary1";
			this.effectsSummary1.Size = new System.Drawing.Size(744, 398);
			this.effectsSummary1.TabIndex = 0;
			// 
			// DefaultView
			// 
			this.Controls.Add(this.tabControl1);
			this.Name = "DefaultView";
			this.Size = new System.Drawing.Size(752, 424);
			this.groupBox1.ResumeLayout(false);
			this.Abilities.ResumeLayout(false);
			this.groupBox2.ResumeLayout(false);
			this.groupBox3.ResumeLayout(false);
			this.tabControl1.ResumeLayout(false);
			this.tabPage2.ResumeLayout(false);
			this.tabPage1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

	}
}
