using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Tormeria.EmuTools.Interface;
using Tormeria.EmuTools.Interface.Addin;
using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Index;

namespace Tormeria.EmuTools.Equipment
{
	/// <summary>
	/// Item select control.
	/// </summary>
	public class ArmorItem : UserControl
	{
		/// <summary>
		/// FocusManager event handler used in ArmorItem.
		/// </summary>
		private class FocusManager
		{
			private ArmorItem item;

			/// <summary>
			/// Construct an FocusManager to use with ArmorItem.
			/// </summary>
			/// <param name="item">ArmorItem to focus manage.</param>
			public FocusManager (ArmorItem item)
			{
				this.item = item;
			}

			/// <summary>
			/// Add an child to manage.
			/// </summary>
			/// <param name="control">Child.</param>
			public void Add (Control control)
			{
				control.GotFocus += new EventHandler (control_GotFocus);
				control.LostFocus += new EventHandler (control_LostFocus);
				if (control is Label || control is Panel)
				{
					control.Click += new EventHandler (control_Click);
				}
			}

			private void control_GotFocus(object sender, EventArgs e)
			{
				item.OnGotFocus (e);
			}

			private void control_LostFocus(object sender, EventArgs e)
			{
				item.OnLostFocus (e);
			}

			private void control_Click(object sender, EventArgs e)
			{
				if (!item.Focused)
					item.Focus ();
			}

			private void FocusManager_SelectedIndexChanged(object sender, EventArgs e)
			{
				if (((Control)sender).Focused)
				{
					item.OnGotFocus (e);
				}
			}

			private void FocusManager_Click(object sender, EventArgs e)
			{
				item.OnGotFocus (e);
			}
		}

		/// <summary>
		/// OnInfo event. Frame occurs every time this control looses focus.
		/// </summary>
		public event InfoEventHandler OnInfo;

		/// <summary>
		/// OnItemChange event. Occurres whenever the data item or ql of this selection changes.
		/// </summary>
		public event EventHandler OnItemChange;

		private FocusManager focusManager;

		private System.Windows.Forms.ComboBox cbItems;
		private System.Windows.Forms.Label lblSlot;
		private ItemSelectEx selQL;
		private System.Windows.Forms.ToolTip tip;
		private System.ComponentModel.IContainer components;

		private QLManipulator QL = new QLManipulator ();
		private IIndexItemSlot itemSlot = null;
		private IDataItemLookup itemLookup = null;
		private IDataItem dataItem = null;
		private IItemQL itemQL = null;

		private bool focus = false;

		/// <summary>
		/// Constructs an ArmorItem.
		/// </summary>
		public ArmorItem ()
		{
			InitializeComponent ();

			cbItems.MouseLeave += new EventHandler (control_MouseLeave);
			cbItems.MouseMove += new MouseEventHandler (control_MouseMove);
			lblSlot.MouseLeave += new EventHandler (control_MouseLeave);
			lblSlot.MouseMove += new MouseEventHandler (control_MouseMove);
			selQL.MouseLeave += new EventHandler (control_MouseLeave);
			selQL.MouseMove += new MouseEventHandler (control_MouseMove);

			focusManager = new FocusManager (this);
			focusManager.Add (cbItems);
			focusManager.Add (lblSlot);
			focusManager.Add (selQL);

			QL.Name = "QL";
			QL.min=0;
			QL.max=0;
			QL.Value=0;
			selQL.SetData (QL);
			QL.OnDataChanged+=new EventHandler(QL_OnDataChanged);
		}

		/// <summary>
		/// Free any resources in use.
		/// </summary>
		/// <param name="disposing">True if managed resources should be disposed, false otherwise.</param>
		protected override void Dispose (bool disposing)
		{
			if (disposing)
			{
				if (components != null) 
				{
					components.Dispose ();
				}
			}
			base.Dispose (disposing);
		}

		/// <summary>
		/// Clears the selection. NOTE: Call this function when the index is changed.
		/// </summary>
		public void Clear ()
		{
			cbItems.SelectedIndex = 0;
		}

		/// <summary>
		/// Gets or sets the index slot of this selection.
		/// </summary>
		public IIndexItemSlot ItemSlot
		{
			get { return itemSlot; }
			set
			{
				itemSlot = value;
				OnChangeSlot ();
			}
		}

		/// <summary>
		/// Sets the item lookup.
		/// </summary>
		public IDataItemLookup ItemLookup
		{
			set { itemLookup = value; }
		}

		/// <summary>
		/// Gets the slot of this selection.
		/// </summary>
		public string Slot
		{
			get { return itemSlot.Slot; }
		}

