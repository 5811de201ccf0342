/*
 * A Windows Forms control with two tabs at the bottom: Setup, holding a profession drop-down,
 * buttons and fifteen stacked armor rows, and Summary, holding an effects summary panel. The
 * constructor builds the layout, then gathers the rows into a public array.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Tormeria.EmuTools.Equipment
{
	public class ArmorView : UserControl
	{
		private System.ComponentModel.Container components = null;
    	/// <summary>
    	/// Index 0 is armorItem1, the top row, and index 14 is armorItem15, the bottom row.
    	/// </summary>
    	public ArmorItem[] ArmorItems;
    	public ComboBox cbProfession;
    	private Label label1;
    	public Button btnPresets;
    	public TabPage tabSetup;
    	public TabPage tabSummary;
    	public TabControl tabArmor;
    	public Button btnSearch;
    	private ArmorItem armorItem1;
    	private ArmorItem armorItem2;
    	private ArmorItem armorItem3;
    	private ArmorItem armorItem4;
    	private ArmorItem armorItem5;
    	private ArmorItem armorItem6;
    	private ArmorItem armorItem7;
    	private ArmorItem armorItem8;
    	private ArmorItem armorItem9;
    	private ArmorItem armorItem10;
    	private ArmorItem armorItem11;
    	private ArmorItem armorItem12;
    	private ArmorItem armorItem13;
    	private ArmorItem armorItem14;
    	private ArmorItem armorItem15;
    	public Tormeria.EmuTools.Skills.Tools.EffectsSummary effectsSummary1;
    	public Button btnDetailed;
    	public Button btnWeaponSearch;

		public ArmorView()
		{
			InitializeComponent();
			// This must run after InitializeComponent, because the row fields are still null
			// before it.
			this.ArmorItems = new[] {
				this.armorItem1, this.armorItem2, this.armorItem3, this.armorItem4, this.armorItem5, this.armorItem6,
				this.armorItem7, this.armorItem8, this.armorItem9, this.armorItem10, this.armorItem11, this.armorItem12,
				this.armorItem13, this.armorItem14, this.armorItem15
			};
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && (object) this.components != null)
				this.components.Dispose();
			base.Dispose(disposing);
		}
		
		/// <summary>
		/// Each row is 24 pixels high and starts 24 pixels below the one above it, so row 1 sits at
		/// y=32 and row 15 at 32+14×24=368.
		/// </summary>
		private void InitializeComponent() {
			this.tabArmor = new System.Windows.Forms.TabControl();
			this.tabSetup = new System.Windows.Forms.TabPage();
			this.btnWeaponSearch = new System.Windows.Forms.Button();
			this.btnDetailed = new System.Windows.Forms.Button();
			this.armorItem15 = new Tormeria.EmuTools.Equipment.ArmorItem();
			this.armorItem14 = new Tormeria.EmuTools.Equipment.ArmorItem();
			this.armorItem13 = new Tormeria.EmuTools.Equipment.ArmorItem();
			this.armorItem12 = new Tormeria.EmuTools.Equipment.ArmorItem();
			this.armorItem11 = new Tormeria.EmuTools.Equipment.ArmorItem();
			this.armorItem10 = new Tormeria.EmuTools.Equipment.ArmorItem();
			this.armorItem9 = new Tormeria.EmuTools.Equipment.ArmorItem();
			this.armorItem8 = new Tormeria.EmuTools.Equipment.ArmorItem();
			this.armorItem7 = new Tormeria.EmuTools.Equipment.ArmorItem();
			this.armorItem6 = new Tormeria.EmuTools.Equipment.ArmorItem();
			this.armorItem5 = new Tormeria.EmuTools.Equipment.ArmorItem();
			this.armorItem4 = new Tormeria.EmuTools.Equipment.ArmorItem();
			this.armorItem3 = new Tormeria.EmuTools.Equipment.ArmorItem();
			this.armorItem2 = new Tormeria.EmuTools.Equipment.ArmorItem();
			this.armorItem1 = new Tormeria.EmuTools.Equipment.ArmorItem();
			this.btnSearch = new System.Windows.Forms.Button();
			this.btnPresets = new System.Windows.Forms.Button();
			this.label1 = new System.Windows.Forms.Label();
			this.cbProfession = new System.Windows.Forms.ComboBox();
			this.tabSummary = new System.Windows.Forms.TabPage();
			this.effectsSummary1 = new Tormeria.EmuTools.Skills.Tools.EffectsSummary();
			this.tabArmor.SuspendLayout();
			this.tabSetup.SuspendLayout();
			this.tabSummary.SuspendLayout();
			this.SuspendLayout();
			// 
			// tabArmor
			// 
			this.tabArmor.Alignment = System.Windows.Forms.TabAlignment.Bottom;
			this.tabArmor.Anchor = ((System.Windows.Forms.AnchorStyles) (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.tabArmor.Controls.Add(this.tabSetup);
			this.tabArmor.Controls.Add(this.tabSummary);
			this.tabArmor.Location = new System.Drawing.Point(0, 0);
			this.tabArmor.Name = "tabArmor";
			this.tabArmor.SelectedIndex = 0;
			this.tabArmor.Size = new System.Drawing.Size(760, 420);
			this.tabArmor.TabIndex = 0;
			// 
			// tabSetup
			// 
			this.tabSetup.Controls.Add(this.btnWeaponSearch);
			this.tabSetup.Controls.Add(this.btnDetailed);
			this.tabSetup.Controls.Add(this.armorItem15);
			this.tabSetup.Controls.Add(this.armorItem14);
			this.tabSetup.Controls.Add(this.armorItem13);
			this.tabSetup.Controls.Add(this.armorItem12);
			this.tabSetup.Controls.Add(this.armorItem11);
			this.tabSetup.Controls.Add(this.armorItem10);
			this.tabSetup.Controls.Add(this.armorItem9);
			this.tabSetup.Controls.Add(this.armorItem8);
			this.tabSetup.Controls.Add(this.armorItem7);
			this.tabSetup.Controls.Add(this.armorItem6);
			this.tabSetup.Controls.Add(this.armorItem5);
			this.tabSetup.Controls.Add(this.armorItem4);
			this.tabSetup.Controls.Add(this.armorItem3);
			this.tabSetup.Controls.Add(this.armorItem2);
			this.tabSetup.Controls.Add(this.armorItem1);
			this.tabSetup.Controls.Add(this.btnSearch);
			this.tabSetup.Controls.Add(this.btnPresets);
			this.tabSetup.Controls.Add(this.label1);
			this.tabSetup.Controls.Add(this.cbProfession);
			this.tabSetup.Location = new System.Drawing.Point(4, 4);
			this.tabSetup.Name = "tabSetup";
			this.tabSetup.Size = new System.Drawing.Size(752, 394);
			this.tabSetup.TabIndex = 0;
			this.tabSetup.Text = "Setup";
			// 
			// btnWeaponSearch
			// 
			this.btnWeaponSearch.Location = new System.Drawing.Point(360, 4);
			this.btnWeaponSearch.Name = "btnWeaponSearch";
			this.btnWeaponSearch.Size = new System.Drawing.Size(96, 23);
			this.btnWeaponSearch.TabIndex = 37;
			this.btnWeaponSearch.Text = "Weapon Search";
			// 
			// btnDetailed
			// 
			this.btnDetailed.Location = new System.Drawing.Point(256, 4);
			this.btnDetailed.Name = "btnDetailed";
			this.btnDetailed.Size = new System.Drawing.Size(96, 23);
			this.btnDetailed.TabIndex = 36;
			this.btnDetailed.Text = "Detailed Search";
			// 
			// armorItem15
			// 
			this.armorItem15.ItemSlot = null;
			this.armorItem15.Location = new System.Drawing.Point(0, 368);
			this.armorItem15.Name = "armorItem15";
			this.armorItem15.Size = new System.Drawing.Size(680, 24);
			this.armorItem15.TabIndex = 34;
			// 
			// armorItem14
			// 
			this.armorItem14.ItemSlot = null;
			this.armorItem14.Location = new System.Drawing.Point(0, 344);
			this.armorItem14.Name = "armorItem14";
			this.armorItem14.Size = new System.Drawing.Size(680, 24);
			this.armorItem14.TabIndex = 33;
			// 
			// armorItem13
			// 
			this.armorItem13.ItemSlot = null;
			this.armorItem13.Location = new System.Drawing.Point(0, 320);
			this.armorItem13.Name = "armorItem13";
			this.armorItem13.Size = new System.Drawing.Size(680, 24);
			this.armorItem13.TabIndex = 32;
			// 
			// armorItem12
			// 
			this.armorItem12.ItemSlot = null;
			this.armorItem12.Location = new System.Drawing.Point(0, 296);
			this.armorItem12.Name = "armorItem12";
			this.armorItem12.Size = new System.Drawing.Size(680, 24);
			this.armorItem12.TabIndex = 31;
			// 
			// armorItem11
			// 
			this.armorItem11.ItemSlot = null;
			this.armorItem11.Location = new System.Drawing.Point(0, 272);
			this.armorItem11.Name = "armorItem11";
			this.armorItem11.Size = new System.Drawing.Size(680, 24);
			this.armorItem11.TabIndex = 30;
			// 
			// armorItem10
			// 
			this.armorItem10.ItemSlot = null;
			this.armorItem10.Location = new System.Drawing.Point(0, 248);
			this.armorItem10.Name = "armorItem10";
			this.armorItem10.Size = new System.Drawing.Size(680, 24);
			this.armorItem10.TabIndex = 29;
			// 
			// armorItem9
			// 
			this.armorItem9.ItemSlot = null;
			this.armorItem9.Location = new System.Drawing.Point(0, 224);
			this.armorItem9.Name = "armorItem9";
			this.armorItem9.Size = new System.Drawing.Size(680, 24);
			this.armorItem9.TabIndex = 28;
			// 
			// armorItem8
			// 
			this.armorItem8.ItemSlot = null;
			this.armorItem8.Location = new System.Drawing.Point(0, 200);
			this.armorItem8.Name = "armorItem8";
			this.armorItem8.Size = new System.Drawing.Size(680, 24);
			this.armorItem8.TabIndex = 27;
			// 
			// armorItem7
			// 
			this.armorItem7.ItemSlot = null;
			this.armorItem7.Location = new System.Drawing.Point(0, 176);
			this.armorItem7.Name = "armorItem7";
			this.armorItem7.Size = new System.Drawing.Size(680, 24);
			this.armorItem7.TabIndex = 26;
			// 
			// armorItem6
			// 
			this.armorItem6.ItemSlot = null;
			this.armorItem6.Location = new System.Drawing.Point(0, 152);
			this.armorItem6.Name = "armorItem6";
			this.armorItem6.Size = new System.Drawing.Size(680, 24);
			this.armorItem6.TabIndex = 25;
			// 
			// armorItem5
			// 
			this.armorItem5.ItemSlot = null;
			this.armorItem5.Location = new System.Drawing.Point(0, 128);
			this.armorItem5.Name = "armorItem5";
			this.armorItem5.Size = new System.Drawing.Size(680, 24);
			this.armorItem5.TabIndex = 24;
			// 
			// armorItem4
			// 
			this.armorItem4.ItemSlot = null;
			this.armorItem4.Location = new System.Drawing.Point(0, 104);
			this.armorItem4.Name = "armorItem4";
			this.armorItem4.Size = new System.Drawing.Size(680, 24);
			this.armorItem4.TabIndex = 23;
			// 
			// armorItem3
			// 
			this.armorItem3.ItemSlot = null;
			this.armorItem3.Location = new System.Drawing.Point(0, 80);
			this.armorItem3.Name = "armorItem3";
			this.armorItem3.Size = new System.Drawing.Size(680, 24);
			this.armorItem3.TabIndex = 22;
			// 
			// armorItem2
			// 
			this.armorItem2.ItemSlot = null;
			this.armorItem2.Location = new System.Drawing.Point(0, 56);
			this.armorItem2.Name = "armorItem2";
			this.armorItem2.Size = new System.Drawing.Size(680, 24);
			this.armorItem2.TabIndex = 21;
			// 
			// armorItem1
			// 
			this.armorItem1.ItemSlot = null;
			this.armorItem1.Location = new System.Drawing.Point(0, 32);
			this.armorItem1.Name = "armorItem1";
			this.armorItem1.Size = new System.Drawing.Size(680, 24);
			this.armorItem1.TabIndex = 20;
			// 
			// btnSearch
			// 
			this.btnSearch.Location = new System.Drawing.Point(688, 0);
			this.btnSearch.Name = "btnSearch";
			this.btnSearch.Size = new System.Drawing.Size(96, 23);
			this.btnSearch.TabIndex = 19;
			this.btnSearch.Text = "Search";
			// 
			// btnPresets
			// 
			this.btnPresets.Location = new System.Drawing.Point(584, 0);
			this.btnPresets.Name = "btnPresets";
			this.btnPresets.Size = new System.Drawing.Size(96, 23);
			this.btnPresets.TabIndex = 18;
			this.btnPresets.Text = "Select Preset";
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(0, 8);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(58, 16);
			this.label1.TabIndex = 17;
			this.label1.Text = "Profession";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// cbProfession
			// 
			this.cbProfession.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbProfession.Location = new System.Drawing.Point(89, 5);
			this.cbProfession.Name = "cbProfession";
			this.cbProfession.Size = new System.Drawing.Size(162, 21);
			this.cbProfession.TabIndex = 16;
			// 
			// tabSummary
			// 
			this.tabSummary.Controls.Add(this.effectsSummary1);
			this.tabSummary.Location = new System.Drawing.Point(4, 4);
			this.tabSummary.Name = "tabSummary";
			this.tabSummary.Size = new System.Drawing.Size(752, 394);
			this.tabSummary.TabIndex = 1;
			this.tabSummary.Text = "Summary";
			// 
			// effectsSummary1
			// 
			this.effectsSummary1.Anchor = ((System.Windows.Forms.AnchorStyles) ((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.effectsSummary1.AutoScroll = true;
			this.effectsSummary1.Location = new System.Drawing.Point(0, 0);
			this.effectsSummary1.Name = "effectsSummary1";
			this.effectsSummary1.Size = new System.Drawing.Size(752, 392);
			this.effectsSummary1.TabIndex = 0;
			// 
			// ArmorView
			// 
			this.Controls.Add(this.tabArmor);
			this.Name = "ArmorView";
			this.Size = new System.Drawing.Size(760, 424);
			this.tabArmor.ResumeLayout(false);
			this.tabSetup.ResumeLayout(false);
			this.tabSummary.ResumeLayout(false);
			this.ResumeLayout(false);

		}
	}
}
