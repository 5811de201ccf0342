/*
 * A Windows Forms control that lays out an implant planner on two tabs. The Setup tab holds
 * thirteen ImplantLocation rows plus profession, quality and button controls, and the Summary tab
 * hosts an effects summary. The constructor builds every child through InitializeComponent and
 * then indexes each row in a hashtable by body-location name. Resizing stretches the tab control
 * to fill the control.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

namespace Tormeria.EmuTools.Implants
{
	internal class ImplantView : System.Windows.Forms.UserControl
	{
		public System.Windows.Forms.TabControl tabImps;
		public System.Windows.Forms.TabPage tabSetup;
		public System.Windows.Forms.TabPage tabSummary;
		public ImplantLocation impHead;
		public ImplantLocation impEye;
		public ImplantLocation impEar;
		public ImplantLocation impLeftArm;
		public ImplantLocation impChest;
		public ImplantLocation impRightArm;
		public ImplantLocation impLeftWrist;
		public ImplantLocation impWaist;
		public ImplantLocation impRightWrist;
		public ImplantLocation impRightHand;
		public ImplantLocation impLeg;
		public ImplantLocation impLeftHand;
		public ImplantLocation impFeet;
		/// <summary>
		/// Maps location names such as "Head" to the row controls on the Setup tab; Hashtable.Add
		/// throws on a repeated key, so each name can be registered once.
		/// </summary>
		public System.Collections.Hashtable ImplantLocations = new System.Collections.Hashtable();
		private System.Windows.Forms.Label label1;
		public System.Windows.Forms.ComboBox cbProfession;
		public System.Windows.Forms.Button btnClusterSearch;
		public ItemSelectEx selAllQL;
		public Tormeria.EmuTools.Skills.Tools.EffectsSummary effectsSummary1;
		public System.Windows.Forms.Button btnSymbiants;
		public System.Windows.Forms.Button btnShoppingList;

		private System.ComponentModel.Container components = null;

		public ImplantView()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			// Populate implant location hashtable
			ImplantLocations.Add("Head", this.impHead);
			// These adds must come after InitializeComponent, since before it the row fields are
			// still null.
			ImplantLocations.Add("Eye", this.impEye);
			ImplantLocations.Add("Ear", this.impEar);
			ImplantLocations.Add("LeftArm", this.impLeftArm);
			ImplantLocations.Add("Chest", this.impChest);
			ImplantLocations.Add("RightArm", this.impRightArm);
			ImplantLocations.Add("RightWrist", this.impRightWrist);
			ImplantLocations.Add("Waist", this.impWaist);
			ImplantLocations.Add("LeftWrist", this.impLeftWrist);
			ImplantLocations.Add("RightHand", this.impRightHand);
			ImplantLocations.Add("Leg", this.impLeg);
			ImplantLocations.Add("LeftHand", this.impLeftHand);
			ImplantLocations.Add("Feet", this.impFeet);
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				// components is only non-null if the designer created one, so the check avoids a
				// null dereference.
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
			this.tabImps = new System.Windows.Forms.TabControl();
			this.tabSetup = new System.Windows.Forms.TabPage();
			this.btnSymbiants = new System.Windows.Forms.Button();
			this.selAllQL = new Tormeria.EmuTools.ItemSelectEx();
			this.btnClusterSearch = new System.Windows.Forms.Button();
			this.cbProfession = new System.Windows.Forms.ComboBox();
			this.label1 = new System.Windows.Forms.Label();
			this.impFeet = new Tormeria.EmuTools.Implants.ImplantLocation();
			this.impLeftHand = new Tormeria.EmuTools.Implants.ImplantLocation();
			this.impLeg = new Tormeria.EmuTools.Implants.ImplantLocation();
			this.impRightHand = new Tormeria.EmuTools.Implants.ImplantLocation();
			this.impRightWrist = new Tormeria.EmuTools.Implants.ImplantLocation();
			this.impWaist = new Tormeria.EmuTools.Implants.ImplantLocation();
			this.impLeftWrist = new Tormeria.EmuTools.Implants.ImplantLocation();
			this.impRightArm = new Tormeria.EmuTools.Implants.ImplantLocation();
			this.impChest = new Tormeria.EmuTools.Implants.ImplantLocation();
			this.impLeftArm = new Tormeria.EmuTools.Implants.ImplantLocation();
			this.impEar = new Tormeria.EmuTools.Implants.ImplantLocation();
			this.impEye = new Tormeria.EmuTools.Implants.ImplantLocation();
			this.impHead = new Tormeria.EmuTools.Implants.ImplantLocation();
			this.tabSummary = new System.Windows.Forms.TabPage();
			this.effectsSummary1 = new Tormeria.EmuTools.Skills.Tools.EffectsSummary();
			this.btnShoppingList = new System.Windows.Forms.Button();
			this.tabImps.SuspendLayout();
			this.tabSetup.SuspendLayout();
			this.tabSummary.SuspendLayout();
			this.SuspendLayout();
			// 
			// tabImps
			// 
			this.tabImps.Alignment = System.Windows.Forms.TabAlignment.Bottom;
			this.tabImps.Controls.Add(this.tabSetup);
			this.tabImps.Controls.Add(this.tabSummary);
			this.tabImps.Location = new System.Drawing.Point(0, 0);
			this.tabImps.Name = "tabImps";
			this.tabImps.SelectedIndex = 0;
			this.tabImps.Size = new System.Drawing.Size(760, 416);
			this.tabImps.TabIndex = 0;
			// 
			// tabSetup
			// 
			this.tabSetup.Controls.Add(this.btnShoppingList);
			this.tabSetup.Controls.Add(this.btnSymbiants);
			this.tabSetup.Controls.Add(this.selAllQL);
			this.tabSetup.Controls.Add(this.btnClusterSearch);
			this.tabSetup.Controls.Add(this.cbProfession);
			this.tabSetup.Controls.Add(this.label1);
			this.tabSetup.Controls.Add(this.impFeet);
			this.tabSetup.Controls.Add(this.impLeftHand);
			this.tabSetup.Controls.Add(this.impLeg);
			this.tabSetup.Controls.Add(this.impRightHand);
			this.tabSetup.Controls.Add(this.impRightWrist);
			this.tabSetup.Controls.Add(this.impWaist);
			this.tabSetup.Controls.Add(this.impLeftWrist);
			this.tabSetup.Controls.Add(this.impRightArm);
			this.tabSetup.Controls.Add(this.impChest);
			this.tabSetup.Controls.Add(this.impLeftArm);
			this.tabSetup.Controls.Add(this.impEar);
			this.tabSetup.Controls.Add(this.impEye);
			this.tabSetup.Controls.Add(this.impHead);
			this.tabSetup.Location = new System.Drawing.Point(4, 4);
			this.tabSetup.Name = "tabSetup";
			this.tabSetup.Size = new System.Drawing.Size(752, 390);
			this.tabSetup.TabIndex = 0;
			this.tabSetup.Text = "Setup";
			// 
			// btnSymbiants
			// 
			this.btnSymbiants.Location = new System.Drawing.Point(104, 360);
			this.btnSymbiants.Name = "btnSymbiants";
			this.btnSymbiants.Size = new System.Drawing.Size(96, 23);
			this.btnSymbiants.TabIndex = 17;
			this.btnSymbiants.Text = "Symbiant Presets";
			// 
			// selAllQL
			// 
			this.selAllQL.EditWidth = 28;
			this.selAllQL.LabelWidth = 58;
			this.selAllQL.Location = new System.Drawing.Point(232, 2);
			this.selAllQL.MaxVisible = false;
			this.selAllQL.MinVisible = false;
			this.selAllQL.Name = "selAllQL";
			this.selAllQL.ShowFocus = false;
			this.selAllQL.Size = new System.Drawing.Size(120, 26);
			this.selAllQL.TabIndex = 16;
			// 
			// btnClusterSearch
			// 
			this.btnClusterSearch.Location = new System.Drawing.Point(8, 360);
			this.btnClusterSearch.Name = "btnClusterSearch";
			this.btnClusterSearch.Size = new System.Drawing.Size(88, 23);
			this.btnClusterSearch.TabIndex = 15;
			this.btnClusterSearch.Text = "Cluster Search";
			// 
			// cbProfession
			// 
			this.cbProfession.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbProfession.Location = new System.Drawing.Point(62, 5);
			this.cbProfession.Name = "cbProfession";
			this.cbProfession.Size = new System.Drawing.Size(162, 21);
			this.cbProfession.TabIndex = 14;
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(0, 8);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(64, 16);
			this.label1.TabIndex = 13;
			this.label1.Text = "Profession";
			// 
			// impFeet
			// 
			this.impFeet.ClusterSlot = null;
			this.impFeet.Level = 1;
			this.impFeet.Location = new System.Drawing.Point(0, 320);
			this.impFeet.Name = "impFeet";
			this.impFeet.ShowFocus = true;
			this.impFeet.Size = new System.Drawing.Size(576, 24);
			this.impFeet.TabIndex = 12;
			// 
			// impLeftHand
			// 
			this.impLeftHand.ClusterSlot = null;
			this.impLeftHand.Level = 1;
			this.impLeftHand.Location = new System.Drawing.Point(0, 296);
			this.impLeftHand.Name = "impLeftHand";
			this.impLeftHand.ShowFocus = true;
			this.impLeftHand.Size = new System.Drawing.Size(576, 24);
			this.impLeftHand.TabIndex = 11;
			// 
			// impLeg
			// 
			this.impLeg.ClusterSlot = null;
			this.impLeg.Level = 1;
			this.impLeg.Location = new System.Drawing.Point(0, 272);
			this.impLeg.Name = "impLeg";
			this.impLeg.ShowFocus = true;
			this.impLeg.Size = new System.Drawing.Size(576, 24);
			this.impLeg.TabIndex = 10;
			// 
			// impRightHand
			// 
			this.impRightHand.ClusterSlot = null;
			this.impRightHand.Level = 1;
			this.impRightHand.Location = new System.Drawing.Point(0, 248);
			this.impRightHand.Name = "impRightHand";
			this.impRightHand.ShowFocus = true;
			this.impRightHand.Size = new System.Drawing.Size(576, 24);
			this.impRightHand.TabIndex = 9;
			// 
			// impRightWrist
			// 
			this.impRightWrist.ClusterSlot = null;
			this.impRightWrist.Level = 1;
			this.impRightWrist.Location = new System.Drawing.Point(0, 176);
			this.impRightWrist.Name = "impRightWrist";
			this.impRightWrist.ShowFocus = true;
			this.impRightWrist.Size = new System.Drawing.Size(576, 24);
			this.impRightWrist.TabIndex = 8;
			// 
			// impWaist
			// 
			this.impWaist.ClusterSlot = null;
			this.impWaist.Level = 1;
			this.impWaist.Location = new System.Drawing.Point(0, 200);
			this.impWaist.Name = "impWaist";
			this.impWaist.ShowFocus = true;
			this.impWaist.Size = new System.Drawing.Size(576, 24);
			this.impWaist.TabIndex = 7;
			// 
			// impLeftWrist
			// 
			this.impLeftWrist.ClusterSlot = null;
			this.impLeftWrist.Level = 1;
			this.impLeftWrist.Location = new System.Drawing.Point(0, 224);
			this.impLeftWrist.Name = "impLeftWrist";
			this.impLeftWrist.ShowFocus = true;
			this.impLeftWrist.Size = new System.Drawing.Size(576, 24);
			this.impLeftWrist.TabIndex = 6;
			// 
			// impRightArm
			// 
			this.impRightArm.ClusterSlot = null;
			this.impRightArm.Level = 1;
			this.impRightArm.Location = new System.Drawing.Point(0, 104);
			this.impRightArm.Name = "impRightArm";
			this.impRightArm.ShowFocus = true;
			this.impRightArm.Size = new System.Drawing.Size(576, 24);
			this.impRightArm.TabIndex = 5;
			// 
			// impChest
			// 
			this.impChest.ClusterSlot = null;
			this.impChest.Level = 1;
			this.impChest.Location = new System.Drawing.Point(0, 128);
			this.impChest.Name = "impChest";
			this.impChest.ShowFocus = true;
			this.impChest.Size = new System.Drawing.Size(576, 24);
			this.impChest.TabIndex = 4;
			// 
			// impLeftArm
			// 
			this.impLeftArm.ClusterSlot = null;
			this.impLeftArm.Level = 1;
			this.impLeftArm.Location = new System.Drawing.Point(0, 152);
			this.impLeftArm.Name = "impLeftArm";
			this.impLeftArm.ShowFocus = true;
			this.impLeftArm.Size = new System.Drawing.Size(576, 24);
			this.impLeftArm.TabIndex = 3;
			// 
			// impEar
			// 
			this.impEar.ClusterSlot = null;
			this.impEar.Level = 1;
			this.impEar.Location = new System.Drawing.Point(0, 80);
			this.impEar.Name = "impEar";
			this.impEar.ShowFocus = true;
			this.impEar.Size = new System.Drawing.Size(576, 24);
			this.impEar.TabIndex = 2;
			// 
			// impEye
			// 
			this.impEye.ClusterSlot = null;
			this.impEye.Level = 1;
			this.impEye.Location = new System.Drawing.Point(0, 56);
			this.impEye.Name = "impEye";
			this.impEye.ShowFocus = true;
			this.impEye.Size = new System.Drawing.Size(576, 24);
			this.impEye.TabIndex = 1;
			// 
			// impHead
			// 
			this.impHead.ClusterSlot = null;
			this.impHead.Level = 1;
			this.impHead.Location = new System.Drawing.Point(0, 32);
			this.impHead.Name = "impHead";
			this.impHead.ShowFocus = true;
			this.impHead.Size = new System.Drawing.Size(576, 24);
			this.impHead.TabIndex = 0;
			// 
			// tabSummary
			// 
			this.tabSummary.Controls.Add(this.effectsSummary1);
			this.tabSummary.Location = new System.Drawing.Point(4, 4);
			this.tabSummary.Name = "tabSummary";
			this.tabSummary.Size = new System.Drawing.Size(752, 390);
			this.tabSummary.TabIndex = 1;
			this.tabSummary.Text = "Summary";
			// 
			// effectsSummary1
			// 
			this.effectsSummary1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.effectsSummary1.AutoScroll = true;
			this.effectsSummary1.Location = new System.Drawing.Point(0, 0);
			this.effectsSummary1.Name = "effectsSummary1";
			this.effectsSummary1.Size = new System.Drawing.Size(752, 392);
			this.effectsSummary1.TabIndex = 0;
			// 
			// btnShoppingList
			// 
			this.btnShoppingList.Location = new System.Drawing.Point(208, 360);
			this.btnShoppingList.Name = "btnShoppingList";
			this.btnShoppingList.Size = new System.Drawing.Size(120, 23);
			this.btnShoppingList.TabIndex = 18;
			this.btnShoppingList.Text = "Print Shopping List";
			// 
			// ImplantView
			// 
			this.Controls.Add(this.tabImps);
			this.Name = "ImplantView";
			this.Size = new System.Drawing.Size(760, 424);
			this.Resize += new System.EventHandler(this.ImplantView_Resize);
			this.tabImps.ResumeLayout(false);
			this.tabSetup.ResumeLayout(false);
			this.tabSummary.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		private void ImplantView_Resize(object sender, System.EventArgs e)
		{
			// Keeps 32 pixels below the tabs; a 424-pixel-high control gives 392-pixel-high tabs.
			this.tabImps.Width = this.Width;
			this.tabImps.Height = this.Height - 32;
		}
	}
}
