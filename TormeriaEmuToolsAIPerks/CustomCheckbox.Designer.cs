using System.Windows.Forms;
using System.Drawing;
namespace Tormeria.EmuTools.AIPerks {
partial class CustomCheckbox
{
	/// <summary> 
	/// Required designer variable.
	/// </summary>
	private System.ComponentModel.IContainer components = null;

	/// <summary> 
	/// Clean up any resources being used.
	/// </summary>
	protected override void Dispose(bool disposing)
	{
		if (disposing && (components != null))
		{
			components.Dispose();
		}
		base.Dispose(disposing);
	}

	#region Component Designer generated code

	/// <summary> 
	/// Required method for Designer support - do not modify 
	/// the contents of this method with the code editor.
	/// </summary>
	private void InitializeComponent()
	{
        this.components = new System.ComponentModel.Container();
        this.checkBox1 = new System.Windows.Forms.CheckBox();
        this.lblText = new System.Windows.Forms.Label();
        this.tip = new System.Windows.Forms.ToolTip(components);
        this.SuspendLayout();
        // 
        // checkBox1
        // 
        this.checkBox1.Anchor = ((AnchorStyles)(((AnchorStyles.Top
                    | AnchorStyles.Bottom)
                    | AnchorStyles.Left)));
        this.checkBox1.Location = new System.Drawing.Point(1, 1);
        this.checkBox1.Name = "checkBox1";
        this.checkBox1.Size = new System.Drawing.Size(16, 22);
        this.checkBox1.TabIndex = 0;
        // 
        // lblText
        // 
        this.lblText.Anchor = ((AnchorStyles)((((AnchorStyles.Top
                    | AnchorStyles.Bottom)
                    | AnchorStyles.Left)
                    | AnchorStyles.Right)));
        this.lblText.Location = new System.Drawing.Point(32, 1);
        this.lblText.Name = "lblText";
        this.lblText.Size = new System.Drawing.Size(224, 22);
        this.lblText.TabIndex = 1;
        this.lblText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
        this.lblText.Click += new System.EventHandler(this.lblText_Click);
        this.lblText.DoubleClick += new System.EventHandler(this.lblText_DoubleClick);
        // 
        // CustomCheckbox
        // 
        this.Controls.Add(this.lblText);
        this.Controls.Add(this.checkBox1);
        this.Name = "CustomCheckbox";
        this.Size = new System.Drawing.Size(264, 24);
            this.ResumeLayout(false);

    }
	#endregion
	
	public CheckBox checkBox1;
	public Label lblText;
	public ToolTip tip;
}	
}
