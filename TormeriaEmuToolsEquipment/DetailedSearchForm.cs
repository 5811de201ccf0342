/*
 * Dialog that collects search criteria, runs them through an IDataItemLookup and passes the chosen
 * item, QL and slot to ApplyItem. SkillEmulator, Slots and DataItemLookup must be set before a
 * search, since they fill the drop-downs and supply the lookup. Results are kept in found and
 * fetched again by the name shown in the list.
 */
using System;
using System.Windows.Forms;
using Tormeria.EmuTools.Interface.Addin;
using Tormeria.EmuTools.Interface.Data;

namespace Tormeria.EmuTools.Equipment
{
	/// <summary>
	/// Searches a data lookup by name, a wanted effect, a profession and a slot, and hands the
	/// chosen item at the chosen QL to ApplyItem.
	/// </summary>
	public class DetailedSearchForm : System.Windows.Forms.Form
	{
		public event ApplyItemHandler ApplyItem;

		private ISkillEmulator skillEmulator;
		private IDataItemLookup dataItemLookup;
		private IDataItems found = new DataItems();
		private QLManipulator QL = new QLManipulator();

		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label4;
		public System.Windows.Forms.TextBox txtName;
		public System.Windows.Forms.ComboBox cbEffect;
		public System.Windows.Forms.TextBox txtEffect;
		public System.Windows.Forms.ComboBox cbProfession;
		public System.Windows.Forms.ComboBox cbSlot;
		public System.Windows.Forms.Button btnSearch;
		public System.Windows.Forms.ListBox lstItems;
		public Tormeria.EmuTools.ItemSelectEx selQL;
		public System.Windows.Forms.Button btnApply;
		public System.Windows.Forms.Button btnClose;

