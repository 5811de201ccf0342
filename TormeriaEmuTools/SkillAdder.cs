/*
 * Lets the user split skill buff items between an available list and a selected list, then writes
 * the selection back into the caller's table. The caller fills SkillsAvailable and SkillsUsed
 * before showing the dialog. On load, every available item not already keyed in SkillsUsed goes
 * into the left list, and every SkillsUsed value goes into the right one. Add and Remove move the
 * same ListItem objects between the two ListBoxes, and the text boxes jump the selection to the
 * first prefix match. OK clears and refills the SkillsUsed Hashtable in place, so the caller's own
 * table changes; Cancel leaves it as it was.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using Tormeria.EmuTools.Interface.Data;


namespace Tormeria.EmuTools
{
	/// <summary>
	/// Summary description for SkillAdder.
	/// </summary>
	public class SkillAdder : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button btnClose;
		private System.Windows.Forms.ListBox lstDisplayed;
		private System.Windows.Forms.GroupBox grpDisplayed;
		/// <summary>
		/// Only this list's values are read, in key order, to fill the available list on load.
		/// </summary>
		private System.Collections.SortedList skillsAvailable				= new System.Collections.SortedList();
		private System.Collections.Hashtable skillsUsed 					= new System.Collections.Hashtable();
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.Button btnAdd;
		private System.Windows.Forms.Button btnRemove;
		private System.Windows.Forms.ListBox lstNot;
		public System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.TextBox txtNot;
		private System.Windows.Forms.TextBox txtDisplayed;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public SkillAdder()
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
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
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
			this.grpDisplayed.Text = "Selected Skills";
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
			this.groupBox1.Text = "Skills Available";
			// 
			// txtNot
			// 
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
			// SkillAdder
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(439, 277);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnRemove);
			this.Controls.Add(this.btnAdd);
			this.Controls.Add(this.groupBox1);
			this.Controls.Add(this.grpDisplayed);
			this.Controls.Add(this.btnClose);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "SkillAdder";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Individual Buff Selector";
			this.Load += new System.EventHandler(this.SkillAdder_Load);
			this.grpDisplayed.ResumeLayout(false);
			this.groupBox1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		private void txtNot_TextChanged(object sender, System.EventArgs e)
		{
			// FindString does a case-insensitive prefix match and gives -1 when nothing matches,
			// which clears the selection.
			this.lstNot.SelectedIndex = lstNot.FindString(txtNot.Text);
		}

		private void btnAdd_Click(object sender, System.EventArgs e)
		{
			if(this.lstNot.SelectedItem!=null)
			{
				ListItem item = (ListItem)this.lstNot.SelectedItem;
				this.lstDisplayed.Items.Add(item);
				this.lstNot.Items.Remove(item);
			}
		}

		private void txtDisplayed_TextChanged(object sender, System.EventArgs e)
		{
			this.lstDisplayed.SelectedIndex = this.lstDisplayed.FindString(this.txtDisplayed.Text);
		}

		private void SkillAdder_Load(object sender, System.EventArgs e)
		{
			// Returns early when either list already has items, so showing the same form instance
			// again keeps the earlier moves and does not add every item twice.
			if(this.lstNot.Items.Count>0||this.lstDisplayed.Items.Count>0) return;
			foreach(ListItem item in this.SkillsAvailable.Values)
			{
				// An available item is left out when its Name is a key of SkillsUsed.
				if(!this.SkillsUsed.ContainsKey(item.Name))
				{
					this.lstNot.Items.Add(item);
				}
			}
			foreach(ListItem item in this.SkillsUsed.Values)
			{
				this.lstDisplayed.Items.Add(item);
			}
		}

		private void btnRemove_Click(object sender, System.EventArgs e)
		{
			if(this.lstDisplayed.SelectedItem != null)
			{
				// The item is added to lstNot before it leaves lstDisplayed, because removing it
				// first would make SelectedItem null; lstNot is sorted, so the item returns in
				// name order.
				this.lstNot.Items.Add(this.lstDisplayed.SelectedItem);
				this.lstDisplayed.Items.Remove(this.lstDisplayed.SelectedItem);
			}
		}
		public System.Collections.SortedList SkillsAvailable
		{
			get { return skillsAvailable; }
			set { skillsAvailable = value; }
		}
		public System.Collections.Hashtable SkillsUsed
		{
			get { return skillsUsed; }
			set { skillsUsed = value; }
		}

		private void btnClose_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
			this.Close();
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			this.skillsUsed.Clear();
			foreach(ListItem item in this.lstDisplayed.Items)
			{
				// Keys are each item's Value; two items with an equal Value make Hashtable.Add
				// throw.
				this.skillsUsed.Add(item.Value, item);
			}
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
	}
}
