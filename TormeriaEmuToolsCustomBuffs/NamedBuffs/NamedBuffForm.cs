/*
 * Lets the user browse, create, rename, edit and delete named buffs held in a sorted list keyed by
 * buff name, which the host supplies before the form loads. Selecting a list entry turns each of
 * the buff's effects into a value manipulator keyed by attribute name and shows it in the effect
 * pane; Set Effects changes which attributes are present. Saving rebuilds the buff from the name
 * box and the manipulators and reports it to the host through add, save or delete events, with the
 * buff as sender. A flag set by manipulator changes and by a new set of effects, and cleared when
 * a buff is shown or saved, drives the unsaved-changes prompt on close.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

using Tormeria.EmuTools.Interface;
using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Skills;
using Tormeria.EmuTools.Interface.Skills.Item;


namespace Tormeria.EmuTools.CustomBuffs.NamedBuffs {
	public class NamedBuffForm : System.Windows.Forms.Form {
		#region Form members
		private System.Windows.Forms.GroupBox groupBox1;
		public System.Windows.Forms.ListBox lstBuffs;
		private System.Windows.Forms.Button btnClose;
		#region Others...
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.TextBox txtName;
		private System.Windows.Forms.TextBox txtFilename;
		private System.Windows.Forms.Button btnSave;
		private System.Windows.Forms.Button btnAdd;
		private Tormeria.EmuTools.ItemSelectPane itemEffects;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnEffects;

		private void InitializeComponent() {
		this.groupBox1 = new System.Windows.Forms.GroupBox();
		this.lstBuffs = new System.Windows.Forms.ListBox();
		this.grpFile = new System.Windows.Forms.GroupBox();
		this.txtFilename = new System.Windows.Forms.TextBox();
		this.label2 = new System.Windows.Forms.Label();
		this.txtName = new System.Windows.Forms.TextBox();
		this.label1 = new System.Windows.Forms.Label();
		this.btnClose = new System.Windows.Forms.Button();
		this.grpEffects = new System.Windows.Forms.GroupBox();
		this.btnEffects = new System.Windows.Forms.Button();
		this.itemEffects = new Tormeria.EmuTools.ItemSelectPane();
		this.btnSave = new System.Windows.Forms.Button();
		this.btnAdd = new System.Windows.Forms.Button();
		this.btnCancel = new System.Windows.Forms.Button();
		this.btnDelete = new System.Windows.Forms.Button();
		this.groupBox1.SuspendLayout();
		this.grpFile.SuspendLayout();
		this.grpEffects.SuspendLayout();
		this.SuspendLayout();
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.lstBuffs);
			this.groupBox1.Location = new System.Drawing.Point(8, 8);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(152, 288);
			this.groupBox1.TabIndex = 0;
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = "Buffs";
			// 
			// lstBuffs
			// 
			this.lstBuffs.Location = new System.Drawing.Point(8, 16);
			this.lstBuffs.Name = "lstBuffs";
			this.lstBuffs.Size = new System.Drawing.Size(136, 264);
			this.lstBuffs.Sorted = true;
			this.lstBuffs.TabIndex = 1;
			this.lstBuffs.SelectedIndexChanged += new System.EventHandler(this.lstBuffs_SelectedIndexChanged);
			// 
			// grpFile
			// 
			this.grpFile.Controls.Add(this.txtFilename);
			this.grpFile.Controls.Add(this.label2);
			this.grpFile.Controls.Add(this.txtName);
			this.grpFile.Controls.Add(this.label1);
			this.grpFile.Location = new System.Drawing.Point(168, 8);
			this.grpFile.Name = "grpFile";
			this.grpFile.Size = new System.Drawing.Size(416, 48);
			this.grpFile.TabIndex = 1;
			this.grpFile.TabStop = false;
			// 
			// txtFilename
			// 
			this.txtFilename.Location = new System.Drawing.Point(240, 16);
			this.txtFilename.Name = "txtFilename";
			this.txtFilename.TabIndex = 3;
			this.txtFilename.Text = "";
			this.txtFilename.Visible = false;
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(184, 16);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(56, 20);
			this.label2.TabIndex = 2;
			this.label2.Text = "FileName:";
			this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.label2.Visible = false;
			// 
			// txtName
			// 
			this.txtName.Location = new System.Drawing.Point(48, 16);
			this.txtName.Name = "txtName";
			this.txtName.TabIndex = 1;
			this.txtName.Text = "";
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(8, 16);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(40, 20);
			this.label1.TabIndex = 0;
			this.label1.Text = "Name:";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// btnClose
			// 
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnClose.Location = new System.Drawing.Point(512, 272);
			this.btnClose.Name = "btnClose";
			this.btnClose.TabIndex = 2;
			this.btnClose.Text = "Close";
			// 
			// grpEffects
			// 
			this.grpEffects.Controls.Add(this.btnEffects);
			this.grpEffects.Controls.Add(this.itemEffects);
			this.grpEffects.Location = new System.Drawing.Point(168, 64);
			this.grpEffects.Name = "grpEffects";
			this.grpEffects.Size = new System.Drawing.Size(416, 200);
			this.grpEffects.TabIndex = 3;
			this.grpEffects.TabStop = false;
			this.grpEffects.Text = "Effects";
			// 
			// btnEffects
			// 
			this.btnEffects.Location = new System.Drawing.Point(8, 172);
			this.btnEffects.Name = "btnEffects";
			this.btnEffects.TabIndex = 1;
			this.btnEffects.Text = "Set Effects";
			this.btnEffects.Click += new System.EventHandler(this.btnEffects_Click);
			// 
			// itemEffects
			// 
			this.itemEffects.AutoScroll = true;
			this.itemEffects.Location = new System.Drawing.Point(8, 16);
			this.itemEffects.MinMax = true;
			this.itemEffects.Name = "itemEffects";
			this.itemEffects.Size = new System.Drawing.Size(400, 152);
			this.itemEffects.TabIndex = 0;
			// 
			// btnSave
			// 
			this.btnSave.Location = new System.Drawing.Point(248, 272);
			this.btnSave.Name = "btnSave";
			this.btnSave.TabIndex = 4;
			this.btnSave.Text = "Save";
			this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
			// 
			// btnAdd
			// 
			this.btnAdd.Location = new System.Drawing.Point(168, 272);
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.TabIndex = 5;
			this.btnAdd.Text = "Add";
			this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 6;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.Location = new System.Drawing.Point(328, 272);
			// 
			// btnDelete
			// 
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.TabIndex = 7;
			this.btnDelete.Text = "Delete";
			this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
			this.btnDelete.Location = new System.Drawing.Point(408, 272);
			// 
			// NamedBuffForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(594, 302);
			this.Controls.Add(this.btnDelete);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnAdd);
			this.Controls.Add(this.btnSave);
			this.Controls.Add(this.grpEffects);
			this.Controls.Add(this.btnClose);
			this.Controls.Add(this.grpFile);
			this.Controls.Add(this.groupBox1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "NamedBuffForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "NamedBuffForm";
			this.Closing += new System.ComponentModel.CancelEventHandler(this.NamedBuffForm_Closing);
			this.Load += new System.EventHandler(this.NamedBuffForm_Load);
		this.groupBox1.ResumeLayout(false);
		this.grpFile.ResumeLayout(false);
		this.grpEffects.ResumeLayout(false);
		this.ResumeLayout(false);
		}

		/// <summary>
		/// The information stored within the buff.
		/// </summary>
		private CustomNamedBuff buff = null;
		/// <summary>
		/// OnAddBuff is the event that is used to send the newley created buff back to the patch so it in then captured and
		/// it's defination is put into place within the custom buffs listbox. Update is when the buff is modified.
		/// </summary>
		public event EventHandler OnAddBuff;
		/// <summary>
		/// Raised by UpdateBuff when a buff is saved under its unchanged name; the sender is the
		/// freshly rebuilt buff, not the object loaded from the list.
		/// </summary>
		public event EventHandler OnSaveBuff;
		/// <summary>
		/// Stores reference to all of the buffs in the patch.
		/// </summary>
		private SortedList buffs = new SortedList();
		/// <summary>
		/// Stores the buffs manipulator
		/// </summary>
		private SortedList manipulator = new SortedList();
		/// <summary>
		/// Stores the state of the buff interface so that this is known with no complexity.
		/// </summary>
		private EnumEditBuffType EditBuffType = EnumEditBuffType.None;
		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.GroupBox grpFile;
		/// <summary>
		/// Whether or not the data has changed within the form
		/// </summary>
		private bool dataChanged = false; 
		private System.Windows.Forms.GroupBox grpEffects;
		private System.Windows.Forms.Button btnDelete;
		/// <summary>
		/// OnDeleteBuff stores the event to tell the patch that we are deleting the buff.
		/// </summary>
		public event EventHandler OnDeleteBuff;
		#endregion

		/// <summary>
		/// A method of storing all the buff definations.
		/// </summary>
		public SortedList Buffs {
			// Must be set before the form loads, because Load copies these keys into the list box
			// and ShowBuff looks buffs up by that list text.
			set { buffs = value; }
		}

		public NamedBuffForm() {
			InitializeComponent();
		}

		protected override void Dispose( bool disposing ) {
			if( disposing ) {
				if(components != null) {
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#endregion
		#region Forms Handling
		private void lstBuffs_SelectedIndexChanged(object sender, System.EventArgs e) {
			// A negative index means nothing is selected, so the editor fields and manipulators
			// are cleared instead of looked up.
			if (lstBuffs.SelectedIndex < 0) {
				manipulator.Clear();
				txtName.Text = string.Empty;
				txtFilename.Text = string.Empty;
				itemEffects.Clear();
			}
			else {
				ShowBuff(lstBuffs.SelectedItem.ToString());
				SetEdit(EnumEditBuffType.Edit);
			}
		}

		#region Buff Editting
		private void ShowBuff(string name) {
			buff = (CustomNamedBuff)buffs[name];
			txtFilename.Text = buff.Filename;
			txtName.Text = buff.Name;
			manipulator.Clear();
			for (int i = 0; i < buff.Effects.Count(); i++) {
				QLManipulator manip = new QLManipulator();
				manip.Name = CustomBuffPage.Lookup.AttributeName(buff.Effects[i].ID);
				// Every effect gets a fixed range of -2000 to 2000; because manipulators are keyed
				// by attribute name, two effects on the same attribute would make SortedList.Add
				// throw.
				manip.min = -2000;
				manip.max = 2000;
				manip.Value = buff.Effects[i].Value;
				manipulator.Add(manip.Name, manip);
				manip.OnDataChanged += new EventHandler(manip_OnDataChanged);
			}
			// Render resets the changed flag, so a freshly loaded buff counts as unchanged.
			Render();
		}

		private void Render() {
			itemEffects.Clear();
			foreach (QLManipulator manip in manipulator.Values) {
				itemEffects.Add(manip, true);
			}
			itemEffects.MinMax = false;
			itemEffects.Render();
			// A redraw treats the shown values as the saved state; only Set Effects restores the
			// unsaved-changes flag after it.
			dataChanged = false; 
		}

		private void SetEdit(EnumEditBuffType type) {
			EditBuffType = type;
			switch (type) {
				case EnumEditBuffType.None:
					btnCancel.Enabled = false;
					btnSave.Enabled = false;
					btnAdd.Enabled = true;
					grpFile.Enabled = false;
					grpEffects.Enabled = false;
					btnDelete.Enabled = false; 
					break;
				case EnumEditBuffType.Edit:
					btnAdd.Enabled = true;
					btnSave.Enabled = true;
					btnCancel.Enabled = true;
					btnDelete.Enabled = true; 
					grpFile.Enabled = true;
					grpEffects.Enabled = true;
					break;
				// Add mode wipes the name, file name and manipulators, so Save builds a new buff
				// from empty fields until Set Effects adds attributes; there is no saved buff to
				// delete yet.
				case EnumEditBuffType.Add:
					btnDelete.Enabled = false; 
					btnSave.Enabled = true;
					btnCancel.Enabled = true;
					btnAdd.Enabled = false;
					txtName.Text = string.Empty;
					txtFilename.Text = string.Empty;
					grpFile.Enabled = true;
					grpEffects.Enabled = true;
					manipulator.Clear();
					itemEffects.Clear();
					break;
			}
		}

		private void manip_OnDataChanged(object sender, EventArgs e) {
			dataChanged = true; 
		}

		private void NamedBuffForm_Closing(object sender, CancelEventArgs e) {
			if (dataChanged) {
				// Answering No cancels the close; with no changes the form closes without asking.
				if (MessageBox.Show(this, "You have unsaved changes, are you sure you want to close?", "Close", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.No) {
					e.Cancel = true; 
				}
			}
		}
		#endregion
		#endregion
		#region Button Press Handling
		private void btnSave_Click(object sender, System.EventArgs e) {
			try {
				switch (EditBuffType) {
					case EnumEditBuffType.Add:
						SaveBuff();
						AddNew();
						SetEdit(EnumEditBuffType.Edit);
						break;
					case EnumEditBuffType.Edit:
						// Compares against the buff as last loaded or saved; a new name is handled
						// as delete then add, so the list and host hold the buff under its new
						// name.
						if ((txtName.Text != buff.Name)) {
							// Name of buff has changed. The renamed buff is built before the old
							// one is deleted, because the delete clears the form.
							CustomNamedBuff old = buff;
							SaveBuff();
							DeleteBuff(old);
							AddNew();
						}
						else {
							SaveBuff();
							UpdateBuff();
							dataChanged = false;
						}
						SetEdit(EnumEditBuffType.Edit);
						break;
				}
			}
			catch (Exception ex) {
				// Any failure above, such as a non-integer value in SaveBuff, is only shown as a
				// message, and the edit mode stays as it was.
				MessageBox.Show(ex.Message);
			}
		}

		private void DeleteBuff(CustomNamedBuff buff) {
			if (OnDeleteBuff != null) {
				OnDeleteBuff(buff, new System.EventArgs());
			}
			lstBuffs.Items.RemoveAt(lstBuffs.FindStringExact(buff.Name));
		}

		private void AddNew() {
			// Held here, because adding to the sorted list may reselect another buff under Mono.
			CustomNamedBuff added = this.buff;
			if (OnAddBuff != null) {
				OnAddBuff(added, new System.EventArgs());
			}
			// Add buff to listbox
			lstBuffs.Items.Add(added.Name);
			// Selecting the new entry fires SelectedIndexChanged, which reloads it from buffs
			// through ShowBuff; this happens only once its name is a key in buffs.
			if (buffs.ContainsKey(added.Name)) {
				lstBuffs.SelectedIndex = lstBuffs.FindStringExact(added.Name);
			}
		}

		private void UpdateBuff() {
			if (this.OnSaveBuff != null) {
				this.OnSaveBuff(this.buff, new System.EventArgs());
			}
		}

		private void SaveBuff() {
			// Builds a new buff rather than editing the old object; effects follow manipulator key
			// order, which is alphabetical by attribute name.
			CustomNamedBuff cnb = new CustomNamedBuff();
			cnb.Name = txtName.Text;
			cnb.Filename = txtFilename.Text;
			foreach (QLManipulator manip in manipulator.Values) {
				// The value passes through its string form to int.Parse, so text that is not an
				// integer throws FormatException, which btnSave_Click catches.
				cnb.Effects.Add(new Effect(CustomBuffPage.Lookup.AttributeNum(manip.Name), int.Parse(manip.Value.ToString())));
			}
			this.buff = cnb;
		}

		private void btnEffects_Click(object sender, System.EventArgs e) {
			SkillAdder adhoc = new SkillAdder();
			// Every skill the emulator knows is offered under its attribute name, and attributes
			// already on the buff are listed as used.
			for (int i = 0; i < CustomBuffPage.skillEmulator.Skills.Count; i++) {
				ISkillItem skillItem = CustomBuffPage.skillEmulator.Skills.GetByIndex(i);
				ListItem item = new ListItem(CustomBuffPage.Lookup.AttributeName(skillItem.ID), skillItem.ID);
				adhoc.SkillsAvailable.Add(item.Name, item);
			}
			foreach (string s in manipulator.Keys) {
				adhoc.SkillsUsed.Add(s, new ListItem(s, CustomBuffPage.Lookup.AttributeNum(s)));
			}
			bool changed = dataChanged;
			if (adhoc.ShowDialog(this) == DialogResult.OK) {
				changed = true;
				SortedList sl = new SortedList();
				// Kept attributes reuse their existing manipulator and value, new ones start at 0,
				// and dropped ones vanish because only the new list replaces manipulator.
				foreach (ListItem li in adhoc.SkillsUsed.Values) {
					if (manipulator.ContainsKey(li.Name)) {
						sl.Add(li.Name, manipulator[li.Name]);
					}
					else {
						QLManipulator qlm = new QLManipulator();
						qlm.min = -2000;
						qlm.max = 2000;
						qlm.Value = 0;
						qlm.Name = li.Name;
						qlm.OnDataChanged += new EventHandler(manip_OnDataChanged);
						sl.Add(li.Name, qlm);
					}
				}
				manipulator = sl;
			}
			// Runs even when the dialog is cancelled, redrawing the pane from the unchanged
			// manipulators; a new set of effects still counts as unsaved.
			Render();
			dataChanged = changed;
			adhoc.Dispose();
		}
		#endregion
		private void btnAdd_Click(object sender, System.EventArgs e) {
			SetEdit(EnumEditBuffType.Add);
		}

		private void NamedBuffForm_Load(object sender, System.EventArgs e) {
			// Load buffs into listbox.
			foreach (string name in buffs.Keys) {
				this.lstBuffs.Items.Add(name);
			}
			SetEdit(EnumEditBuffType.None);
		}

		private void btnDelete_Click(object sender, System.EventArgs e) {
			DeleteBuff(buff);
			// The deleted buff has nothing left to save, so the close prompt is suppressed.
			dataChanged = false; 
			SetEdit(EnumEditBuffType.None);
		}
	}
}
