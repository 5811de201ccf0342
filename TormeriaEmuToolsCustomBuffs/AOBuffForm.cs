/*
 * Keeps an editable list of nano buff entries and writes it back into the caller's SkillsUsed
 * table on OK. On load, the table's values fill the list, and Remove deletes the selected entry.
 * Add opens a modal ProfNanoForm driven by a new NanoController. Each click of that form's Apply
 * button turns the controller's current nano into an AOBuff and puts it in the list, replacing any
 * entry shown under that nano's name. OK clears and refills the same Hashtable instance keyed by
 * AOBuff.Name; Cancel leaves it untouched.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using Tormeria.EmuTools.Interface.Data;

namespace Tormeria.EmuTools.CustomBuffs
{
	/// <summary>
	/// Summary description for AOBuffForm.
	/// </summary>
	public class AOBuffForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button btnClose;
		private System.Windows.Forms.ListBox lstDisplayed;
		private System.Windows.Forms.GroupBox grpDisplayed;
		private System.Collections.Hashtable skillsUsed 					= new System.Collections.Hashtable();
		private System.Windows.Forms.Button btnAdd;
		private System.Windows.Forms.Button btnRemove;
		public System.Windows.Forms.Button btnOK;

		private NanoController controller;
		private Tormeria.EmuTools.Interface.Data.IDataItemLookup _NanoData = null;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public AOBuffForm()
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
			this.lstDisplayed = new System.Windows.Forms.ListBox();
			this.btnClose = new System.Windows.Forms.Button();
			this.grpDisplayed = new System.Windows.Forms.GroupBox();
			this.btnAdd = new System.Windows.Forms.Button();
			this.btnRemove = new System.Windows.Forms.Button();
			this.btnOK = new System.Windows.Forms.Button();
			this.grpDisplayed.SuspendLayout();
			this.SuspendLayout();
			// 
			// lstDisplayed
			// 
			this.lstDisplayed.Location = new System.Drawing.Point(8, 24);
			this.lstDisplayed.Name = "lstDisplayed";
			this.lstDisplayed.Size = new System.Drawing.Size(152, 199);
			this.lstDisplayed.TabIndex = 1;
			// 
			// btnClose
			// 
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Location = new System.Drawing.Point(104, 248);
			this.btnClose.Name = "btnClose";
			this.btnClose.TabIndex = 2;
			this.btnClose.Text = "Cancel";
			this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
			// 
			// grpDisplayed
			// 
			this.grpDisplayed.Controls.Add(this.lstDisplayed);
			this.grpDisplayed.Location = new System.Drawing.Point(8, 8);
			this.grpDisplayed.Name = "grpDisplayed";
			this.grpDisplayed.Size = new System.Drawing.Size(168, 232);
			this.grpDisplayed.TabIndex = 3;
			this.grpDisplayed.TabStop = false;
			this.grpDisplayed.Text = "Selected Nano\'s";
			// 
			// btnAdd
			// 
			this.btnAdd.Location = new System.Drawing.Point(184, 16);
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.TabIndex = 5;
			this.btnAdd.Text = "Add";
			this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
			// 
			// btnRemove
			// 
			this.btnRemove.Location = new System.Drawing.Point(184, 48);
			this.btnRemove.Name = "btnRemove";
			this.btnRemove.TabIndex = 6;
			this.btnRemove.Text = "Remove";
			this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(16, 248);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 7;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// AOBuffForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(272, 277);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnRemove);
			this.Controls.Add(this.btnAdd);
			this.Controls.Add(this.grpDisplayed);
			this.Controls.Add(this.btnClose);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "AOBuffForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "AO Nano Selector";
			this.Load += new System.EventHandler(this.AOBuffForm_Load);
			this.grpDisplayed.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		private void btnAdd_Click(object sender, System.EventArgs e)
		{
			// The nano directory is the configured "nanodirectory" setting taken relative to
			// CustomBuffPage.WorkingDirectory.
			string configNanoDirectory 			= CustomBuffPage.skillEmulator.ConfigSettings[ "nanodirectory"].Value;
			string fullNanoDirectory			= System.IO.Path.Combine( CustomBuffPage.WorkingDirectory, configNanoDirectory );

			ProfNanoForm nf						= new ProfNanoForm();
			// Each Add replaces the controller field, so btnApply_Click reads the picker opened
			// last; _NanoData is passed in here, so NanoData must be set before Add to reach the
			// picker.
			this.controller = new NanoController(nf, fullNanoDirectory, _NanoData);
			nf.btnApply.Click += new System.EventHandler(this.btnApply_Click);
			nf.ShowDialog(this);
			nf.Dispose();
		}

		private void AOBuffForm_Load(object sender, System.EventArgs e)
		{
			foreach(object buff in this.SkillsUsed.Values)
			{
				this.lstDisplayed.Items.Add(buff);
			}
		}

		private void btnRemove_Click(object sender, System.EventArgs e)
		{
			if(this.lstDisplayed.SelectedItem != null)
			{
				this.lstDisplayed.Items.Remove(this.lstDisplayed.SelectedItem);
			}
		}

		private void btnClose_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
			this.Close();
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			this.skillsUsed.Clear();
			foreach(AOBuff buff in this.lstDisplayed.Items)
			{
				// Hashtable.Add throws if two entries share a Name.
				this.skillsUsed.Add(buff.Name, buff);
			}
			this.DialogResult = DialogResult.OK;
			this.Close();
		}
		public System.Collections.Hashtable SkillsUsed
		{
			get { return skillsUsed; }
			set { skillsUsed = value; }
		}

		private void btnApply_Click(object sender, System.EventArgs e)
		{
			// FindStringExact compares case-insensitively with each entry's display text and gives
			// -1 for no match, so a nano applied twice is replaced rather than listed twice.
			int index = this.lstDisplayed.FindStringExact(this.controller._NanoItem.Name);
			if(index>-1)
			{
				this.lstDisplayed.Items.RemoveAt(index);
			}
			AOBuff buff				= this.controller.CreateAOBuff();
			this.lstDisplayed.Items.Add(buff);
		}
		public Tormeria.EmuTools.Interface.Data.IDataItemLookup NanoData { set { _NanoData = value; } }	

	}
}
