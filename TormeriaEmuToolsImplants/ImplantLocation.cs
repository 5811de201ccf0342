/*
 * A Windows Forms user control that edits one implant location in one of two modes, chosen by
 * cbType: index 0 builds a cluster, and index 1 picks a ready-made item from an indexed list. In
 * cluster mode the Shiny, Bright and Faded combos are bound to the ClusterSlot's value lists, and
 * any change to them runs LookupImplant, which builds a search key and asks the implant lookup for
 * a match. SetImplantQL then interpolates that match at the current QL and records its
 * requirements. In item mode cbImplantItems is filled from the item lookup for the slot and
 * profession, and LookupItem resolves the chosen entry. Both paths end in BuffChange, which raises
 * OnBuffChange so listeners can re-read Effects or GetBuffDataItem. ClusterSlot, ItemData and
 * ImplantData are expected to be assigned before the combos, QL or lookups are used.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using Tormeria.EmuTools.Interface.Addin;
using Tormeria.EmuTools.Interface.Data;
using System.Text;
using System.IO;
using System.Xml;
using Tormeria.EmuTools.Interface.Index;

namespace Tormeria.EmuTools.Implants
{
	/// <summary>
	/// Summary description for ImplantLocation.
	/// </summary>
	internal class ImplantLocation : System.Windows.Forms.UserControl, ISaveData
	{
		/// <summary>
		/// Requirement IDs that SetImplantQL stores in treatmentValue and title; any other
		/// requirement ID is kept as the ability requirement.
		/// </summary>
		const int TREATMENT_ID = 124;
		const int TITLELVL_ID = 37;

		private System.Windows.Forms.Label lblLocation;
		public System.Windows.Forms.ComboBox cbType;
		private System.Windows.Forms.ComboBox cbImplantItems;
		private System.Windows.Forms.ComboBox cbBright;
		private System.Windows.Forms.ComboBox cbFaded;
		private System.Windows.Forms.ComboBox cbShiny;

		/// <summary>
		/// Backing delegate for OnBuffChange; BuffChange invokes it only when at least one handler
		/// is attached.
		/// </summary>
		private EventHandler buffChangeHandler;

		// Events
		public event System.EventHandler OnBuffChange
		{
			// MethodImplOptions.Synchronized lets only one thread at a time run this accessor on
			// the instance.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add{buffChangeHandler += value;}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove{buffChangeHandler -= value;}
		}

		// Components
		private System.ComponentModel.Container components = null;

		// Variables
		private ClusterSlot clusterSlot;
		/// <summary>
		/// ImplantItem is set by LookupImplant in cluster mode, and SymbiantItem by LookupItem in
		/// item mode; GetBuffDataItem returns whichever one matches cbType.
		/// </summary>
		public IDataItem SymbiantItem = null;
		public IDataItem ImplantItem = null;

		/// <summary>
		/// Passed to the item index before each load so the item list is filtered by it.
		/// </summary>
		private string profession = "All";

		private QLManipulator manip;
		private IDataItemLookup implantData;
		private IDataItemLookup symbiantData;

		/// <summary>
		/// The order of views must match cbType's items ("C" then "I"), because SwitchView indexes
		/// views by cbType.SelectedIndex.
		/// </summary>
		private Control[] clusterView;
		private Control[] itemView;
		private System.Collections.ArrayList views;

		/// <summary>
		/// In item mode Effects reports this record's effects; while it is null, an empty Effects
		/// is returned instead.
		/// </summary>
		private IItemQL CurrentItem = null;
		/// <summary>
		/// Filled from the last successful SetImplantQL and read by BuildImplantString; abilityID
		/// stays -1 until a requirement other than treatment or title has been seen.
		/// </summary>
		int abilityID = -1, abilityValue = 0;
		int treatmentValue = 0;
		int title = 0;
		private ItemSelectEx selQL;
		private FocusManager focusManager;

		/// <summary>
		/// focus tracks whether this control or any registered child has focus; the dotted
		/// rectangle is drawn only when both flags are true.
		/// </summary>
		bool showFocus = true;
		bool focus = false;
		#region Control Setup
		/// <summary>
		/// Initializes the location of this implant
		/// </summary>
		public ImplantLocation()
		{
			// Initialize
			InitializeComponent();
			// views is still null here, so the SwitchView triggered by this selection returns
			// without changing visibility, and no OnBuffChange handlers exist yet.
			this.cbType.SelectedIndex = 0;

			// Manip
			manip = new QLManipulator();
			manip.Name = "QL:";
			// Limits QL entry to 1–300 before the manipulator is handed to selQL.
			manip.min = 1;
			manip.max = 300;
			manip.SetMin();
			selQL.SetData(manip);
			// manip_OnDataChanged writes to clusterSlot.Level, so QL changes expect ClusterSlot to
			// have been assigned.
			manip.OnDataChanged += new EventHandler(manip_OnDataChanged);

			// View
			clusterView = new Control[]{cbShiny, cbBright, cbFaded, selQL};
			itemView = new Control[]{cbImplantItems};

			views = new System.Collections.ArrayList();
			views.Add(clusterView);
			views.Add(itemView);

			// Every child added here forwards its focus changes to this control, so focusing any
			// combo marks the whole location as focused.
			focusManager = new FocusManager(this);
			focusManager.Add(lblLocation);

			focusManager.Add(cbFaded);
			focusManager.Add(cbBright);
			focusManager.Add(cbShiny);

			focusManager.Add(cbImplantItems);

			focusManager.Add(selQL);
			focusManager.Add(cbType);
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

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lblLocation = new System.Windows.Forms.Label();
			this.cbType = new System.Windows.Forms.ComboBox();
			this.cbShiny = new System.Windows.Forms.ComboBox();
			this.cbBright = new System.Windows.Forms.ComboBox();
			this.cbFaded = new System.Windows.Forms.ComboBox();
			this.cbImplantItems = new System.Windows.Forms.ComboBox();
			this.selQL = new ItemSelectEx();
			this.SuspendLayout();
			// 
			// lblLocation
			// 
			this.lblLocation.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.lblLocation.Location = new System.Drawing.Point(1, 2);
			this.lblLocation.Name = "lblLocation";
			this.lblLocation.Size = new System.Drawing.Size(64, 20);
			this.lblLocation.TabIndex = 0;
			this.lblLocation.Text = "Location";
			this.lblLocation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// cbType
			// 
			this.cbType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbType.Items.AddRange(new object[] {
														"C",
														"I"});
			this.cbType.Location = new System.Drawing.Point(72, 2);
			this.cbType.Name = "cbType";
			this.cbType.Size = new System.Drawing.Size(40, 21);
			this.cbType.TabIndex = 1;
			this.cbType.SelectedIndexChanged += new System.EventHandler(this.cbType_SelectedIndexChanged);
			// 
			// cbShiny
			// 
			this.cbShiny.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbShiny.Location = new System.Drawing.Point(112, 2);
			this.cbShiny.Name = "cbShiny";
			this.cbShiny.Size = new System.Drawing.Size(122, 21);
			this.cbShiny.TabIndex = 2;
			this.cbShiny.SelectedIndexChanged += new System.EventHandler(this.cbShiny_SelectedIndexChanged);
			// 
			// cbBright
			// 
			this.cbBright.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbBright.Location = new System.Drawing.Point(232, 2);
			this.cbBright.Name = "cbBright";
			this.cbBright.Size = new System.Drawing.Size(122, 21);
			this.cbBright.TabIndex = 3;
			this.cbBright.SelectedIndexChanged += new System.EventHandler(this.cbBright_SelectedIndexChanged);
			// 
			// cbFaded
			// 
			this.cbFaded.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbFaded.Location = new System.Drawing.Point(352, 2);
			this.cbFaded.Name = "cbFaded";
			this.cbFaded.Size = new System.Drawing.Size(122, 21);
			this.cbFaded.TabIndex = 4;
			this.cbFaded.SelectedIndexChanged += new System.EventHandler(this.cbFaded_SelectedIndexChanged);
			// 
			// cbImplantItems
			// 
			this.cbImplantItems.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbImplantItems.Location = new System.Drawing.Point(112, 32);
			this.cbImplantItems.Name = "cbImplantItems";
			this.cbImplantItems.Size = new System.Drawing.Size(460, 21);
			this.cbImplantItems.TabIndex = 7;
			this.cbImplantItems.SelectedIndexChanged += new System.EventHandler(this.cbImplantItems_SelectedIndexChanged);
			// 
			// selQL
			// 
			this.selQL.EditWidth = 28;
			this.selQL.LabelWidth = 28;
			this.selQL.Location = new System.Drawing.Point(480, 1);
			this.selQL.MaxVisible = false;
			this.selQL.MinVisible = false;
			this.selQL.Name = "selQL";
			this.selQL.ShowFocus = false;
			this.selQL.Size = new System.Drawing.Size(90, 22);
			this.selQL.TabIndex = 11;
			// 
			// ImplantLocation
			// 
			this.Controls.Add(this.selQL);
			this.Controls.Add(this.cbImplantItems);
			this.Controls.Add(this.cbFaded);
			this.Controls.Add(this.cbBright);
			this.Controls.Add(this.cbShiny);
			this.Controls.Add(this.cbType);
			this.Controls.Add(this.lblLocation);
			this.Name = "ImplantLocation";
			this.Size = new System.Drawing.Size(760, 56);
			this.ResumeLayout(false);

		}
		#endregion
		#endregion
		#region External
		/// <summary>
		/// Sets the profession
		/// </summary>
		public string Profession
		{
			// Setting the profession reloads the item list only when it has been loaded before.
			set
			{
				profession = value;
				OnProfChanged();
			}
		}

		public string CurrentItemID
		{
			// Always returns an empty string.
			get{return string.Empty;}
		}

		private void OnProfChanged()
		{
			// LoadSymbiants always adds at least the blank entry, so a non-empty list means item
			// mode has been shown at least once.
			if (cbImplantItems.Items.Count > 0)
			{
				LoadSymbiants();
			}
		}

		/// <summary>
		/// After the listeners run, OnGotFocus is called again while focused, so the dotted
		/// rectangle is drawn after the listeners have responded.
		/// </summary>
		private void BuffChange()
		{
			if(buffChangeHandler != null)
			{
				buffChangeHandler(this, new System.EventArgs());
				if (focus)
				{
					this.OnGotFocus(new EventArgs());
				}
			}
		}

		/// <summary>
		/// Index 0 returns the cluster match; any other index, including -1, returns the item-mode
		/// selection.
		/// </summary>
		public IDataItem GetBuffDataItem()
		{
			if (this.cbType.SelectedIndex == 0)
			{
				return ImplantItem;
			}
			else
			{
				return SymbiantItem;
			}
		}

		/// <summary>
		/// Returns the current effects of the slot
		/// </summary>
		public IEffects Effects
		{
			get
			{
				// Cluster effects come straight from the three combo selections, not from
				// ImplantItem.
				if (this.cbType.SelectedIndex == 0)
				{
					return GetClusterEffects();
				}
				else
				{
					if (this.CurrentItem != null)
						return CurrentItem.Effects;
					else
						return new Effects();
				}
			}
		}
		#endregion
		#region Lookups
		/// <summary>
		/// Sets the item lookup function used by us
		/// </summary>
		public IDataItemLookup ItemData
		{
			set
			{
				// Stored as symbiantData, which LoadSymbiants and LookupItem use.
				symbiantData = value;
			}
		}

		/// <summary>
		/// Sets the implant lookup function used by us
		/// </summary>
		public IDataItemLookup ImplantData
		{
			set
			{
				implantData = value;
			}
		}
		#endregion
		#region Slot
		/// <summary>
		/// Sets the clusterslot used by us
		/// </summary>
		public ClusterSlot ClusterSlot
		{
			get
			{
				return clusterSlot;
			}
			set
			{
				// A null assignment is ignored, so the previous slot and its combos stay in place.
				if (value == null)
				{
					return;
				}
				clusterSlot = value;
				// The combos are bound first; the label text set next is then the slot key that
				// LoadSymbiants reads.
				PopulateCombos();
				this.lblLocation.Text = clusterSlot.Slot;
			}
		}
		#endregion
		#region QL
		/// <summary>
		/// Gets the desired QL of the slot (PS! Only the slot!)
		/// </summary>
		public int Level
		{
			get
			{
				// Goes through the value's string form, so the manipulator must hold integer text;
				// for example, a Value of 150 gives 150.
				return int.Parse(manip.Value.ToString());
			}
			set
			{
				this.manip.Value = value;
			}
		}
		#endregion
		#region Cluster
		/// <summary>
		/// Detaches the three selection handlers, binds or refreshes the lists, then reattaches the
		/// handlers, so repopulating never runs LookupImplant. On the first call the lists are
		/// bound as DataSource; on later calls the existing bindings are refreshed so the items
		/// reflect the slot's current level.
		/// </summary>
		private void PopulateCombos()
		{
			// Remove events
			cbShiny.SelectedIndexChanged -= new EventHandler(cbShiny_SelectedIndexChanged);
			cbBright.SelectedIndexChanged -= new EventHandler(cbBright_SelectedIndexChanged);
			cbFaded.SelectedIndexChanged -= new EventHandler(cbFaded_SelectedIndexChanged);

			// Populate
			if (clusterSlot != null)
			{
				// A null DataSource on cbShiny is taken to mean that none of the three combos has
				// been bound yet.
				if(this.cbShiny.DataSource == null)
				{
					this.cbShiny.DataSource = clusterSlot.Shiny.Values;
					this.cbBright.DataSource = clusterSlot.Bright.Values;
					this.cbFaded.DataSource = clusterSlot.Faded.Values;
				}
				else
				{
					// The refresh drops the selections under Mono, so they are put back after it.
					int shiny = cbShiny.SelectedIndex, bright = cbBright.SelectedIndex, faded = cbFaded.SelectedIndex;
					// Looking up the same list object returns the manager created when it was
					// bound, and Refresh makes the combo re-read its items.
					BindingManagerBase bm = this.cbShiny.BindingContext[clusterSlot.Shiny.Values];
					CurrencyManager manager = bm as CurrencyManager;
					if (manager != null)
					{
						manager.Refresh();
					}
					bm = this.cbBright.BindingContext[clusterSlot.Bright.Values];
					manager = bm as CurrencyManager;
					if (manager != null)
					{
						manager.Refresh();
					}
					bm = this.cbFaded.BindingContext[clusterSlot.Faded.Values];
					manager = bm as CurrencyManager;
					if (manager != null)
					{
						manager.Refresh();
					}
					cbShiny.SelectedIndex = shiny;
					cbBright.SelectedIndex = bright;
					cbFaded.SelectedIndex = faded;
				}
			}

			// Restore events
			cbShiny.SelectedIndexChanged += new EventHandler(cbShiny_SelectedIndexChanged);
			cbBright.SelectedIndexChanged += new EventHandler(cbBright_SelectedIndexChanged);
			cbFaded.SelectedIndexChanged += new EventHandler(cbFaded_SelectedIndexChanged);
		}

		/// <summary>
		/// The order matters: the slot level is set first so the cluster values follow the new QL,
		/// then the combos are refreshed, then ImplantItem is re-interpolated, and finally
		/// listeners are notified.
		/// </summary>
		private void manip_OnDataChanged(object sender, EventArgs e)
		{
			clusterSlot.Level = this.Level;
			PopulateCombos();
			SetImplantQL();
			BuffChange();
		}
		#endregion With callback
		#region View
		/// <summary>
		/// Shows the controls for the new mode and notifies listeners that the active item may have
		/// changed.
		/// </summary>
		private void cbType_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			SwitchView();
			BuffChange();
		}		

		/// <summary>
		/// Hides and displays differrent combos depending on type
		/// </summary>
		private void SwitchView()
		{
			// views is null during the constructor's first selection, which makes this method a
			// no-op at that point.
			if (views != null && views.Count > 0)
			{
				// Hide all
				foreach (Control[] c in views)
				{
					foreach (Control t in c)
					{
						t.Visible = false;
					}
				}
				// Display right ones
				Control[] curr = (Control[])views[this.cbType.SelectedIndex]; 
				foreach (Control c in curr)
				{
					// Moving each shown control to Top = 1 puts the item combo, designed at y =
					// 32, on the same row as the type selector.
					c.Top = 1;
					c.Visible = true;
				}
				if (this.cbType.SelectedIndex == 1)
				{
					// The item list is rebuilt each time item mode is entered, which clears any
					// previous selection.
					LoadSymbiants();
				}
				BuffChange();
			}
		}
		#endregion
		#region Items
		/// <summary>
		/// Loads the symbiant list for the specified slot
		/// </summary>
		private void LoadSymbiants()
		{
			// The profession is set before Load so the load is filtered; the label "Leg" is mapped
			// to "Legs", the slot key used by the index.
			symbiantData.IndexItems.Profesion = this.profession;
			string slot = lblLocation.Text;
			if (slot == "Leg") slot = "Legs";
			symbiantData.IndexItems.Load(slot);
			IIndexItemSlot curSlot = symbiantData.IndexItems.Slots[slot];

			// With the list empty, LookupItem finds no selection, clears SymbiantItem and
			// CurrentItem and raises BuffChange.
			cbImplantItems.Items.Clear();
			LookupItem();
			// The blank first entry lets no item be chosen. A separator is added before a group
			// only once something beyond the blank exists, so groups of 2 and 3 items give: blank,
			// 2 items, separator, 3 items.
			cbImplantItems.Items.Add("");
			for(int i = 0; i < curSlot.Count; i++)
			{
				if (cbImplantItems.Items.Count > 1)
				{
					cbImplantItems.Items.Add("-----------------------------------------------");
				}
				IIndexItemGroup group = curSlot[i];
				for (int j = 0; j < group.Count; j++)
				{
					IIndexItem indexItem = group[j];
					// The entry shows "Name (MinQL)" and carries the name as its value;
					// FindSymbiant parses MinQL back out of the parentheses.
					cbImplantItems.Items.Add(new ListItemString(indexItem.Name + " (" + indexItem.MinQL.ToString() + ")", indexItem.Name));
				}
			}
		}

		private void cbShiny_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			LookupImplant();
		}
		#endregion
		#region Lookup
		/// <summary>
		/// Performs the lookup for an implant
		/// </summary>
		private void LookupImplant()
		{
			string group = clusterSlot.Slot;
			
			// Search term
			string search = "{Shiny},{Bright},{Faded}";
			ClusterItem currentClusterItem;
			// Build
			// Shiny
			currentClusterItem = (ClusterItem)cbShiny.SelectedItem;
			if (currentClusterItem.Buff != -1)
			{
				search = search.Replace("{Shiny}",currentClusterItem.Buff.ToString());
			}
			else
			{
				search = search.Replace("{Shiny}", String.Empty);
			}
			// Bright
			currentClusterItem = (ClusterItem)cbBright.SelectedItem;
			if (currentClusterItem.Buff != -1)
			{
				search = search.Replace("{Bright}",currentClusterItem.Buff.ToString());
			}
			else
			{
				search = search.Replace("{Bright}", String.Empty);
			}
			// Faded
			currentClusterItem = (ClusterItem)cbFaded.SelectedItem;
			if (currentClusterItem.Buff != -1)
			{
				search = search.Replace("{Faded}",currentClusterItem.Buff.ToString());
			}
			else
			{
				search = search.Replace("{Faded}", String.Empty);
			}

			// Search if any work, else null
			if (search != ",,")
			{
				search = search + "|" + group;
				ImplantItem = implantData.FindItem(search);
			}
			else
			{
				ImplantItem = null;
			}
			SetImplantQL();
		}
		#endregion
		#region Buff
		/// <summary>
		/// Gets the effects for this buff
		/// </summary>
		private IEffects GetClusterEffects()
		{
			// Only buffs of 1 or more are added, so -1 and 0 entries contribute nothing; each
			// effect uses the item's interpolated value at the slot level.
			IEffects effects = new Effects();
			// Shiny
			ClusterItem currentClusterItem = (ClusterItem)cbShiny.SelectedItem;
			if (currentClusterItem.Buff >= 1)
			{
				effects.Add(new Effect(currentClusterItem.Buff, currentClusterItem.InterpolatedValue));
			}
			// Bright
			currentClusterItem = (ClusterItem)cbBright.SelectedItem;
			if (currentClusterItem.Buff >= 1)
			{
				effects.Add(new Effect(currentClusterItem.Buff, currentClusterItem.InterpolatedValue));
			}
			// Faded
			currentClusterItem = (ClusterItem)cbFaded.SelectedItem;
			if (currentClusterItem.Buff >= 1)
			{
				effects.Add(new Effect(currentClusterItem.Buff, currentClusterItem.InterpolatedValue));
			}
			return effects;
		}
		#endregion
		/// <summary>
		/// Sets the implant to the specified QL
		/// </summary>
		private void SetImplantQL()
		{
			// CurrentItem is cleared first, so a lookup miss or a failed interpolation leaves no
			// current record.
			CurrentItem = null;
			if(ImplantItem != null)
			{
				IItemQL buff = ImplantItem.Interopolate(int.Parse(this.manip.Value.ToString()));
				try
				{
					// Each requirement is routed by ID; if several other requirements exist, the
					// last one wins, and fields not matched keep their values from earlier
					// lookups.
					for (int i = 0; i < buff.Requirements.Count(); i++)
					{
						IRequirement req = buff.Requirements[i];
						int ID = req.ID;
						if (ID == TITLELVL_ID)
						{
							title = req.Value;
						}
						else if (ID == TREATMENT_ID)
						{
							treatmentValue = req.Value;
						}
						else
						{
							this.abilityID = req.ID;
							this.abilityValue = req.Value;
						}
					}
					// Set only after every requirement has been read; an exception in the loop
					// leaves CurrentItem null and raises no BuffChange.
					CurrentItem = buff;
					BuffChange();
				}
				catch (Exception)
				{
				}
			}
			else
				BuffChange();
		}

		private void cbBright_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			LookupImplant();
		}
		private void cbFaded_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			LookupImplant();
		}

		#region Symbiant
		private void cbImplantItems_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			LookupItem();
		}

		/// <summary>
		/// Performs the lookup for a symbiant
		/// </summary>
		private void LookupItem()
		{
			// The blank entry and separators are plain strings, so selecting them clears both the
			// item and CurrentItem.
			if (cbImplantItems.SelectedItem is ListItemString)
			{
				ListItemString item = (ListItemString)cbImplantItems.SelectedItem;
			
				SymbiantItem = symbiantData.FindItem(item.Value);
				if (SymbiantItem != null)
				{
					System.Collections.SortedList s = new System.Collections.SortedList();
					for (int i = 0; i < SymbiantItem.QLs[0].Effects.Count(); i++)
					{
						IEffect currentEntry = SymbiantItem.QLs[0].Effects[i];
						string tmpName = ImplantPage.Lookup.AttributeName(currentEntry.ID);
						string tmpValue = ImplantPage.Lookup.AttributeValue(currentEntry.ID, currentEntry.Value);
						s.Add(tmpName, tmpName + " " + tmpValue);
					}
					// Item mode uses the first QL entry as stored, with no interpolation.
					this.CurrentItem = SymbiantItem.QLs[0];
				}
				else
				{
					CurrentItem = null;
				}
			}
			else
			{
				SymbiantItem = null;
				CurrentItem = null;
			}
			BuffChange();
		}

		#endregion

		/// <summary>
		/// Sets the QL of this implant
		/// </summary>
		public void SetQL(int ql)
		{
			// The QL only applies in cluster mode; in item mode the call is ignored.
			if (this.cbType.SelectedIndex == 0)
			{
				this.manip.Value = ql;
			}
		}

		public bool ShowFocus
		{
			get{return showFocus;}
			set{showFocus = value;}
		}

		/// <summary>
		/// Draws at once through CreateGraphics; OnPaint draws the rectangle again on later
		/// repaints while focus stays true.
		/// </summary>
		protected override void OnGotFocus(EventArgs e)
		{
			focus = true;
			if (showFocus)
				DrawFocusRect();
			base.OnGotFocus (e);
		}

		protected override void OnLostFocus(EventArgs e)
		{
			focus = false;
			// The repaint that follows skips the rectangle because focus is now false.
			this.Invalidate();
			base.OnLostFocus (e);
		}

		public void Clear()
		{
			// Each cluster combo is reset to its first entry; these selection changes run
			// LookupImplant.
			this.cbType.SelectedIndex = 0;
			this.cbShiny.SelectedIndex = 0;
			this.cbBright.SelectedIndex = 0;
			this.cbFaded.SelectedIndex = 0;
			this.manip.Value = 1;
		}
		#region Save Load
		/// <summary>
		/// Returns the current list of selected efects
		/// </summary>
		public XmlDocument SaveData()
		{
			// The XML is written to a string and then parsed back into an XmlDocument. The root
			// element is named after the slot and carries a type attribute: cluster mode writes
			// shiny, bright and faded buff IDs plus the QL, and item mode writes only the item
			// name.
			StringBuilder s = new StringBuilder();
			XmlTextWriter writer = new XmlTextWriter(new StringWriter(s));
			writer.Formatting = Formatting.Indented;
			writer.WriteStartDocument(true);
			writer.WriteStartElement(clusterSlot.Slot);
			switch (this.cbType.SelectedIndex)
			{
				case 0:
					writer.WriteAttributeString("type", "cluster");
						writer.WriteStartElement("shiny");
							writer.WriteAttributeString("id", ((ClusterItem)cbShiny.SelectedItem).Buff.ToString());
						writer.WriteEndElement();
						writer.WriteStartElement("bright");
							writer.WriteAttributeString("id", ((ClusterItem)cbBright.SelectedItem).Buff.ToString());
						writer.WriteEndElement();
						writer.WriteStartElement("faded");
							writer.WriteAttributeString("id", ((ClusterItem)cbFaded.SelectedItem).Buff.ToString());
						writer.WriteEndElement();
						writer.WriteStartElement("ql");
							writer.WriteAttributeString("value", this.manip.Value.ToString());
						writer.WriteEndElement();
					break;
				case 1:
					writer.WriteAttributeString("type", "item");
						writer.WriteStartElement("item");
						if (SymbiantItem != null)
						{
							writer.WriteAttributeString("name", SymbiantItem.Name);
						}
						else
						{
							writer.WriteAttributeString("name", String.Empty);
						}
					writer.WriteEndElement();
					break;
			}
			

			writer.WriteEndElement();
			writer.WriteEndDocument();
			
			XmlDocument document = new XmlDocument();
			document.LoadXml(s.ToString());

			return document;
		}

		/// <summary>
		/// Searches in the combobox for the specified ID.
		/// Selects it if found. The item must not have been previously selected
		/// to get selected
		/// </summary>
		public void Search(int id, bool overwrite)
		{
			// Combos are tried in the order Shiny, Bright, Faded, and the first one that holds the
			// ID and is either unset (index 0) or allowed to be overwritten takes it. For example,
			// an ID present in Shiny and Bright, with Shiny already chosen and overwrite false,
			// lands in Bright.
			foreach (ClusterItem item in cbShiny.Items)
			{
				if (item.Buff == id)
				{
					if (this.cbShiny.SelectedIndex == 0 || overwrite)
					{
						if (cbType.SelectedIndex != 0)
						{
							cbType.SelectedIndex = 0;
						}
						cbShiny.SelectedItem = item;
						return;
					}
				}
			}
			foreach (ClusterItem item in cbBright.Items)
			{
				if (item.Buff == id)
				{
					if (this.cbBright.SelectedIndex == 0 || overwrite)
					{
						if (cbType.SelectedIndex != 0)
						{
							cbType.SelectedIndex = 0;
						}
						cbBright.SelectedItem = item;
						return;
					}
				}
			}
			foreach (ClusterItem item in cbFaded.Items)
			{
				if (item.Buff == id)
				{
					if (this.cbFaded.SelectedIndex == 0 || overwrite)
					{
						if (cbType.SelectedIndex != 0)
						{
							cbType.SelectedIndex = 0;
						}
						cbFaded.SelectedItem = item;
						return;
					}
				}
			}
		}

		/// <summary>
		/// Reads the root's type attribute; any value other than "cluster" or "item" leaves the
		/// control unchanged.
		/// </summary>
		public void LoadData(XmlDocument doc)
		{
			// Set type
			switch (doc.DocumentElement.Attributes["type"].InnerText)
			{
				case "cluster":
      				// The mode is set first so the cluster controls are shown; if duplicate buff
      				// IDs exist, the loops below keep the last match.
      				this.cbType.SelectedIndex = 0;
					string search = doc.DocumentElement["shiny"].Attributes["id"].InnerText;
					foreach(ClusterItem s in this.cbShiny.Items)
					{
						if (s.Buff == int.Parse(search))
						{
							this.cbShiny.SelectedItem = s;
						}
					}
					search = doc.DocumentElement["bright"].Attributes["id"].InnerText;
					foreach(ClusterItem s in this.cbBright.Items)
					{
						if (s.Buff == int.Parse(search))
						{
							this.cbBright.SelectedItem = s;
						}
					}
					search = doc.DocumentElement["faded"].Attributes["id"].InnerText;
					foreach(ClusterItem s in this.cbFaded.Items)
					{
						if (s.Buff == int.Parse(search))
						{
							this.cbFaded.SelectedItem = s;
						}
					}
					string ql = doc.DocumentElement["ql"].Attributes["value"].InnerText;
					// The QL is applied last; its change handler refreshes the combos and
					// re-interpolates the match.
					manip.Value = int.Parse(ql);

					break;
				case "item":
					// Switching to index 1 runs LoadSymbiants, so the list is filled before
					// FindString searches it; FindString matches by prefix, which fits entries
					// shown as "Name (MinQL)".
					this.cbType.SelectedIndex = 1;
					string name = doc.DocumentElement["item"].Attributes["name"].InnerText;
					this.cbImplantItems.SelectedIndex = cbImplantItems.FindString(name, -1);
					break;
			}
		}
        #endregion
		/// <summary>
		/// Subscribes to child controls so that their focus and click events reach the owning
		/// ImplantLocation.
		/// </summary>
		private class FocusManager
		{
			ImplantLocation item;
			
			public FocusManager(
				ImplantLocation item)
			{
				this.item = item;
			}

			public void Add(Control control)
			{
				control.GotFocus += new EventHandler(control_GotFocus);
				control.LostFocus += new EventHandler(control_LostFocus);
				// Labels and panels do not take focus, so a click on them focuses the whole
				// control instead.
				if (control is Label || control is Panel)
				{
					control.Click += new EventHandler(control_Click);
				}
			}

			private void control_GotFocus(object sender, System.EventArgs e)
			{
				item.OnGotFocus(e);
			}

			private void control_LostFocus(object sender, System.EventArgs e)
			{
				item.OnLostFocus(e);
			}

			private void control_Click(object sender, System.EventArgs e)
			{
				if(!item.Focused)
				{
					item.Focus();
				}
			}

			private void FocusManager_SelectedIndexChanged(object sender, System.EventArgs e)
			{
				if (((Control)sender).Focused)
				{
					this.item.OnGotFocus(e);
				}
			}

			private void FocusManager_Click(object sender, System.EventArgs e)
			{
				this.item.OnGotFocus(e);
			}
		}

		/// <summary>
		/// The rectangle is drawn after the base paint so that it sits on top.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);
			if(showFocus && focus)
			{
				DrawFocusRect(e.Graphics);
			}
		}

		private void DrawFocusRect()
		{
			Graphics g = this.CreateGraphics();
			this.DrawFocusRect(g);
			g.Dispose();
		}

		private void DrawFocusRect(Graphics g)
		{
			Pen p = new Pen(Color.Black, 1);
			p.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;
			Rectangle r = this.ClientRectangle;
			// Shrinking by one keeps the right and bottom edges inside the client area; a 760×56
			// control gets a 759×55 rectangle.
			r.Width -= 1;
			r.Height -= 1;
			g.DrawRectangle(p, r);
			p.Dispose();
		}

		#region Information
		public string FileExtension
		{
			// Always throws; this control supplies no file extension.
			get{throw new Exception("Not supported");}
		}

		public string BuildInfoString()
		{
			if (this.cbType.SelectedIndex == 0)
			{
				return BuildImplantString();
			}
			else
			{
				return BuildItemString();
			}
		}

		/// <summary>
		/// The text holds the location name, a blank line, the effects text, and then the
		/// requirements: ability, treatment, and title only when it is above 0.
		/// </summary>
		private string BuildImplantString()
		{
			if (ImplantItem == null || cbType.SelectedIndex != 0)
			{
				return string.Empty;
			}
			else
			{
				StringBuilder result = new StringBuilder();
				result.Append(lblLocation.Text);
				result.Append('\n');
				result.Append('\n');
				result.Append(DataItemParser.ParseDataItem(this.Effects));
				result.Append('\n');
				result.Append("Requirements:");
				result.Append('\n');
				result.Append(' ');
				result.Append(ImplantPage.Lookup.AttributeName(abilityID));
				result.Append(" == ");
				result.Append(ImplantPage.Lookup.AttributeValue(abilityID, abilityValue));
				result.Append('\n');
				result.Append(" Treatment == ");
				result.Append(ImplantPage.Lookup.AttributeValue(TREATMENT_ID, treatmentValue));
				result.Append('\n');
				if (title > 0)
				{
					result.Append(" TitleLevel >= ");
					result.Append(ImplantPage.Lookup.AttributeValue(TITLELVL_ID, title));
				}

				return result.ToString();
			}
		}

		private string BuildItemString()
		{
			if (SymbiantItem == null || cbType.SelectedIndex != 1)
			{
				return String.Empty;
			}
			else
			{
				return DataItemParser.ParseDataItem(this.SymbiantItem, this.lblLocation.Text);
			}
		}

		/// <summary>
		/// Switches to item mode, which reloads the list, then scans from the last entry backward
		/// and selects the first entry whose value ends with endsWith and whose MinQL is at or
		/// below QL.
		/// </summary>
		public void FindSymbiant(string endsWith, int QL)
		{
			this.cbType.SelectedIndex = 1;
			for (int i = cbImplantItems.Items.Count - 1; i >= 0; i--)
			{
				if (cbImplantItems.Items[i] is ListItemString)
				{
					ListItemString current = (ListItemString)cbImplantItems.Items[i];
					if (current.Value.EndsWith(endsWith))
					{
						// MinQL is parsed from the display text; for example, "Name (125)" yields
						// "(125)" from the parenthesis, which becomes 125.
						int minQL = int.Parse(current.Name.Substring(current.Name.IndexOf("(")).Replace("(", string.Empty).Replace(")", string.Empty));
						if (minQL <= QL)
						{
							cbImplantItems.SelectedItem = current;
							return;
						}
					}
				}
			}
		}
		#endregion
	}
}
