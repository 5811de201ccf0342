/*
 * Runs the Armor add-in page: one view of fifteen armor slots, each searching a shared armor
 * lookup and holding a chosen item and QL. SkillEmulator must be set before Initialise, which
 * reads its data loader and professions, wires every slot and fills the profession filter. Picking
 * a profession re-points every slot at that profession's slot index and keeps each slot's earlier
 * item and QL. SaveData and LoadData round-trip the profession and each slot's name and QL as XML.
 * Buffs sums the effects of all filled slots, and the preset, search and detailed-search dialogs
 * write items into the slots.
 */
using System;
using System.IO;
using System.Text;
using System.Xml;
using System.Collections;
using System.Windows.Forms;
using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Addin;
using Tormeria.EmuTools.Data.Generic;
using Tormeria.EmuTools.Equipment;

namespace Tormeria.EmuTools.Armor
{
	public class ArmorPage : IAddinPage, ISaveData
	{
		
		public event InfoEventHandler OnInfo;
		private ISkillEmulator skillEmulator;
		private string[] slots;
		/// <summary>
		/// Maps a slot string (ArmorItem.Slot) to its ArmorItem; it is filled only in
		/// cbProfession_SelectedIndexChanged, so LoadData can match slots only after a profession
		/// selection has run.
		/// </summary>
		private Hashtable ArmorSlotItems;
		private DataItemLookup lookup;
		/// <summary>
		/// Preset values in this list are matched with FindFromEnd instead of Find when an RK or SL
		/// preset is applied.
		/// </summary>
		private string[] specialPreset;
		private string WorkingDirectory;
		/// <summary>
		/// Backing delegate for the explicit OnDataChanged event; it is raised whenever any slot's
		/// item changes.
		/// </summary>
		private EventHandler OnDataChangedHandler;
		private ArmorView view;

		public static AODB.Utilities.Lookup Lookup = new AODB.Utilities.Lookup();


		/// <summary>
		/// Set only at the end of Initialise; until then SaveData returns null.
		/// </summary>
		private bool initialised;

		// Project Version		
		private int version;

		// Item Selected for Search-ahead lookup
		private ArmorItem CurrentItem;

		public ArmorPage()
		{
			skillEmulator = null;

			// Loops pair slots[i] with the view's ArmorItems[i], so this order must line up with
			// the view's slot order.
			slots = new string[]{"Neck", "Head", "Back", "RightShoulder", "Chest", "LeftShoulder", "RightArm", "Hands",
									"LeftArm", "RightWrist", "Legs", "LeftWrist", "RightFinger", "Feet", "LeftFinger"};
			ArmorSlotItems = new Hashtable();
			lookup = null;
			view = null;
			initialised = false;
			version = 1;
			CurrentItem = null;
			specialPreset = new string[]{"Azure Reveries", "Servants of Eight", "of Yearning", "Tattoo's of Min-Li Jiu", "Tattoo's of Eric Miller"};
		}

		/// <summary>
		/// Joins the focused slot's item id and QL, e.g. id "1234" at QL 200 gives
		/// "1234&amp;QL=200"; empty when no slot has focus, the slot has no item or QL, or the id
		/// is empty.
		/// </summary>
		public string CurrentItemID
		{
			get
			{
				if(CurrentItem != null && CurrentItem.SelectedItem != null && CurrentItem.SelectedQL != null
					&& CurrentItem.SelectedItem.JaydeAOID != string.Empty)
				{		
					return CurrentItem.SelectedItem.JaydeAOID + "&QL=" + CurrentItem.SelectedQL.QL;
				}
				else
				{
					return string.Empty;
				}
			}
		}

		public void Clear()
		{
			for(int i=0; i<slots.Length; i++)
			{
				GetDisplay().ArmorItems[i].Clear();
			}
		}
						
		public string Title
		{
			get { return "Armor"; }
		}