		private void OnChangeSlot ()
		{
			// Had to do this because UC is sometimes used in a dragdrop build phase.
			if (ItemSlot == null)
				return;

			System.Collections.ArrayList items = new System.Collections.ArrayList ();
			items.Add (new ListItemString ("None selected...", string.Empty));
			for (int i = 0; i < ItemSlot.Count; i++)
			{
				IIndexItemGroup group = ItemSlot [i];
				if (items.Count > 0)
					items.Add (new ListItemString ("-----------------------------", string.Empty));

				System.Collections.SortedList groupItems = new System.Collections.SortedList ();
				for (int ii = 0; ii < group.Count; ii++)
				{
					groupItems.Add (group [ii].Name, new ListItemString (group [ii].Name, group [ii].Name));
				}
				items.AddRange(groupItems.Values);
			}

			cbItems.DataSource = null;
			cbItems.DataSource = items;
			lblSlot.Text = ItemSlot.Slot;
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent ()
		{
			this.components = new System.ComponentModel.Container ();
			this.lblSlot = new System.Windows.Forms.Label ();
			this.cbItems = new System.Windows.Forms.ComboBox ();
			this.selQL = new ItemSelectEx ();
			this.tip = new System.Windows.Forms.ToolTip (this.components);
			this.SuspendLayout ();
			// 
			// lblSlot
			// 
			this.lblSlot.Location = new System.Drawing.Point (1, 1);
			this.lblSlot.Name = "lblSlot";
			this.lblSlot.Size = new System.Drawing.Size (88, 22);
			this.lblSlot.TabIndex = 0;
			this.lblSlot.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// cbItems
			// 
			this.cbItems.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbItems.Location = new System.Drawing.Point (90, 1);
			this.cbItems.Name = "cbItems";
			this.cbItems.Size = new System.Drawing.Size (446, 21);
			this.cbItems.TabIndex = 1;
			this.cbItems.Click += new System.EventHandler (this.cbItems_Click);
			this.cbItems.SelectedIndexChanged += new System.EventHandler (this.cbItems_SelectedIndexChanged);
			// 
			// selQL
			// 
			this.selQL.EditWidth = 42;
			this.selQL.LabelWidth = 26;
			this.selQL.Location = new System.Drawing.Point (540, 1);
			this.selQL.MaxVisible = true;
			this.selQL.MinVisible = true;
			this.selQL.Name = "selQL";
			this.selQL.ShowFocus = false;
			this.selQL.Size = new System.Drawing.Size (136, 22);
			this.selQL.TabIndex = 2;
			// 
			// ArmorItem
			// 
			this.Controls.Add (this.selQL);
			this.Controls.Add (this.cbItems);
			this.Controls.Add (this.lblSlot);
			this.Name = "ArmorItem";
			this.Size = new System.Drawing.Size (688, 24);
			this.ResumeLayout (false);

		}
		#endregion

		private void control_MouseLeave(object sender, EventArgs e)
		{
			tip.SetToolTip ((Control)sender, string.Empty);
		}

		private void control_MouseMove(object sender, MouseEventArgs e)
		{
			// check if the current item is 'valid'
			if (dataItem != null && itemQL != null && itemSlot != null)
				tip.SetToolTip((Control)sender, DataItemParser.ParseDataItem (dataItem, itemQL, itemSlot));
			else
				tip.SetToolTip((Control)sender, string.Empty);
		}

		private void RaiseInfoEvent (string text)
		{
			if (OnInfo != null)
				OnInfo (text);
		}

		private void cbItems_SelectedIndexChanged(object sender, EventArgs e)
		{
			SelectItem ();
		}

		/// <summary>
		/// Gets the selected data item.
		/// </summary>
		public IDataItem SelectedItem
		{
			get { return dataItem; }
		}

		/// <summary>
		/// Gets the selected item's ql data.
		/// </summary>
		public IItemQL SelectedQL
		{
			get { return itemQL; }
		}

		private void SelectItem ()
		{
			dataItem = null;
			if (cbItems.SelectedIndex >= 0)
			{
				ListItemString i = (ListItemString)cbItems.SelectedItem;
				if (i.Value != string.Empty)
				{
					dataItem = itemLookup.FindItem (i.Value);
				}
			}
			if (dataItem != null)
			{
				QL.min = dataItem.MinQL;
				QL.max = dataItem.MaxQL;

				int q = int.Parse (QL.Value.ToString ());

				// check if new item is good to the currrent ql
				if (q < dataItem.QLs [0].QL)
					QL.Value = dataItem.QLs [0].QL;
				else if (q > dataItem.QLs [dataItem.QLs.Count () - 1].QL)
					QL.Value = dataItem.QLs [dataItem.QLs.Count () - 1].QL;
				else
				{
					// just set the item ql
					SetItemQL();
				}
			}
			else
			{
				QL.min = 0;
				QL.max = 0;
				QL.Value = 0;
			}
			if (OnItemChange != null)
				OnItemChange (this, new EventArgs ());
		}

		private void QL_OnDataChanged(object sender, EventArgs e)
		{
			SetItemQL ();
		}

		/// <summary>
		/// Finds a data item in this selection that ends with the 
		/// given string and selects it if found.
		/// </summary>
		/// <param name="endsWith">Item ends with string.</param>
		public void FindFromEnd (string endsWith)
		{
			foreach (ListItemString li in cbItems.Items)
			{
				if (li.Name.EndsWith (endsWith))
				{
					cbItems.SelectedItem = li;
					break;
				}
			}
		}

		/// <summary>
		/// Finds a data item in this selection that contains the 
		/// given string and selects it if found.
		/// </summary>
		/// <param name="contains">Item contains string.</param>
		public void FindContains(string contains)
		{
			foreach (ListItemString li in cbItems.Items)
			{
				if (li.Name.IndexOf (contains) >= 0)
				{
					cbItems.SelectedItem = li;
					break;
				}
			}
		}

		/// <summary>
		/// Finds an item by a starting string and other 
		/// contained strings.
		/// </summary>
		/// <param name="startsWith">Item starts with.</param>
		/// <param name="contains">Item contains any of these strings.</param>
		public void Find(string startsWith, params string[] contains)
		{
			bool pass = false;
			foreach (ListItemString li in cbItems.Items)
			{
				// check for start
				if (li.Name.StartsWith (startsWith))
				{
					pass = true;
					if (contains.Length > 0)
					{
						foreach (string s in contains)
						{
							if (li.Name.IndexOf (s) == -1)
							{
								pass = false;
							}
						}
					}
				}
				if(pass)
				{
					cbItems.SelectedItem = li;
					break;
				}
			}
		}

		/// <summary>
		/// Set QL value manually.
		/// </summary>
		public void SetQL(int ql)
		{
			QL.Value = ql;
		}

		private void SetItemQL ()
		{
			if (dataItem == null)
			{
				itemQL = null;
				return;
			}

			int q = int.Parse (QL.Value.ToString ());

			IDataItem item = dataItem.InteropolateItem (q);

			if (item.Name != dataItem.Name)
			{
				cbItems.SelectedIndex = cbItems.FindStringExact (item.Name);
				QL.Value = q;
			}
			else
			{
				itemQL = item.QLs [0];

				if (focus)
					OnGotFocus (new EventArgs ());

				if (OnItemChange != null)
					OnItemChange (this, new EventArgs ());
			}
		}

		/// <summary>
		/// Raises the Paint event.
		/// </summary>
		/// <param name="e">A PaintEventArgs that contains the event data.</param>
		protected override void OnPaint (PaintEventArgs e)
		{
			base.OnPaint (e);
			if (focus)
				DrawFocusRect (e.Graphics);
		}

		private void DrawFocusRect()
		{
			Graphics g = CreateGraphics ();
			DrawFocusRect (g);
			g.Dispose ();
		}

		private void DrawFocusRect(Graphics g)
		{
			Pen p = new Pen (Color.Black, 1);
			p.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash;
			Rectangle r = this.ClientRectangle;
			r.Width-=1;
			r.Height-=1;
			g.DrawRectangle (p, r);
			p.Dispose ();
		}

		/// <summary>
		/// Raises the GotFocus event.
		/// </summary>
		/// <param name="e">A EventArgs that contains the event data.</param>
		protected override void OnGotFocus (EventArgs e)
		{
			focus=true;
			DrawFocusRect ();
			// check if the current item is 'valid'
			if (dataItem != null && itemQL != null && itemSlot != null)
				RaiseInfoEvent (DataItemParser.ParseDataItem (dataItem, itemQL, itemSlot));
			
			base.OnGotFocus (e);
		}

		/// <summary>
		/// Raises the LostFocus event.
		/// </summary>
		/// <param name="e">A EventArgs that contains the event data.</param>
		protected override void OnLostFocus (EventArgs e)
		{
			focus = false;
			this.Invalidate ();
			RaiseInfoEvent (string.Empty);
			base.OnLostFocus (e);
		}
		
		/// <summary>
		/// Lookup for an extended item that has been loaded, such as dropped item.
		/// </summary>
		/// <param name="name">Name of the item.</param>
		public void Lookup (string name)
		{
			cbItems.DataSource = null;

			if (cbItems.Items.Count == 0)
				cbItems.Items.Add (new ListItemString ("None selected...", string.Empty));

			ListItemString li = new ListItemString (name, name);
			cbItems.Items.Add (li);
			cbItems.SelectedItem = li;
			SelectItem ();
		}

		private void cbItems_Click(object sender, EventArgs e)
		{
			tip.SetToolTip ((Control) sender, string.Empty);
		}
	}
} // ArmorItem.cs