		public DetailedSearchForm()
		{
			InitializeComponent();
			QL.Name = "QL";
			selQL.SetData(QL);
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this.txtName = new System.Windows.Forms.TextBox();
			this.cbEffect = new System.Windows.Forms.ComboBox();
			this.txtEffect = new System.Windows.Forms.TextBox();
			this.cbProfession = new System.Windows.Forms.ComboBox();
			this.cbSlot = new System.Windows.Forms.ComboBox();
			this.btnSearch = new System.Windows.Forms.Button();
			this.lstItems = new System.Windows.Forms.ListBox();
			this.selQL = new Tormeria.EmuTools.ItemSelectEx();
			this.btnApply = new System.Windows.Forms.Button();
			this.btnClose = new System.Windows.Forms.Button();
			this.SuspendLayout();
			//
			// label1
			//
			this.label1.Location = new System.Drawing.Point(8, 11);
			this.label1.Size = new System.Drawing.Size(64, 16);
			this.label1.Text = "Name";
			//
			// txtName
			//
			this.txtName.Location = new System.Drawing.Point(80, 8);
			this.txtName.Name = "txtName";
			this.txtName.Size = new System.Drawing.Size(240, 20);
			//
			// label2
			//
			this.label2.Location = new System.Drawing.Point(8, 37);
			this.label2.Size = new System.Drawing.Size(64, 16);
			this.label2.Text = "Effect";
			//
			// cbEffect
			//
			this.cbEffect.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbEffect.Location = new System.Drawing.Point(80, 34);
			this.cbEffect.Name = "cbEffect";
			this.cbEffect.Size = new System.Drawing.Size(184, 21);
			//
			// txtEffect
			//
			this.txtEffect.Location = new System.Drawing.Point(272, 34);
			this.txtEffect.Name = "txtEffect";
			this.txtEffect.Size = new System.Drawing.Size(48, 20);
			this.txtEffect.Text = "0";
			//
			// label3
			//
			this.label3.Location = new System.Drawing.Point(8, 63);
			this.label3.Size = new System.Drawing.Size(64, 16);
			this.label3.Text = "Profession";
			//
			// cbProfession
			//
			this.cbProfession.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbProfession.Location = new System.Drawing.Point(80, 60);
			this.cbProfession.Name = "cbProfession";
			this.cbProfession.Size = new System.Drawing.Size(240, 21);
			//
			// label4
			//
			this.label4.Location = new System.Drawing.Point(8, 89);
			this.label4.Size = new System.Drawing.Size(64, 16);
			this.label4.Text = "Slot";
			//
			// cbSlot
			//
			this.cbSlot.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbSlot.Location = new System.Drawing.Point(80, 86);
			this.cbSlot.Name = "cbSlot";
			this.cbSlot.Size = new System.Drawing.Size(240, 21);
			//
			// btnSearch
			//
			this.btnSearch.Location = new System.Drawing.Point(328, 84);
			this.btnSearch.Name = "btnSearch";
			this.btnSearch.Size = new System.Drawing.Size(80, 23);
			this.btnSearch.Text = "Search";
			this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
			//
			// lstItems
			//
			this.lstItems.Location = new System.Drawing.Point(8, 116);
			this.lstItems.Name = "lstItems";
			this.lstItems.Size = new System.Drawing.Size(400, 160);
			this.lstItems.SelectedIndexChanged += new System.EventHandler(this.lstItems_SelectedIndexChanged);
			//
			// selQL
			//
			this.selQL.LabelWidth = 26;
			this.selQL.Location = new System.Drawing.Point(8, 284);
			this.selQL.Name = "selQL";
			this.selQL.Size = new System.Drawing.Size(160, 24);
			//
			// btnApply
			//
			this.btnApply.Location = new System.Drawing.Point(240, 284);
			this.btnApply.Name = "btnApply";
			this.btnApply.Size = new System.Drawing.Size(80, 23);
			this.btnApply.Text = "Apply";
			this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
			//
			// btnClose
			//
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Location = new System.Drawing.Point(328, 284);
			this.btnClose.Name = "btnClose";
			this.btnClose.Size = new System.Drawing.Size(80, 23);
			this.btnClose.Text = "Close";
			//
			// DetailedSearchForm
			//
			this.CancelButton = this.btnClose;
			this.ClientSize = new System.Drawing.Size(416, 316);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
				this.label1, this.txtName, this.label2, this.cbEffect, this.txtEffect, this.label3, this.cbProfession,
				this.label4, this.cbSlot, this.btnSearch, this.lstItems, this.selQL, this.btnApply, this.btnClose});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "DetailedSearchForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Detailed Search";
			this.ResumeLayout(false);
		}
		#endregion

		public ISkillEmulator SkillEmulator
		{
			set
			{
				skillEmulator = value;
				// Index 0 of each drop-down is "(any)" with value -1, and the search treats index
				// 0 as no filter.
				cbEffect.Items.Add(new ListItem("(any)", -1));
				for (int i = 0; i < value.Skills.Count; i++)
				{
					int id = value.Skills.GetByIndex(i).ID;
					cbEffect.Items.Add(new ListItem(EquipmentPage.Lookup.AttributeName(id), id));
				}
				cbEffect.SelectedIndex = 0;
				cbProfession.Items.Add(new ListItem("(any)", -1));
				foreach (int id in value.Professions.GetIDs())
					cbProfession.Items.Add(new ListItem(value.Professions[id].Name, id));
				cbProfession.SelectedIndex = 0;
			}
		}

		public virtual string[] Slots
		{
			set
			{
				cbSlot.Items.Clear();
				cbSlot.Items.Add("(any)");
				cbSlot.Items.AddRange(value);
				cbSlot.SelectedIndex = 0;
			}
		}

		public IDataItemLookup DataItemLookup
		{
			set { dataItemLookup = value; }
		}

		private void btnSearch_Click(object sender, EventArgs e)
		{
			Effects effects = new Effects();
			if (cbEffect.SelectedIndex > 0)
				effects.Add(new Effect(((ListItem)cbEffect.SelectedItem).Value, int.Parse(txtEffect.Text)));
			Requirements requirements = new Requirements();
			if (cbProfession.SelectedIndex > 0)
				requirements.Add(new Requirement(EquipmentPage.Lookup.AttributeNum("Profession"), ((ListItem)cbProfession.SelectedItem).Value, "0", "And"));
			string slot = string.Empty;
			// With "(any)" chosen, every listed slot is joined with '|', such as "Head|Neck",
			// which FindItems treats as match-any; otherwise only the chosen slot is sent. With no
			// slots listed the string stays empty and no slot test is made.
			for (int i = 1; i < cbSlot.Items.Count; i++)
			{
				if (cbSlot.SelectedIndex == 0 || cbSlot.SelectedIndex == i)
					slot += (slot.Length > 0 ? "|" : string.Empty) + cbSlot.Items[i];
			}

			found = dataItemLookup.FindItems(txtName.Text, effects, requirements, slot);
			lstItems.Items.Clear();
			foreach (IDataItem item in found.Items)
				lstItems.Items.Add(item.Name);
			if (lstItems.Items.Count > 0)
				lstItems.SelectedIndex = 0;
		}

		private void lstItems_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Limits the QL selector to the item's range and starts it at the minimum.
			IDataItem item = found[lstItems.SelectedItem.ToString()];
			QL.min = item.MinQL;
			QL.max = item.MaxQL;
			QL.Value = item.MinQL;
		}

		private void btnApply_Click(object sender, EventArgs e)
		{
			if (lstItems.SelectedIndex < 0 || ApplyItem == null)
				return;
			IDataItem item = found[lstItems.SelectedItem.ToString()];
			// For "(any)", the first listed slot the item has is used; slot stays null if none
			// match.
			string slot = cbSlot.SelectedIndex > 0 ? cbSlot.SelectedItem.ToString() : null;
			for (int i = 1; slot == null && i < cbSlot.Items.Count; i++)
			{
				if (item.Slots.Contains(cbSlot.Items[i]))
					slot = cbSlot.Items[i].ToString();
			}
			ApplyItem(item, int.Parse(QL.Value.ToString()), slot);
		}
	}
}