		/// <summary>
		/// Builds a new Effects on each read, summing every slot that has a QL chosen; two slots
		/// each giving the same effect id a value of 5 yield one effect with value 10.
		/// </summary>
		public IEffects Buffs
		{
			get 
			{
				Effects buffs = new Effects();
							
				foreach(ArmorItem item in GetDisplay().ArmorItems)
				{
					if(item.SelectedQL != null)
					{
						Combine(buffs, item.SelectedQL.Effects);
					}
				}
				
				return buffs;
			}
		}

		/// <summary>
		/// Merges into the target in place: a value whose id is already present is added to it, and
		/// any other id is added as a new Effect.
		/// </summary>
		private void Combine(Effects effects, IEffects sourceEffects)
		{
			foreach(int id in sourceEffects.IDs)
			{
				if(effects.GetByID(id) != null)
				{
					((Effect)effects.GetByID(id)).Value += sourceEffects.GetByID(id).Value;
				}
				else
				{
					effects.Add(new Effect(id, sourceEffects.GetByID(id).Value));
				}
			}
		}
		
		public void UnInitialise()
		{

		}

		public MainMenu SubMenu
		{
			get { return null;}
		}

		public ISkillEmulator SkillEmulator
		{
			// Each assignment also subscribes to the character's profession changes, so the armor
			// filter can follow the character.
			set 
			{ 
				skillEmulator = value; 
				value.Character.OnProfessionChanged += new EventHandler(Character_OnProfessionChanged);
			}
		}

		/// <summary>
		/// Needs SkillEmulator to be set first; it reads the "Armor" lookup from the emulator's
		/// data loader and preloads it before any slot searches.
		/// </summary>
		public void Initialise(string workingDirectory)
		{
			WorkingDirectory = workingDirectory;

			lookup = (DataItemLookup)skillEmulator.DataLoader["Armor"];
			lookup.PreLoadFile();

			// Each slot gets the shared lookup plus handlers for info text, item changes and focus
			// tracking.
			for(int i=0; i<slots.Length; i++)
			{
				GetDisplay().ArmorItems[i].ItemLookup = lookup;
				GetDisplay().ArmorItems[i].OnInfo += new InfoEventHandler(ArmorPage_OnInfo);
				GetDisplay().ArmorItems[i].OnItemChange += new EventHandler(ArmorPage_OnItemChange);
				GetDisplay().ArmorItems[i].GotFocus += new EventHandler(ArmorPage_GotFocus);
				GetDisplay().ArmorItems[i].LostFocus += new EventHandler(ArmorPage_LostFocus);
			}

			// "All", with value -1, goes first so index 0 means no profession filter; real
			// professions follow with their IDs.
			ListItem li = new ListItem("All", -1);
			GetDisplay().cbProfession.Items.Add(li);
			foreach(int id in skillEmulator.Professions.GetIDs())
			{
				li = new ListItem(skillEmulator.Professions[id].Name, skillEmulator.Professions[id].ID);
				GetDisplay().cbProfession.Items.Add(li);
			}
			// The handler is attached before SelectedIndex is set to 0, so it runs right away,
			// assigning each slot's ItemSlot and filling ArmorSlotItems.
			GetDisplay().cbProfession.SelectedIndexChanged += new EventHandler(cbProfession_SelectedIndexChanged);
			GetDisplay().cbProfession.SelectedIndex = 0;

			GetDisplay().btnPresets.Click += new EventHandler(btnPresets_Click);
			GetDisplay().tabSetup.MouseLeave += new EventHandler(ArmorPage_MouseLeave);
			GetDisplay().tabSetup.MouseMove += new MouseEventHandler(ArmorPage_MouseMove);
			GetDisplay().tabArmor.SelectedIndexChanged += new EventHandler(tabArmor_SelectedIndexChanged);
			GetDisplay().btnSearch.Click += new EventHandler(btnSearch_Click);
			GetDisplay().btnDetailed.Click += new EventHandler(btnDetailed_Click);
			GetDisplay().btnWeaponSearch.Visible = false;
			initialised = true;
		}


