/*
 * Lets the user move ListItem entries between an available list on the left and a search list on
 * the right, then returns the search list as the result. The caller fills SkillsAvailable and
 * SkillsUsed before showing the form. The Load handler splits the entries between the two list
 * boxes. Search rebuilds SkillsUsed from the right-hand list and closes with OK. Close returns
 * Cancel and leaves SkillsUsed unchanged.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Collections;


namespace Tormeria.EmuTools.Implants
{
	public class ClusterSeach : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button btnClose;
		private System.Windows.Forms.ListBox lstDisplayed;
		private System.Windows.Forms.GroupBox grpDisplayed;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.Button btnAdd;
		private System.Windows.Forms.Button btnRemove;
		private System.Windows.Forms.ListBox lstNot;
		private System.Windows.Forms.TextBox txtNot;
		private System.Windows.Forms.TextBox txtDisplayed;
		public System.Windows.Forms.Button btnSearch;

		// don't touch
		private System.ComponentModel.Container components = null;

		// hold the skills: only set outside
		private SortedList skillsAvailable = new SortedList();
		/// <summary>
		/// The caller can supply this table through SkillsUsed. Search clears and refills this same
		/// object, so the caller's own table changes in place.
		/// </summary>
		private Hashtable skillsUsed = new Hashtable();
		public System.Windows.Forms.CheckBox chkReplace;

		public ClusterSeach()
		{
			InitializeComponent();
		}

		// truly property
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

		// truly property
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

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if ( components != null )
					components.Dispose();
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
			this.txtDisplayed = new System.Windows.Forms.TextBox();
			this.lstDisplayed = new System.Windows.Forms.ListBox();
			this.btnClose = new System.Windows.Forms.Button();
			this.grpDisplayed = new System.Windows.Forms.GroupBox();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.txtNot = new System.Windows.Forms.TextBox();
			this.lstNot = new System.Windows.Forms.ListBox();
			this.btnAdd = new System.Windows.Forms.Button();
			this.btnRemove = new System.Windows.Forms.Button();
			this.btnSearch = new System.Windows.Forms.Button();
			this.chkReplace = new System.Windows.Forms.CheckBox();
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
			this.btnClose.Text = "Close";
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
			this.grpDisplayed.Text = "Search For";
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
			this.groupBox1.Text = "Clusters";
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
			// btnSearch
			// 
			this.btnSearch.Location = new System.Drawing.Point(272, 248);
			this.btnSearch.Name = "btnSearch";
			this.btnSearch.TabIndex = 7;
			this.btnSearch.Text = "Search";
			this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
			// 
			// chkReplace
			// 
			this.chkReplace.Location = new System.Drawing.Point(8, 248);
			this.chkReplace.Name = "chkReplace";
			this.chkReplace.Size = new System.Drawing.Size(240, 24);
			this.chkReplace.TabIndex = 8;
			this.chkReplace.Text = "Replace exisiting clusters";
			// 
			// ClusterSeach
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(439, 277);
			this.Controls.Add(this.chkReplace);
			this.Controls.Add(this.btnSearch);
			this.Controls.Add(this.btnRemove);
			this.Controls.Add(this.btnAdd);
			this.Controls.Add(this.groupBox1);
			this.Controls.Add(this.grpDisplayed);
			this.Controls.Add(this.btnClose);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ClusterSeach";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "My Skills Display Utility";
			this.Load += new System.EventHandler(this.ClusterSeach_Load);
			this.grpDisplayed.ResumeLayout(false);
			this.groupBox1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		private void txtNot_TextChanged(object sender, System.EventArgs e)
		{
			// FindString does a prefix match; with no match it returns -1, which clears the
			// selection.
			lstNot.SelectedIndex = lstNot.FindString(txtNot.Text);
		}

		private void btnAdd_Click(object sender, System.EventArgs e)
		{
			if(lstNot.SelectedItem != null)
			{
				ListItem li = (ListItem)lstNot.SelectedItem;
				lstDisplayed.Items.Add(li);
				// Adding before removing keeps a reference to the item while it is moved.
				lstNot.Items.Remove(li);
			}
		}

		private void txtDisplayed_TextChanged(object sender, System.EventArgs e)
		{
			lstDisplayed.SelectedIndex = lstDisplayed.FindString(txtDisplayed.Text);
		}

		private void ClusterSeach_Load(object sender, System.EventArgs e)
		{
			// don't load if already loaded
			if(lstNot.Items.Count > 0 || lstDisplayed.Items.Count > 0)
				return;

			// Entries whose Name is already a key in SkillsUsed start on the right-hand side
			// instead.
			foreach(ListItem li in SkillsAvailable.Values)
			{
				
				if(!SkillsUsed.ContainsKey(li.Name))
				{
					lstNot.Items.Add(li);
				}
			}

			foreach(ListItem li in SkillsUsed.Values)
			{
				lstDisplayed.Items.Add(li);
			}
		}

		private void btnRemove_Click(object sender, System.EventArgs e)
		{
			if(lstDisplayed.SelectedItem != null)
			{
				// lstNot is sorted, so a returned item goes back into alphabetical position.
				lstNot.Items.Add(lstDisplayed.SelectedItem);
				lstDisplayed.Items.Remove(lstDisplayed.SelectedItem);
			}
		}

		private void btnClose_Click(object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
			Close();
		}

		private void btnSearch_Click(object sender, System.EventArgs e)
		{
			// Clearing first makes the table hold exactly the right-hand list.
			skillsUsed.Clear();

			foreach(ListItem li in lstDisplayed.Items)
			{				
				// Keyed by Name, as Load looks the entries up; the names are unique, being the
				// keys of SkillsAvailable.
				skillsUsed.Add(li.Name, li );
			}

			DialogResult = DialogResult.OK;
			Close();	
		}
	}
}
