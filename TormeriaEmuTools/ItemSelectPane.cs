/*
 * Wraps one inner pane inside an auto-scrolling user control and passes clearing, adding entries,
 * rendering and the min/max and focus-outline options straight through to it. Focus events from
 * the inner pane are raised again with the inner sender unchanged, so subscribers see the entry,
 * not this wrapper. Resizing keeps the inner pane 17 pixels shorter than this control.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Tormeria.EmuTools
{
	public class ItemSelectPane : System.Windows.Forms.UserControl
	{
		private Tormeria.EmuTools.ItemSelectInnerPane itemSelectInnerPane1;
		public event EventHandler ItemGotFocus;
		public event EventHandler ItemLostFocus;

		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public ItemSelectPane()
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

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.itemSelectInnerPane1 = new Tormeria.EmuTools.ItemSelectInnerPane();
			this.SuspendLayout();
			// 
			// itemSelectInnerPane1
			// 
			this.itemSelectInnerPane1.Location = new System.Drawing.Point(0, 0);
			this.itemSelectInnerPane1.Name = "itemSelectInnerPane1";
			this.itemSelectInnerPane1.Size = new System.Drawing.Size(144, 63);
			this.itemSelectInnerPane1.TabIndex = 0;
			this.itemSelectInnerPane1.ItemGotFocus += new System.EventHandler(this.itemSelectInnerPane1_ItemGotFocus);
			this.itemSelectInnerPane1.ItemLostFocus += new System.EventHandler(this.itemSelectInnerPane1_ItemLostFocus);
			// 
			// ItemSelectPane
			// 
			this.AutoScroll = true;
			this.Controls.Add(this.itemSelectInnerPane1);
			this.Name = "ItemSelectPane";
			this.Size = new System.Drawing.Size(144, 80);
			this.Resize += new System.EventHandler(this.ItemSelectPane_Resize);
			this.ResumeLayout(false);

		}
		#endregion
		public void Clear()
		{
			itemSelectInnerPane1.Clear();
		}

		/// <summary>
		/// The value object and its editable flag reach the inner pane unchanged.
		/// </summary>
		public void Add(IDataManipulator manip, bool editable)
		{
			itemSelectInnerPane1.Add(manip,editable);
		}

		public bool MinMax
		{
			get {return itemSelectInnerPane1.MinMax;}
			set {itemSelectInnerPane1.MinMax=value;}
		}

		public void Render()
		{
			itemSelectInnerPane1.Render();
		}

		private void ItemSelectPane_Resize(object sender, System.EventArgs e)
		{
			// With the designer size of 80 this gives 63, the inner pane's own designer height.
			itemSelectInnerPane1.Height = Height-17;
		}

		private void itemSelectInnerPane1_ItemGotFocus(object sender, System.EventArgs e)
		{
			// Skipped when nothing subscribes, which avoids invoking a null delegate.
			if(ItemGotFocus!=null)
				ItemGotFocus(sender,e);
		}

		private void itemSelectInnerPane1_ItemLostFocus(object sender, System.EventArgs e)
		{
			if(ItemLostFocus!=null)
				ItemLostFocus(sender,e);
		}

		/// <summary>
		/// This property has no getter.
		/// </summary>
		public bool ShowFocusRect
		{
			set {itemSelectInnerPane1.ShowFocusRect=value;}
		}

	}
}