		public event EventHandler OnDataChanged
		{
			add{ OnDataChangedHandler += value; }
			remove{ OnDataChangedHandler -= value;}
		}

		/// <summary>
		/// Creates the view on first use and returns that same instance afterwards, so Display and
		/// every handler work on one ArmorView.
		/// </summary>
		private ArmorView GetDisplay()
		{
			if(view == null)
			{
				view = new ArmorView();
			}
			return view;
		}

		public UserControl Display
		{
			get { return GetDisplay(); }
		}

		public bool Initialised
		{
			get { return initialised; }
		}

		public string Name
		{
			get { return "Armor"; }
		}

		public void Activate()
		{
		}

		public void Leave()
		{
			
		}

		/// <summary>
		/// Returns null before Initialise; otherwise writes one armor element per slot in view
		/// order, with empty name and ql for an empty slot, then parses the text back into an
		/// XmlDocument.
		/// </summary>
		public XmlDocument SaveData()
		{
			if(!Initialised)
			{
				return null;
			}
			// Stores the ListItem value, so "All" is saved as -1 and a profession as its ID.
			int profession = ((ListItem)GetDisplay().cbProfession.SelectedItem).Value;

			StringBuilder docString = new StringBuilder();		
			XmlTextWriter writer = new XmlTextWriter(new StringWriter(docString));

			writer.Formatting = Formatting.Indented;

			writer.WriteStartDocument(true);
            writer.WriteStartElement("armoritems");
			writer.WriteAttributeString("version", version.ToString());
			writer.WriteAttributeString("profession", profession.ToString());

			foreach(ArmorItem item in GetDisplay().ArmorItems)
			{
				writer.WriteStartElement("armor");
				writer.WriteAttributeString("slot", item.Slot);
				if(item.SelectedItem != null)
				{
					writer.WriteAttributeString("name", item.SelectedItem.Name);
					writer.WriteAttributeString("ql", item.SelectedQL.QL.ToString());
				}
				else
				{
					writer.WriteAttributeString("name", string.Empty);
					writer.WriteAttributeString("ql", string.Empty);
				}
				writer.WriteEndElement();
			}
			writer.WriteEndElement();
			writer.WriteEndDocument();

			XmlDocument doc = new XmlDocument();

			doc.LoadXml(docString.ToString());
			return doc;
		}

		/// <summary>
		/// Selects the profession first because that selection fires the profession handler and
		/// re-maps the slots; then each armor node with a known slot is cleared when its name is
		/// empty or filled by name and QL, and nodes with unknown slots are skipped.
		/// </summary>
		public void LoadData(XmlDocument doc)
		{
			string profession = doc.DocumentElement.Attributes["profession"].InnerText;
			
			foreach(ListItem li in GetDisplay().cbProfession.Items)
			{
				// Compares the saved text with each value's string form, so "-1" picks "All"; if
				// nothing matches, the current selection stays.
				if(li.Value.ToString() == profession)
				{
					GetDisplay().cbProfession.SelectedItem = li;
					break;
				}
			}

			string slot;
			string name;
			string ql;
			ArmorItem currentArmorItem;
			foreach(XmlNode node in doc.DocumentElement.ChildNodes)
			{
				slot = node.Attributes["slot"].InnerText;
				name = node.Attributes["name"].InnerText;
				ql = node.Attributes["ql"].InnerText;
				
				if(ArmorSlotItems.ContainsKey(slot))
				{
					currentArmorItem = (ArmorItem)ArmorSlotItems[slot];
					if(name == string.Empty)
					{
						currentArmorItem.Clear();
					}
					else
					{
						// Find runs before SetQL so the QL is set on the item just found.
						currentArmorItem.Find(name);
						currentArmorItem.SetQL(int.Parse(ql));
					}
					
				}
			}
		}

