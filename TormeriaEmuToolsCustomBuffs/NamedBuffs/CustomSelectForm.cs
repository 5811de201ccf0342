/*
 * A two-list dialog for choosing buffs: SkillsAvailable supplies every candidate, and SkillsUsed,
 * keyed by item name, holds the chosen ones. On first load the left list gets the candidates not
 * in SkillsUsed and the right list gets SkillsUsed's values. Add and Remove move the selected item
 * between the lists, and each text box selects the first item whose text starts with what is
 * typed. Only OK writes back by rebuilding SkillsUsed from the right list; Cancel leaves it
 * unchanged.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Tormeria.EmuTools.CustomBuffs.NamedBuffs
{
	public class CustomSelectForm : System.Windows.Forms.Form
	{
		public System.Windows.Forms.Button btnOK;
		private SortedList skillsAvailable = new SortedList();
		/// <summary>
		/// Keyed by item Name; Load uses this key to keep chosen items out of the available list.
		/// </summary>
		private Hashtable skillsUsed = new Hashtable();
		private System.Windows.Forms.Button btnClose;
		private System.Windows.Forms.ListBox lstDisplayed;
		private System.Windows.Forms.GroupBox grpDisplayed;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.Button btnAdd;
		private System.Windows.Forms.Button btnRemove;
		private System.Windows.Forms.ListBox lstNot;
		private System.Windows.Forms.TextBox txtNot;
		private System.Windows.Forms.TextBox txtDisplayed;
		public System.Windows.Forms.Button btnEdit;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public CustomSelectForm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		public SortedList SkillsAvailable
		{
			get
			{
				return skillsAvailable;
			}
			set
			{
				skillsAvailable = value;
			}
		}
		public Hashtable SkillsUsed
		{
			get
			{
				return skillsUsed;
			}
			set
			{
				skillsUsed = value;
			}
		}
		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.txtDisplayed = new System.Windows.Forms.TextBox();
			this.lstDisplayed = new System.Windows.Forms.ListBox();
			this.btnClose = new System.Windows.Forms.Button();
			this.grpDisplayed = new System.Windows.Forms.GroupBox();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.txtNot = new System.Windows.Forms.TextBox();
			this.lstNot = new System.Windows.Forms.ListBox();
			this.btnAdd = new System.Windows.Forms.Button();
			this.btnRemove = new System.Windows.Forms.Button();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnEdit = new System.Windows.Forms.Button();
			this.grpDisplayed.SuspendLayout();
			this.groupBox1.SuspendLayout();
			this.SuspendLayout();
			// 
			// txtDisplayed
			// 
			this.txtDisplayed.Location = new System.Drawing.Point(8, 24);
			this.txtDisplayed.Name = "txtDisplayed";
			this.txtDisplayed.Size = new System.Drawing.Size(152, 20);
			this.txtDisplayed.TabIndex = 0;
			this.txtDisplayed.Text = "";
			this.txtDisplayed.TextChanged += new System.EventHandler(this.txtDisplayed_TextChanged);
			// 
			// lstDisplayed
			// 
			this.lstDisplayed.Location = new System.Drawing.Point(8, 48);
			this.lstDisplayed.Name = "lstDisplayed";
			this.lstDisplayed.Size = new System.Drawing.Size(152, 173);
			this.lstDisplayed.TabIndex = 1;
			// 
			// btnClose
			// 
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Location = new System.Drawing.Point(357, 248);
			this.btnClose.Name = "btnClose";
			this.btnClose.TabIndex = 2;
			this.btnClose.Text = "Cancel";
			this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
			// 
			// grpDisplayed
			// 
			this.grpDisplayed.Controls.Add(this.lstDisplayed);
			this.grpDisplayed.Controls.Add(this.txtDisplayed);
			this.grpDisplayed.Location = new System.Drawing.Point(264, 8);
			this.grpDisplayed.Name = "grpDisplayed";
			this.grpDisplayed.Size = new System.Drawing.Size(168, 232);
			this.grpDisplayed.TabIndex = 3;
			this.grpDisplayed.TabStop = false;
			this.grpDisplayed.Text = "Selected";
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.txtNot);
			this.groupBox1.Controls.Add(this.lstNot);
			this.groupBox1.Location = new System.Drawing.Point(8, 8);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(168, 232);
			this.groupBox1.TabIndex = 4;
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = "Buffs Available";
			this.txtNot.Location = new System.Drawing.Point(8, 24);
			this.txtNot.Name = "txtNot";
			this.txtNot.Size = new System.Drawing.Size(152, 20);
			this.txtNot.TabIndex = 2;
			this.txtNot.Text = "";
			this.txtNot.TextChanged += new System.EventHandler(this.txtNot_TextChanged);
			// 
			// lstNot
			// 
			this.lstNot.Location = new System.Drawing.Point(8, 48);
			this.lstNot.Name = "lstNot";
			this.lstNot.Size = new System.Drawing.Size(152, 173);
			this.lstNot.Sorted = true;
			this.lstNot.TabIndex = 1;
			// 
			// btnAdd
			// 
			this.btnAdd.Location = new System.Drawing.Point(184, 80);
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.TabIndex = 5;
			this.btnAdd.Text = "Add ->";
			this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
			// 
			// btnRemove
			// 
			this.btnRemove.Location = new System.Drawing.Point(183, 112);
			this.btnRemove.Name = "btnRemove";
			this.btnRemove.TabIndex = 6;
			this.btnRemove.Text = "<-Remove";
			this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(272, 248);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 7;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnEdit
			// 
			this.btnEdit.Location = new System.Drawing.Point(8, 248);
			this.btnEdit.Name = "btnEdit";
			this.btnEdit.TabIndex = 8;
			this.btnEdit.Text = "Edit";
			// 
			// CustomSelectForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(439, 277);
			this.Controls.Add(this.btnEdit);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnRemove);
			this.Controls.Add(this.btnAdd);
			this.Controls.Add(this.groupBox1);
			this.Controls.Add(this.grpDisplayed);
			this.Controls.Add(this.btnClose);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "CustomSelectForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Custom Buff Selector";
			this.Load += new System.EventHandler(this.CustomSelectForm_Load);
			this.grpDisplayed.ResumeLayout(false);
			this.groupBox1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion




		private void txtNot_TextChanged(object sender, System.EventArgs e)
		{
			// FindString returns -1 when no item starts with the text, which clears the selection.
			lstNot.SelectedIndex = lstNot.FindString(txtNot.Text);
		}

		private void btnAdd_Click(object sender, System.EventArgs e)
		{
			// add
			if (lstNot.SelectedItem != null)
			{
				ListItem item = (ListItem) lstNot.SelectedItem;
				
				lstDisplayed.Items.Add(item);
				lstNot.Items.Remove(item);
			}
		}

		private void txtDisplayed_TextChanged(object sender, System.EventArgs e)
		{
			lstDisplayed.SelectedIndex = lstDisplayed.FindString(txtDisplayed.Text);
		}

		public void ReloadSkills()
		{
			lstNot.Items.Clear ();
			// Items already in the selected list, matched by exact name, are left out so that no
			// item shows in both lists.
			foreach (ListItem item in SkillsAvailable.Values)
			{
				if (lstDisplayed.FindStringExact (item.Name) == -1)
				{
					lstNot.Items.Add (item);
				}
			}
		}

		private void CustomSelectForm_Load(object sender, System.EventArgs e)
		{
			// A form that is shown again keeps the lists as the user left them, instead of
			// reloading them from the two collections.
			if (lstNot.Items.Count > 0 || lstDisplayed.Items.Count > 0)
			{
				return;
			}

			foreach ( ListItem item in SkillsAvailable.Values )
			{
				if (!SkillsUsed.ContainsKey (item.Name))
				{
					lstNot.Items.Add (item);
				}
			}

			foreach (ListItem item in SkillsUsed.Values)
			{
				lstDisplayed.Items.Add (item);
			}
		}

		private void btnRemove_Click(object sender, System.EventArgs e)
		{
		// remove
			if (lstDisplayed.SelectedItem != null)
			{
				lstNot.Items.Add (lstDisplayed.SelectedItem);
				lstDisplayed.Items.Remove (lstDisplayed.SelectedItem);
			}
		}

		private void btnClose_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
			this.Close ();
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			skillsUsed.Clear ();
			foreach (ListItem item in lstDisplayed.Items)
			{
				// Hashtable.Add throws on a repeated key, so the selected list must not hold two
				// items with the same Name.
				skillsUsed.Add (item.Name, item);
			}
			this.DialogResult = DialogResult.OK;
			this.Close ();
		}
		public void RemoveItem (string item)
		{
			// Removes at most the first exact match from each list, so the item is dropped
			// whichever list holds it.
			if (lstNot.FindStringExact (item) >= 0)
			{
				lstNot.Items.RemoveAt (lstNot.FindStringExact(item));
			}

			if (lstDisplayed.FindStringExact (item) >= 0)
			{
				lstDisplayed.Items.RemoveAt (lstDisplayed.FindStringExact(item));
			}
		}
	}
}
