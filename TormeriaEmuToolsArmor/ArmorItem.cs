/*
 * A one-row editor for a single armor slot, made of a label showing the slot name, a drop-down of
 * the slot's items and a quality-level selector. Assigning ItemSlot fills the drop-down. Choosing
 * an entry looks the item up through ItemLookup, keeps the QL inside that item's QL range, and
 * builds the interpolated IItemQL. It then raises OnItemChange, and OnInfo while focused, with
 * text from DataItemParser. FocusManager relays the child controls' focus events to the control
 * itself, so the whole row gains and loses focus as one unit.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Tormeria.EmuTools.Interface.Addin;
using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Event;
using Tormeria.EmuTools.Interface.Index;
using Tormeria.EmuTools.Tools.Data;

namespace Tormeria.EmuTools.Armor
{
	public class ArmorItem : UserControl
	{
		/// <summary>
		/// Current quality level; SelectItem sets min and max to the selected item's QL range, and
		/// every data change re-runs SetItemQL through QL_OnDataChanged.
		/// </summary>
		private QLManipulator QL = new QLManipulator();
		private IIndexItemSlot itemSlot = null;
		private IDataItemLookup itemLookup = null;
		/// <summary>
		/// True while this control or a child registered with focusManager has focus; it decides
		/// whether the dashed rectangle is painted and whether changes re-raise OnInfo.
		/// </summary>
		private bool focus = false;
		private IDataItem dataItem = null;
		private IItemQL itemQL = null;
		private ComboBox cbItems;
		private Label lblSlot;
		private ItemSelectEx selQL;
		private System.ComponentModel.IContainer components;
		private ToolTip tip;
		private InfoEventHandler	onInfo;
		public event InfoEventHandler OnInfo
		{
			add{ onInfo += value; }
			remove{ onInfo -= value; }
		}
		private EventHandler		onItemChange = null;
		public event EventHandler OnItemChange
		{
			add{ onItemChange += value; }
			remove{ onItemChange -= value; }
		}
		public ArmorItem()
		{
			InitializeComponent();
			focusManager = new FocusManager(this);	
			cbItems.MouseLeave += new EventHandler(btnReqs_MouseLeave);
			cbItems.MouseMove += new MouseEventHandler(btnReqs_MouseMove);
			this.MouseLeave += new EventHandler(btnReqs_MouseLeave);
			this.MouseMove += new MouseEventHandler(btnReqs_MouseMove);			
			lblSlot.MouseLeave += new EventHandler(btnReqs_MouseLeave);
			lblSlot.MouseMove += new MouseEventHandler(btnReqs_MouseMove);
			focusManager.Add( cbItems );
			focusManager.Add( lblSlot );
			focusManager.Add( selQL );			
			// Setup QL
			QL.Name = "QL";
			// Starts at 0/0/0, the same state SelectItem restores when no item is selected.
			QL.min = 0;
			QL.max = 0;
			QL.Value = 0;
			selQL.SetData( QL );
			QL.OnDataChanged += new EventHandler(QL_OnDataChanged);
		}

		private void btnReqs_MouseLeave(object sender, EventArgs e)
		{
			tip.SetToolTip((Control) sender, string.Empty);
		}

		/// <summary>
		/// The tooltip shows the item description only when an item, its interpolated QL and a slot
		/// all exist; otherwise it is cleared.
		/// </summary>
		private void btnReqs_MouseMove(object sender, MouseEventArgs e)
		{
			if ( dataItem != null && itemQL != null && itemSlot != null)
				tip.SetToolTip((Control) sender, DataItemParser.ParseDataItem(dataItem, itemQL, itemSlot));
			else
				tip.SetToolTip((Control) sender, string.Empty);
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
		public IIndexItemSlot ItemSlot
		{
			get{ return itemSlot; }
			set
			{
				itemSlot = value;
				OnChangeSlot();
			}
		}
		public string Slot
		{
			// Throws NullReferenceException until ItemSlot has been assigned.
			get{ return itemSlot.Slot; }
		}
		public IDataItemLookup ItemLookup
		{
			set{ itemLookup = value; }
		}

		/// <summary>
		/// The first entry and every separator carry an empty value, so choosing any of them leaves
		/// SelectItem with no item.
		/// </summary>
		private void OnChangeSlot()
		{
			if ( ItemSlot == null ) return;
			ArrayList items = new ArrayList();
			items.Add( new ListItemString("None selected...", string.Empty) );
			for ( int i = 0 ; i < ItemSlot.Count ; i ++ )
			{
				IIndexItemGroup group = ItemSlot[i];
				// items always holds at least the "None selected" entry here, so a separator is
				// added before every group, the first included.
				if ( items.Count > 0 )
					items.Add( new ListItemString("-----------------------------", string.Empty) );
				SortedList sorted = new SortedList();
				for ( int j = 0 ; j < group.Count ; j ++ )
					sorted.Add(group[j].Name, new ListItemString(group[j].Name, group[j].Name) );
				items.AddRange(sorted.Values);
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
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.lblSlot = new System.Windows.Forms.Label();
			this.cbItems = new System.Windows.Forms.ComboBox();
			this.selQL = new ItemSelectEx();
			this.tip = new System.Windows.Forms.ToolTip(this.components);
			this.SuspendLayout();
			// 
			// lblSlot
			// 
			this.lblSlot.Location = new System.Drawing.Point(1, 1);
			this.lblSlot.Name = "lblSlot";
			this.lblSlot.Size = new System.Drawing.Size(88, 22);
			this.lblSlot.TabIndex = 0;
			this.lblSlot.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// cbItems
			// 
			this.cbItems.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbItems.Location = new System.Drawing.Point(90, 1);
			this.cbItems.Name = "cbItems";
			this.cbItems.Size = new System.Drawing.Size(446, 21);
			this.cbItems.TabIndex = 1;
			this.cbItems.Click += new System.EventHandler(this.cbItems_Click);
			this.cbItems.SelectedIndexChanged += new System.EventHandler(this.cbItems_SelectedIndexChanged);
			// 
			// selQL
			// 
			this.selQL.EditWidth = 42;
			this.selQL.LabelWidth = 26;
			this.selQL.Location = new System.Drawing.Point(540, 1);
			this.selQL.MaxVisible = true;
			this.selQL.MinVisible = true;
			this.selQL.Name = "selQL";
			this.selQL.ShowFocus = false;
			this.selQL.Size = new System.Drawing.Size(136, 21);
			this.selQL.TabIndex = 2;
			// 
			// ArmorItem
			// 
			this.Controls.Add(this.selQL);
			this.Controls.Add(this.cbItems);
			this.Controls.Add(this.lblSlot);
			this.Name = "ArmorItem";
			this.Size = new System.Drawing.Size(680, 24);
			this.ResumeLayout(false);

		}
		#endregion
		/// <summary>
		/// Also called directly by SelectItem, SetItemQL and FocusManager to redraw the focus
		/// rectangle and resend the info text.
		/// </summary>
		protected override void OnGotFocus(EventArgs e)
		{
			focus = true;
			DrawFocusRect();
			if ( dataItem != null && itemQL != null && itemSlot != null)
				RaiseInfoEvent(DataItemParser.ParseDataItem(dataItem, itemQL, itemSlot));
			base.OnGotFocus (e);
		}
		protected override void OnLostFocus(EventArgs e)
		{
			focus = false;
			// Invalidating repaints through OnPaint with focus false, which erases the dashed
			// rectangle.
			this.Invalidate();
			RaiseInfoEvent(string.Empty);
			base.OnLostFocus (e);
		}
		private void RaiseInfoEvent(string text)
		{
			if ( onInfo != null )
				onInfo(text);
		}

		private void cbItems_SelectedIndexChanged(object sender, EventArgs e)
		{
			SelectItem();
		}
		public IDataItem SelectedItem
		{
			get{ return dataItem; }
		}
		public IItemQL SelectedQL
		{
			get{ return itemQL; }
		}
		/// <summary>
		/// An item's QL range comes from the first and last entries of its QLs. Example: with QLs
		/// 1..200 and a current value of 250, Value becomes 200 and SetItemQL runs through
		/// QL_OnDataChanged. Only an in-range value calls SetItemQL directly, so listeners can
		/// receive OnItemChange more than once per selection.
		/// </summary>
		private void SelectItem()
		{
			dataItem = null;
			if ( cbItems.SelectedIndex >= 0 )
			{
				ListItemString item = (ListItemString) cbItems.SelectedItem;
				if (item.Value.ToString() != string.Empty)
					dataItem = itemLookup.FindItem(item.Value);
			}
			if ( dataItem != null )
			{
				QL.min = dataItem.QLs[0].QL;
				QL.max = dataItem.QLs[dataItem.QLs.Count()-1].QL;
				// Value is read through ToString and int.Parse, so it must hold integer text.
				int ql = int.Parse(QL.Value.ToString());
				if ( ql < QL.min )
					QL.Value = QL.min;
				else if ( ql > QL.max )
					QL.Value = QL.max;
				else 
					SetItemQL();
			}
			else
			{
				QL.min = 0;
				QL.max = 0;
				QL.Value = 0;
			}
			if ( onItemChange != null )
				onItemChange(this, new EventArgs());
			if ( focus )
				this.OnGotFocus(new EventArgs());
		}
		private void QL_OnDataChanged(object sender, EventArgs e)
		{
			SetItemQL();
		}
		public void Clear()
		{
			// Index 0 is the "None selected..." entry.
			cbItems.SelectedIndex = 0;
		}
		/// <summary>
		/// Selects the first entry whose name ends with the text; when nothing matches, the
		/// selection is unchanged.
		/// </summary>
		public void FindFromEnd(string endsWith)
		{
			foreach ( ListItemString li in cbItems.Items )
			{
				if ( li.Name.EndsWith(endsWith) )
				{
					cbItems.SelectedItem = li;
					break;
				}
			}
		}
		public void FindContains(string contains)
		{
			foreach ( ListItemString li in cbItems.Items )
			{
				if ( li.Name.IndexOf(contains) >= 0 )
				{
					cbItems.SelectedItem = li;
					break;
				}
			}
		}
		/// <summary>
		/// Selects the first entry whose name starts with startsWith and contains every string in
		/// contains; an empty array accepts the first prefix match. found is false at each loop
		/// start, because any true value breaks out of the loop.
		/// </summary>
		public void Find(string startsWith, string[] contains)
		{
			bool found = false;
			foreach ( ListItemString li in cbItems.Items )
			{
				if ( li.Name.StartsWith(startsWith) )
				{
					found = true;
					if ( contains.Length > 0 )
					{
						foreach ( string item in contains )
						{
							if (li.Name.IndexOf(item) == -1 )
							{
								found = false;
							}
						}
					}
				}
				if ( found )
				{
					cbItems.SelectedItem = li;
					break;
				}
			}		
		}
		public void SetQL(int ql)
		{
			// itemQL is recomputed only through QL's OnDataChanged handler.
			QL.Value = ql;
		}
		private void SetItemQL()
		{
			if ( dataItem == null )
			{
				itemQL = null;
				return;
			}
			// The lookup's interpolater receives the item's QL table and produces the effects and
			// requirements at the current QL.
			IInterpolater interpolater = itemLookup.GetInterpolater();
			interpolater.QLRange = dataItem.QLs;
			itemQL = interpolater.Interpolate(int.Parse(QL.Value.ToString()));
			if ( focus )
				this.OnGotFocus(new EventArgs());
			if ( onItemChange != null )
				onItemChange(this, new EventArgs());
		}
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);

			if ( focus )
				DrawFocusRect(e.Graphics);
		}
		private void DrawFocusRect()
		{
			Graphics g = this.CreateGraphics();
			DrawFocusRect(g);
			g.Dispose();
		}

		private void cbItems_Click(object sender, EventArgs e)
		{
			tip.SetToolTip((Control)sender, string.Empty);
		}
		private void DrawFocusRect(Graphics g)
		{
			// Custom drawing
			Pen p = new Pen(Color.Black, 1);
			p.DashStyle = DashStyle.Dash;
			Rectangle r = this.ClientRectangle;
			// Shrinking by one pixel keeps the right and bottom edges inside the client area.
			r.Width = r.Width - 1;
			r.Height = r.Height - 1;
			g.DrawRectangle(p, r);
			p.Dispose();
		}
		private FocusManager focusManager;
		private class FocusManager
		{
			private ArmorItem item;
			public FocusManager(ArmorItem item)
			{
				this.item = item;
			}
			public void Add(Control control)
			{
				control.GotFocus += new EventHandler(control_GotFocus);
				control.LostFocus += new EventHandler(control_LostFocus);
				// Clicking a label or panel, which does not take focus itself, moves focus to the
				// whole control.
				if ( control is Label || control is Panel )
					control.Click += new EventHandler(control_Click);
			}
			private void control_GotFocus(object sender, EventArgs e)
			{
				item.OnGotFocus(e);
			}
			private void control_LostFocus(object sender, EventArgs e)
			{
				item.OnLostFocus(e);
			}
			private void control_Click(object sender, EventArgs e)
			{
				if ( ! item.Focused )
					item.Focus();
			}
			private void FocusManager_SelectedIndexChanged(object sender, EventArgs e)
			{
				if ( ((Control) sender).Focused )
					item.OnGotFocus(e);
			}
			private void FocusManager_Click(object sender, EventArgs e)
			{
				item.OnGotFocus(e);
			}

		}
	}

}