		public string FileExtension
		{
			get { return "armor"; }
		}

		private void ArmorPage_OnInfo(string text)
		{
			if(OnInfo != null)
			{
				OnInfo(text);
			}
		}

		/// <summary>
		/// Any slot's item change raises OnDataChanged with this page as the sender.
		/// </summary>
		private void ArmorPage_OnItemChange(object sender, EventArgs e)
		{
			if(OnDataChangedHandler != null)
			{
				OnDataChangedHandler(this, new EventArgs());
			}
		}

		/// <summary>
		/// For each slot, remembers the chosen item and QL, assigns the slot index for the new
		/// profession, registers the slot on first sight, then finds the item again by name and
		/// restores its QL; a negative index is ignored.
		/// </summary>
		private void cbProfession_SelectedIndexChanged(object sender, EventArgs e)
		{
			if(GetDisplay().cbProfession.SelectedIndex < 0)
			{
				return;
			}
			ListItem selection = (ListItem)GetDisplay().cbProfession.SelectedItem;
			
			// Profession needs to be set before Slot to ensure
			// an indexing error doesn't occur when the alternate indexing
			// items are called.
			lookup.AlternateIndexItems.Profesion = selection.Name;
			ArmorItem armorItem;
			IDataItem dataItem;
			IItemQL itemQL;
			for(int i=0; i<slots.Length; i++)
			{
				armorItem = GetDisplay().ArmorItems[i];
				dataItem = null;
				itemQL = null;
				// The earlier choice is restored only when both an item and a QL were set.
				if(armorItem.SelectedItem != null && armorItem.SelectedQL != null)
				{
					dataItem = armorItem.SelectedItem;
					itemQL = armorItem.SelectedQL;
				}
			
				// Slots are looked up by name in the profession's slot index, so each name in
				// slots must exist there.
				armorItem.ItemSlot = lookup.AlternateIndexItems.Slots[slots[i]];

				if(!ArmorSlotItems.ContainsKey(armorItem.Slot))
				{
					ArmorSlotItems.Add(armorItem.Slot, armorItem);
				}

				if(dataItem != null && itemQL != null)
				{
					armorItem.Find(dataItem.Name);
					armorItem.SetQL(itemQL.QL);
				}
			}
		}


		/// <summary>
		/// Loads the preset file named by the "armorpresetfile" setting, relative to the working
		/// directory, with no XML resolver so no external resources are fetched. The first three
		/// child elements of the root fill the RK, SL and Tier lists in that order; each item's
		/// text is shown and its "value" attribute is used.
		/// </summary>
		private void btnPresets_Click(object sender, EventArgs e)
		{
			string filepath;
			filepath = skillEmulator.ConfigSettings["armorpresetfile"].Value;
			filepath = Path.Combine(WorkingDirectory, filepath);
			XmlDocument doc = new XmlDocument();
			doc.XmlResolver = null;
			doc.Load(filepath);

			FormPreset presetsForm = new FormPreset();

			int count =0;
			foreach(XmlNode node in doc.DocumentElement.ChildNodes)
			{
				ArrayList comboboxItems = new ArrayList();
				foreach(XmlNode itemNode in node.ChildNodes)
				{
					ListItemString li = new ListItemString(itemNode.InnerText, itemNode.Attributes["value"].InnerText);
					comboboxItems.Add(li);
				}

				// Elements after the third are read but go to no list.
				switch(count)
				{
					case 0:
						presetsForm.cbRK.DataSource = comboboxItems;
						break;
					case 1:
						presetsForm.cbSL.DataSource = comboboxItems;
						break;
					case 2:
						presetsForm.cbTier.DataSource = comboboxItems;
						break;
				}
				
				count++;
			}

			ArrayList professions = new ArrayList();
			// "None Selected" sits at index 0, so the Tier apply handler treats index 0 as no
			// profession chosen.
			professions.Add("None Selected");
			foreach(int id in skillEmulator.Professions.GetIDs())
			{
				professions.Add(skillEmulator.Professions[id].Name);
			}
			presetsForm.cbProfession.DataSource = professions;

			presetsForm.btnApplyRK.Click +=new EventHandler(btnApplyRK_Click);
			presetsForm.btnApplySL.Click +=new EventHandler(btnApplySL_Click);
			presetsForm.btnApplyTier.Click +=new EventHandler(btnApplyTier_Click);

			// Modal; the Apply handlers close it, and it is disposed once it returns.
			presetsForm.ShowDialog(GetDisplay());
			presetsForm.Dispose();
		}

