/*
 * Asks for search text and an operator: index 0 is contains, 1 starts with and 2 ends with. The
 * constructor selects contains after the items exist, and OK or Cancel set the dialog result the
 * caller checks.
 */
using System.Windows.Forms;

namespace Tormeria.EmuTools.Armor
{
	/// <summary>
	/// Asks for the text to search the armor slots for, how to match it, and whether slots that
	/// already hold an item are replaced.
	/// </summary>
	public class SearchForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label label1;
		public System.Windows.Forms.ComboBox cbOperator;
		public System.Windows.Forms.TextBox txtSearchFor;
		public System.Windows.Forms.CheckBox chkReplace;
		public System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;

		public SearchForm()
		{
			InitializeComponent();
			cbOperator.SelectedIndex = 0;
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.cbOperator = new System.Windows.Forms.ComboBox();
			this.txtSearchFor = new System.Windows.Forms.TextBox();
			this.chkReplace = new System.Windows.Forms.CheckBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			//
			// label1
			//
			this.label1.Location = new System.Drawing.Point(8, 11);
			this.label1.Size = new System.Drawing.Size(56, 16);
			this.label1.Text = "Item name";
			//
			// cbOperator
			//
			this.cbOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbOperator.Items.AddRange(new object[] { "contains", "starts with", "ends with" });
			this.cbOperator.Location = new System.Drawing.Point(72, 8);
			this.cbOperator.Name = "cbOperator";
			this.cbOperator.Size = new System.Drawing.Size(96, 21);
			//
			// txtSearchFor
			//
			this.txtSearchFor.Location = new System.Drawing.Point(176, 8);
			this.txtSearchFor.Name = "txtSearchFor";
			this.txtSearchFor.Size = new System.Drawing.Size(176, 20);
			//
			// chkReplace
			//
			this.chkReplace.Location = new System.Drawing.Point(8, 40);
			this.chkReplace.Name = "chkReplace";
			this.chkReplace.Size = new System.Drawing.Size(240, 20);
			this.chkReplace.Text = "Replace items already selected";
			//
			// btnOK
			//
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Location = new System.Drawing.Point(208, 72);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(68, 23);
			this.btnOK.Text = "OK";
			//
			// btnCancel
			//
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(284, 72);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(68, 23);
			this.btnCancel.Text = "Cancel";
			//
			// SearchForm
			//
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(360, 104);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
				this.label1, this.cbOperator, this.txtSearchFor, this.chkReplace, this.btnOK, this.btnCancel});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "SearchForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Search";
			this.ResumeLayout(false);
		}
		#endregion
	}
}
