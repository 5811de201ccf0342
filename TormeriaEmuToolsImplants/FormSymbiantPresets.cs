/*
 * Lets the user pick a symbiant preset and a quality level between 1 and 300, and raises Apply for
 * listeners to act on. Listeners read the choice through the public cbSymbiants and ql fields.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Tormeria.EmuTools.Implants
{
	public class FormSymbiantPresets : System.Windows.Forms.Form
	{
		public System.Windows.Forms.ComboBox cbSymbiants;
		private System.Windows.Forms.Button btnApply;
		private System.Windows.Forms.Button btnClose;
		ItemSelectEx sel;
        
		private System.ComponentModel.Container components = null;
		public QLManipulator ql;
		public FormSymbiantPresets()
		{		
			InitializeComponent();
			// Index 0 is the "Please select" placeholder. It is set before the handler is
			// attached, so Apply stays disabled as the designer left it.
			cbSymbiants.SelectedIndex = 0;

			cbSymbiants.SelectedIndexChanged += new EventHandler( cbSymbiants_SelectedIndexChanged );

			// sel edits this object, so ql.Value holds the chosen QL when Apply fires.
			ql = new QLManipulator();

			ql.min = 1;
			ql.max = 300;
			ql.Value = 1;
			ql.StepIncrement = 1;
			ql.Name = "this or nearest lower QL";
			sel.SetData( ql );			
		}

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
		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.cbSymbiants = new System.Windows.Forms.ComboBox();
			this.sel = new ItemSelectEx();
			this.btnApply = new System.Windows.Forms.Button();
			this.btnClose = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// cbSymbiants
			// 
			this.cbSymbiants.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbSymbiants.Items.AddRange(new object[] {
															 "Please select.....",
															 "Artillery Unit Aban",
															 "Control Unit Aban",
															 "Extermination Unit Aban",
															 "Infantry Unit Aban",
															 "Support Unit Aban"});
			this.cbSymbiants.Location = new System.Drawing.Point(8, 16);
			this.cbSymbiants.Name = "cbSymbiants";
			this.cbSymbiants.Size = new System.Drawing.Size(264, 21);
			this.cbSymbiants.TabIndex = 0;
			// 
			// sel
			// 
			this.sel.EditWidth = 42;
			this.sel.LabelWidth = 132;
			this.sel.Location = new System.Drawing.Point(280, 16);
			this.sel.MaxVisible = false;
			this.sel.MinVisible = false;
			this.sel.Name = "sel";
			this.sel.ShowFocus = false;
			this.sel.Size = new System.Drawing.Size(208, 22);
			this.sel.TabIndex = 1;
			// 
			// btnApply
			// 
			this.btnApply.Enabled = false;
			this.btnApply.Location = new System.Drawing.Point(272, 56);
			this.btnApply.Name = "btnApply";
			this.btnApply.TabIndex = 2;
			this.btnApply.Text = "Apply";
			this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
			// 
			// btnClose
			// 
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Location = new System.Drawing.Point(352, 56);
			this.btnClose.Name = "btnClose";
			this.btnClose.TabIndex = 3;
			this.btnClose.Text = "Close";
			// 
			// FormSymbiantPresets
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(498, 94);
			this.Controls.Add(this.btnClose);
			this.Controls.Add(this.btnApply);
			this.Controls.Add(this.sel);
			this.Controls.Add(this.cbSymbiants);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FormSymbiantPresets";
			this.ShowInTaskbar = false;
			this.Text = "Select Symbiant Preset";
			this.ResumeLayout(false);

		}
		#endregion

		private void cbSymbiants_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Apply is enabled only for a real preset, never the placeholder.
			if(cbSymbiants.SelectedIndex > 0)
			{
				btnApply.Enabled = true;
			}
			else
			{
				btnApply.Enabled = false;
			}
		}

		public event EventHandler Apply;

		protected virtual void OnApply()
		{
			if(Apply != null)
				Apply(this, new EventArgs());
		}


		private void btnApply_Click(object sender, EventArgs e)
		{
			// Listeners run before the form closes, while its fields are still readable.
			OnApply();
			Close();
		}

	}
}