		/// <summary>
		/// Finds the dialog through the button's parent. Index 0 is treated as no choice; otherwise
		/// every slot searches for the chosen RK value, by end of name for special presets and by
		/// Find for the rest, and the dialog closes. Layout is resumed in finally even if a search
		/// throws.
		/// </summary>
		private void btnApplyRK_Click(object sender, EventArgs e)
		{
			FormPreset parentForm;
			parentForm = (FormPreset)((Button)sender).Parent;
			try
			{
				GetDisplay().SuspendLayout();
				if(parentForm.cbRK.SelectedIndex>0)
				{
					foreach(ArmorItem item in GetDisplay().ArmorItems)
					{
						ListItemString lis = (ListItemString)parentForm.cbRK.SelectedItem;
						item.SuspendLayout();
						if(IsSpecial(lis.Value))
						{
							item.FindFromEnd(lis.Value);
						}
						else
						{
							item.Find(lis.Value);
						}
						item.ResumeLayout();
					}
					parentForm.Close();
				}
			}
			finally
			{
				GetDisplay().ResumeLayout(true);
			}

		}

		/// <summary>
		/// Works like the RK handler but reads the SL list.
		/// </summary>
		private void btnApplySL_Click(object sender, EventArgs e)
		{
			FormPreset parentForm;
			parentForm = (FormPreset)((Button)sender).Parent;
			try
			{
				GetDisplay().SuspendLayout();
				if(parentForm.cbSL.SelectedIndex>0)
				{
					foreach(ArmorItem item in GetDisplay().ArmorItems)
					{
						ListItemString lis = (ListItemString)parentForm.cbSL.SelectedItem;
						item.SuspendLayout();
						
						if(IsSpecial(lis.Value))
						{
							item.FindFromEnd(lis.Value);
						}
						else
						{
							item.Find(lis.Value);
						}
						item.ResumeLayout();
					}
					parentForm.Close();
				}
			}
			finally
			{
				GetDisplay().ResumeLayout(true);
			}

		}

		/// <summary>
		/// Needs both a tier and a profession past index 0. It first selects the page's profession,
		/// whose handler re-maps the slots, then searches every slot by tier value and profession
		/// name and closes the dialog.
		/// </summary>
		private void btnApplyTier_Click(object sender, EventArgs e)
		{
			FormPreset parentForm;
			parentForm = (FormPreset)((Button)sender).Parent;
			try
			{
				GetDisplay().SuspendLayout();
				if(parentForm.cbTier.SelectedIndex>0 && parentForm.cbProfession.SelectedIndex>0)
				{
					// FindString is a prefix match; if no profession matches it gives -1, and the
					// profession handler then returns without re-mapping.
					GetDisplay().cbProfession.SelectedIndex = GetDisplay().cbProfession.FindString(parentForm.cbProfession.SelectedValue.ToString());
					foreach(ArmorItem item in GetDisplay().ArmorItems)
					{						
						item.SuspendLayout();
						item.Find(parentForm.cbTier.SelectedValue.ToString(), 
							parentForm.cbProfession.SelectedValue.ToString());
						item.ResumeLayout();
					}
					parentForm.Close();
				}
			}
			finally
			{
				GetDisplay().ResumeLayout(true);
			}

		}


		private void ArmorPage_MouseLeave(object sender, EventArgs e)
		{
		}

		private void ArmorPage_MouseMove(object sender, MouseEventArgs e)
		{
		}


		
		/// <summary>
		/// Index 1 is the effects tab; its summary is refreshed with the skill list and freshly
		/// computed Buffs only when that tab is selected.
		/// </summary>
		private void tabArmor_SelectedIndexChanged(object sender, EventArgs e)
		{
			if(GetDisplay().tabArmor.SelectedIndex == 1)
			{
				// Effects Tab Loaded
				GetDisplay().effectsSummary1.SkillItemCollection = skillEmulator.Skills;
				GetDisplay().effectsSummary1.Effects = Buffs;
			}
		}

		/// <summary>
		/// Exact, case-sensitive match against the special preset list.
		/// </summary>
		private bool IsSpecial(string armor)
		{
			for(int i=0; i<specialPreset.Length; i++)
			{
				if(armor == specialPreset[i])
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Acts only when the dialog ends with OK. A slot is searched if Replace is checked or it
		/// has no QL yet; operator 0 uses FindContains, 1 uses Find and 2 uses FindFromEnd, in the
		/// dialog's list order.
		/// </summary>
		private void btnSearch_Click(object sender, EventArgs e)
		{
			SearchForm sf = new SearchForm();
			if(sf.ShowDialog(GetDisplay())==DialogResult.OK)
			{
				foreach(ArmorItem item in GetDisplay().ArmorItems)
				{
					item.SuspendLayout();
					if(sf.chkReplace.Checked || item.SelectedQL==null)
					{
						switch(sf.cbOperator.SelectedIndex)
						{
							case 0:
								item.FindContains(sf.txtSearchFor.Text);
								break;
							case 1:
								item.Find(sf.txtSearchFor.Text);
								break;
							case 2:
								item.FindFromEnd(sf.txtSearchFor.Text);
								break;
						}
					}
					item.ResumeLayout();
				}
			}
			sf.Dispose();
		}

		private void btnDetailed_Click(object sender, EventArgs e)
		{
			DetailedSearch();
		}

		/// <summary>
		/// Gives the dialog the emulator, slot names and shared lookup; items it applies arrive
		/// through form_ApplyItem while it is open.
		/// </summary>
		private void DetailedSearch()
		{
			DetailedSearchForm form = new DetailedSearchForm();
			form.SkillEmulator = skillEmulator;
			form.Slots = slots;
			form.DataItemLookup = lookup;
			form.ApplyItem += new ApplyItemHandler(form_ApplyItem);
			form.ShowDialog();
			form.Dispose();
		}

		/// <summary>
		/// Sets every slot whose Slot string equals the given slot: it finds the item by name, then
		/// sets the QL.
		/// </summary>
		private void form_ApplyItem(IDataItem dataItem, int QL, string slot)
		{	
			foreach(ArmorItem item in GetDisplay().ArmorItems)
			{
				if(item.Slot==slot)
				{
					item.SuspendLayout();
					item.Find(dataItem.Name);
					item.SetQL(QL);
					item.ResumeLayout();
				}
			}
		}


		/// <summary>
		/// Follows the character's profession only when the "filtercharsettings" setting is "1",
		/// selecting the exact profession name searched from index 0; setting the index fires the
		/// profession handler.
		/// </summary>
		private void Character_OnProfessionChanged(object sender,EventArgs args)
		{
			if(skillEmulator.ConfigSettings["filtercharsettings"].Value	== "1")
			{
				int profid = skillEmulator.Character.Profession;
				GetDisplay().cbProfession.SelectedIndex = GetDisplay().cbProfession.FindStringExact(skillEmulator.Professions[profid].Name, 0);
			}


		}

		private void ArmorPage_GotFocus(object sender, EventArgs e)
		{
			CurrentItem = (ArmorItem)sender;
		}

		private void ArmorPage_LostFocus(object sender, EventArgs e)
		{
			CurrentItem = null;
		}

	}
}
