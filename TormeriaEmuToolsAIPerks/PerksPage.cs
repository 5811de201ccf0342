/*
 * An add-in page for picking AI perks. SkillEmulator must be set before Initialise, which reads
 * professions, breeds and the "AIPerks" data from it and then builds the spinners and combos.
 * RefreshPerks fills lstPerks with perks that fit the chosen profession and breed. Selecting a
 * perk runs ShowPerkOptions, which sets up one CustomCheckbox per QL, up to ten. Ticking a box
 * goes through SetPerkOption, which stores the first n QLs of that perk in perkPoints.Perks and
 * then redraws the options, the points and the effect summaries.
 */
using System;
using System.Text;
using System.IO;
using System.Xml;
using System.Collections;
using Tormeria.EmuTools.Interface.Addin;
using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Index;
using Tormeria.EmuTools.Data.Generic;
using System.Windows.Forms;
using AODB.Utilities;

namespace Tormeria.EmuTools.AIPerks
{
	public class PerksPage : IAddinPage, ISaveData
	{
		/// <summary>
		/// Shared translator between attribute names and numbers, used for requirement checks and
		/// for tooltip text.
		/// </summary>
		internal static AODB.Utilities.Lookup Lookup = new AODB.Utilities.Lookup();

		#region Events
		public event InfoEventHandler OnInfo;
		#endregion

		ISkillEmulator skillEmulator = null;
		bool initialised = false;
		IDataItemLookup dataItems = null;
		PerksView view = null;
		int version = 1;
		/// <summary>
		/// Character level spinner, 1 to 220, checked against level requirements.
		/// </summary>
		QLManipulator QL;
		/// <summary>
		/// AI level spinner, 0 to 30; its value becomes the perk point total.
		/// </summary>
		QLManipulator AIQL;
		/// <summary>
		/// Backing list bound to lstPerks; each entry's Name is the shown text, and its Value is
		/// the plain perk name used as the Perks key.
		/// </summary>
		ArrayList list = new ArrayList();
		/// <summary>
		/// The perk being worked on: ShowPerkOptions and LoadData set it, and SetPerkOption acts on
		/// whatever it holds at that moment.
		/// </summary>
		IDataItem dataItem = null;
		PerkPointsCalculator perkPoints;
		int professionReq = 0;
		int levelReq = 0;

		#region Constructor
		public PerksPage()
		{
			professionReq = Lookup.AttributeNum("Profession");
			// Unlike professionReq, the level requirement's attribute number is fixed here rather
			// than looked up by name.
			levelReq = 54;
		}
		#endregion
        public string CurrentItemID
        {
            get
            {
                return "";
            }
        }
        /// <summary>
        /// Needs Initialise first, because perkPoints, QL and AIQL are created there.
        /// </summary>
        public void Clear()
        {
            perkPoints.Perks.Clear();
            foreach(ListItem item in GetDisplay().cbProfession.Items)
            {
                if(item.Value == skillEmulator.Character.Profession)
                {
                    // Setting SelectedItem raises SelectedIndexChanged when the index changes,
                    // which runs RefreshPerks once Initialise has hooked it; if no entry matches,
                    // the selection stays as it was.
                    GetDisplay().cbProfession.SelectedItem = item;
                    break;
                }
            }
            QL.Value = skillEmulator.Character.Level;
            AIQL.Value = 0;
            ShowPerkOptions();
            ShowPoints();
        }

		#region IAddinPage

		#region Display Members
		public string Title
		{
			get { return "AI Perks"; }
		}

		public IEffects Buffs
		{
			get{
				// Builds a fresh total on every read, summing every taken QL of every perk; two
				// QLs that each give +5 to one ID yield a single effect of 10.
				Effects buffEffects = new Effects();
				foreach(ItemQLs itemQLs in perkPoints.Perks.Values)
				{
					for(int i=0;i<itemQLs.Count();i++)
					{
						Combine(buffEffects, itemQLs[i].Effects);
					}
				}
				return buffEffects;
			}
		}
		void Combine(Effects effects, IEffects sourceEffects)
		{
			foreach(int effectID in sourceEffects.IDs)
			{
				// An ID already in the total has its value increased; any other ID is added as a
				// new Effect.
				if(effects.GetByID(effectID)!= null)
				{
					((Effect)effects.GetByID(effectID)).Value += sourceEffects.GetByID(effectID).Value;
				}
				else
				{
					effects.Add(new Effect(effectID, sourceEffects.GetByID(effectID).Value));
				}
			}
		}
		public void UnInitialise()
		{
			
		}
		
		public MainMenu SubMenu
		{
			get { return null; }
		}

		public ISkillEmulator SkillEmulator
		{
			set { 
				skillEmulator = value; 
				// Each assignment adds these handlers, so the page follows later profession and
				// level changes of the character.
				value.Character.OnProfessionChanged += new EventHandler(Character_OnProfessionChanged);
				value.Character.OnLevelChanged +=new EventHandler(Character_OnLevelChanged);
			}
		}

		public void Initialise( string workingDirectory )
		{
			QL = new QLManipulator();
			QL.min = 1;
			QL.max = 220;
			QL.Value = 1;
			QL.Name = "Lvl:";
			QL.StepIncrement = 1;

			AIQL = new QLManipulator();
			AIQL.min = 0;
			AIQL.max = 30;
			AIQL.Value = 0;
			AIQL.Name = "AI Lvl:";
			AIQL.StepIncrement = 1;

			// Each spinner is bound to its view control before its change handler is hooked.
			GetDisplay().selLevel.SetData(QL);
			QL.OnDataChanged +=new EventHandler(QL_OnDataChanged);
			
			GetDisplay().selAILevel.SetData(AIQL);
			AIQL.OnDataChanged +=new EventHandler(AIQL_OnDataChanged);

			// perkPoints exists only from here on; Clear, LoadData, ShowPoints and Buffs all read
			// it.
			perkPoints = new PerkPointsCalculator();
			perkPoints.OnPointsChange +=new EventHandler(perkPoints_OnPointsChange);

			// The first entry of each combo is a "General" item with Value -1; RefreshPerks treats
			// profession index 0 as no profession filter.
			ListItem item = new ListItem("General Profession", -1);
			GetDisplay().cbProfession.Items.Add(item);
			foreach(int id in skillEmulator.Professions.GetIDs())
			{
				// Profession entries carry the profession's ID, while breed entries carry the id
				// key they were found under.
				item = new ListItem(skillEmulator.Professions[id].Name, skillEmulator.Professions[id].ID);
				GetDisplay().cbProfession.Items.Add(item);
			}
			item = new ListItem("General Breed", -1);
			GetDisplay().cbBreed.Items.Add(item);
			foreach(int id in skillEmulator.Breeds.GetIDs())
			{
				item = new ListItem(skillEmulator.Breeds[id].Name, id);
				GetDisplay().cbBreed.Items.Add(item);
			}
			dataItems = skillEmulator.DataLoader["AIPerks"];
			// Loads the perk data before any FindItem call made by RefreshPerks.
			dataItems.PreLoadFile();
			// These indexes are set before the SelectedIndexChanged handlers are hooked, so they
			// do not trigger RefreshPerks; it runs once, explicitly, just below.
			GetDisplay().cbBreed.SelectedIndex = 0;
			GetDisplay().cbProfession.SelectedIndex = 0;

			GetDisplay().cbProfession.SelectedIndexChanged +=new EventHandler(cbProfession_SelectedIndexChanged);
			GetDisplay().cbBreed.SelectedIndexChanged +=new EventHandler(cbBreed_SelectedIndexChanged);
			GetDisplay().tabSetup.SelectedIndexChanged +=new EventHandler(tabSetup_SelectedIndexChanged);
			RefreshPerks();
			// With the handlers now hooked, these syncs can move the combos to the character's
			// profession and breed, which runs RefreshPerks again.
			Character_OnProfessionChanged(this, null);
			Character_OnLevelChanged(this, null);
			Character_OnBreedChanged(this, null);
			// Set last, so SaveData returns null until the whole setup has run.
			initialised = true;
		}
		#region OnDataChanged
		public event EventHandler OnDataChanged;
		#endregion

		PerksView GetDisplay()
		{
			// Creates the view lazily, so every caller shares one PerksView instance.
			if(view == null) view = new PerksView(); return view;
		}
		public System.Windows.Forms.UserControl Display
		{
			get{ return GetDisplay(); }
		}
		public bool Initialised
		{
			get { return initialised; }
		}
		public string Name
		{
			get { return "AI Perks"; }
		}
		#endregion

		#region Activation
		public void Activate()
		{
		}

		public void Leave()
		{
		}
		#endregion
		#endregion

		#region Data Saving
		public XmlDocument SaveData()
		{
			if (!Initialised)
				return null;

			int profession = ( (ListItem)GetDisplay().cbProfession.SelectedItem ).Value;
			// Converts QL.Value to int by way of its text.
			int qualityLevel = int.Parse( QL.Value.ToString() );

			StringBuilder sb = new StringBuilder();
			XmlTextWriter xr = new XmlTextWriter(new StringWriter(sb));
			xr.Formatting = Formatting.Indented;
			xr.WriteStartDocument(true);
			xr.WriteStartElement("perks");
			xr.WriteAttributeString("version", version.ToString() );
			xr.WriteAttributeString("profession", profession.ToString() );
			xr.WriteAttributeString("level", qualityLevel.ToString() );
			// Each perk is written as its name plus ql = taken count − 1, the index of its highest
			// taken QL; three taken QLs give ql="2".
			foreach(DictionaryEntry de in perkPoints.Perks)
			{
				xr.WriteStartElement("perk");
				xr.WriteAttributeString("name", de.Key.ToString());
				IItemQLs itemQLs = (IItemQLs)de.Value;
				xr.WriteAttributeString("ql", (itemQLs.Count()-1).ToString() );
				xr.WriteEndElement();
			}
			xr.WriteEndElement();
			xr.WriteEndDocument();

			XmlDocument doc = new XmlDocument();
			// The XML is written into a StringBuilder and then parsed back, so the caller gets an
			// XmlDocument.
			doc.LoadXml( sb.ToString() );

			return doc;
		}
		#region LoadData
		public void LoadData(XmlDocument doc)
		{
			// Perks are cleared before the profession changes, so RefreshPerks has nothing to
			// prune.
			perkPoints.Perks.Clear();
			ShowPerkOptions();
			ShowPoints();
			string professionStr = doc.DocumentElement.Attributes["profession"].InnerText;
			string levelStr = doc.DocumentElement.Attributes["level"].InnerText;
			foreach(ListItem item in GetDisplay().cbProfession.Items)
			{
				// Entries are matched by comparing their Value as text with the saved profession
				// attribute.
				if(item.Value.ToString() == professionStr)
				{
					GetDisplay().cbProfession.SelectedItem = item;
					break;
				}
			}
			
			// Profession and level are restored before the perks, because a later profession
			// change would make RefreshPerks drop perks that are not listed.
			QL.Value = int.Parse(levelStr);
			
			foreach(XmlNode node in doc.DocumentElement.ChildNodes)
			{
				string name = node.Attributes["name"].InnerText;
				string ql = node.Attributes["ql"].InnerText;
				// Sets the shared dataItem because SetPerkOption reads it; SetPerkOption then
				// calls ShowPerkOptions, which resets dataItem to the selected list item before
				// the next loop pass.
				dataItem = dataItems.FindItem(name);

				// With enabled true, a saved ql of 2 takes QLs 0, 1 and 2, which is 3 points.
				SetPerkOption(int.Parse(ql), true);
			}
		}
		#endregion
		public string FileExtension
		{
			get { return "perk"; }
		}
		#endregion

		#region QL
		private void QL_OnDataChanged(object sender, EventArgs e)
		{
			// A level change re-checks which options are enabled.
			ShowPerkOptions();
		}
		private void perkPoints_OnPointsChange(object sender, EventArgs e)
		{
			ShowPoints();
		}
		#region ShowPoints()
		private void ShowPoints()
		{
			// Shows "Perk Points used/total", for example "Perk Points 5/10", and then pushes the
			// total of all perk effects into the second summary.
			GetDisplay().lblPoints.Text = "Perk Points " + perkPoints.PointsUsed.ToString() + "/" + perkPoints.Points.ToString();
			GetDisplay().effectsSummary2.SkillItemCollection = skillEmulator.Skills;
			GetDisplay().effectsSummary2.Effects = Buffs;
			// Tells the host that the page's data has changed, after every change to perks or
			// points.
			if(OnDataChanged != null)
				OnDataChanged(this, new EventArgs());
		}

		#endregion
		#endregion
		#region Profession Select
		private void cbProfession_SelectedIndexChanged(object sender, EventArgs e)
		{
			RefreshPerks();
		}

		#region RefreshPerks
		private void RefreshPerks()
		{
			// The handler is detached so that clearing and rebinding the list do not run
			// ShowPerkOptions partway through the rebuild.
			GetDisplay().lstPerks.SelectedIndexChanged -= new EventHandler(lstPerks_SelectedIndexChanged);
			// refresh list
			// refresh list of perks
			list.Clear();
			// DataSource must be null before Items can be cleared, and resetting it also makes the
			// later rebind of the same list object take effect.
			GetDisplay().lstPerks.DataSource = null;
			GetDisplay().lstPerks.Items.Clear();
			Hashtable hash = new Hashtable();
			// With a specific profession chosen, the first pass lists that profession's own perks:
			// those whose first QL has a Profession requirement and whose breed fits.
			if(GetDisplay().cbProfession.SelectedIndex > 0)
			{
				ListItem item = (ListItem)GetDisplay().cbProfession.SelectedItem;
				((DataItemLookup)dataItems).AlternateIndexItems.Profesion = item.Name;
				((DataItemLookup)dataItems).AlternateIndexItems.Load("generic");
				IIndexItemSlot slot = ((DataItemLookup)dataItems).AlternateIndexItems.Slots["generic"];
				IIndexItemGroup group = slot[0];
				for(int i = 0; i < group.Count; i++)
				{ 
					IDataItem data = dataItems.FindItem(group[i].Name);

					if(!IsGeneric(data.QLs[0].Requirements) && SupportsBreed(data.QLs[0].Requirements))
					{
						ListItemString itemString = new ListItemString(group[i].Name, group[i].Name);
						list.Add(itemString);
						hash.Add(itemString.Value, null);
					}
				}
			}
			else
			{
				((DataItemLookup)dataItems).AlternateIndexItems.Profesion = "All";
			}

			((DataItemLookup)dataItems).AlternateIndexItems.Load("generic");
			// The second pass loads the index with whatever Profesion was just set, and lists
			// generic perks with the "(Gen) " prefix.
			IIndexItemSlot slot2 = ((DataItemLookup)dataItems).AlternateIndexItems.Slots["generic"];
			IIndexItemGroup group2 = slot2[0];
			for(int i = 0; i < group2.Count; i++)
			{ 
				IDataItem data = dataItems.FindItem(group2[i].Name);
								
				if(IsGeneric(data.QLs[0].Requirements) && SupportsBreed(data.QLs[0].Requirements))
				{
					ListItemString itemString = new ListItemString("(Gen) " + group2[i].Name, group2[i].Name);
					list.Add(itemString);
					// hash collects every listed perk name, so taken perks can be checked against
					// it below.
					hash.Add(itemString.Value, null);
				}
			}

			GetDisplay().lstPerks.DataSource = list;

			// Keys are copied to an array first, because removing from a Hashtable while
			// enumerating its Keys throws.
			string[] keys = new string[perkPoints.Perks.Keys.Count];
			perkPoints.Perks.Keys.CopyTo(keys, 0);
			foreach(string key in keys)
			{
				if(!hash.ContainsKey(key))
				{
					// A taken perk that is no longer offered after a profession or breed change is
					// dropped, and its points go with it.
					perkPoints.Perks.Remove(key);
				}
			}
			GetDisplay().lstPerks.SelectedIndex = -1;
			// Going to -1 and then 0 makes the first perk selected; the handler is still detached,
			// so ShowPerkOptions is called explicitly below.
			GetDisplay().lstPerks.SelectedIndex = 0;
			GetDisplay().lstPerks.SelectedIndexChanged += new EventHandler(lstPerks_SelectedIndexChanged);			
			ShowPerkOptions();
			ShowPoints();
		}

		#endregion
		#region IsGeneric()
		/// <summary>
		/// A perk counts as generic when none of the requirements has the Profession attribute ID.
		/// </summary>
		bool IsGeneric(IRequirements reqs)
		{
			for(int i = 0; i < reqs.Count(); i++)
			{
				IRequirement req = reqs[i];
				if (req.ID == Lookup.AttributeNum("Profession"))
				{
					return false;
				}
			}
			return true;
		}
		#endregion
		#endregion
		private void lstPerks_SelectedIndexChanged(object sender, EventArgs e)
		{
			ShowPerkOptions();
		}
		#region ShowPerkOptions()		
		private void ShowPerkOptions()
		{			
			// The entry's Value is the plain perk name, without the "(Gen) " prefix or the count.
			ListItemString item = (ListItemString)GetDisplay().lstPerks.SelectedItem;
			dataItem = dataItems.FindItem(item.Value);

			int count = dataItem.QLs.Count();
			// The view holds ten option boxes; the ones past this perk's QL count are hidden and
			// unhooked.
			for(int i = count; i<10; i++)
			{
				GetDisplay().PerkOptions[i].Visible = false;
				GetDisplay().PerkOptions[i].OnCheckChanged -=new EventHandler(PerksPage_CheckedChanged);
			}

			Effects newEffects = new Effects(); 
			for(int i=0; i < dataItem.QLs.Count(); i++)
			{
				// Unhooked so that setting Checked below does not call SetPerkOption; it is hooked
				// again after the box is set.
				GetDisplay().PerkOptions[i].OnCheckChanged -=new EventHandler(PerksPage_CheckedChanged);
				bool levelSupported = false;
				bool professionSupported = false;
				bool hasProfessionRequirement = false;
				for(int j=0; j<dataItem.QLs[i].Requirements.Count(); j++)
				{
					IRequirement requirement = dataItem.QLs[i].Requirements[j];
					// Once any profession requirement matches, later ones are skipped; with
					// requirements for two professions, choosing either one is enough.
					if (requirement.ID == professionReq && !professionSupported)
					{
						professionSupported = SupportsProfession(requirement);
						hasProfessionRequirement = true;
					}
					else if (requirement.ID == levelReq && !levelSupported)
					{
						levelSupported = SupportsLevel(requirement);						
					}
				}

				bool breedSupported = SupportsBreed(dataItem.QLs[i].Requirements);

				// Hidden when a profession requirement is not met, otherwise shown if the breed fits
				bool show = (!professionSupported && hasProfessionRequirement) ? false : breedSupported;

				GetDisplay().PerkOptions[i].Visible = show;

				// A box is enabled only when a level requirement is met by the level spinner.
				GetDisplay().PerkOptions[i].Enabled = levelSupported;
				// QL index 0 is labelled with the perk name followed by " 1".
				GetDisplay().PerkOptions[i].Text = dataItem.Name + " " + (i+1).ToString();
				// The taken QLs always form a prefix, so the boxes below the taken count are
				// ticked.
				GetDisplay().PerkOptions[i].Checked = IsChecked(dataItem, i) ;
				GetDisplay().tip.SetToolTip(GetDisplay().PerkOptions[i], GetTipText(dataItem.QLs[i]));
				// The tooltip is set on the label and on the inner checkbox as well, so hovering
				// any part shows it; the option's own tooltip is also what PerksPage_GotFocus
				// publishes.
				GetDisplay().PerkOptions[i].tip.SetToolTip(GetDisplay().PerkOptions[i].lblText, GetTipText(dataItem.QLs[i]));
				GetDisplay().PerkOptions[i].tip.SetToolTip(GetDisplay().PerkOptions[i].checkBox1, GetTipText(dataItem.QLs[i]));
				GetDisplay().PerkOptions[i].OnCheckChanged +=new EventHandler(PerksPage_CheckedChanged);
				GetDisplay().PerkOptions[i].GotFocus -=new EventHandler(PerksPage_GotFocus);
				GetDisplay().PerkOptions[i].LostFocus -=new EventHandler(PerksPage_LostFocus);
				// Removing before adding keeps exactly one subscription per box across repeated
				// calls.
				GetDisplay().PerkOptions[i].GotFocus +=new EventHandler(PerksPage_GotFocus);
				GetDisplay().PerkOptions[i].LostFocus +=new EventHandler(PerksPage_LostFocus);

				if(IsChecked(dataItem, i))
				{
					// Only the selected perk's ticked QLs feed the first summary.
					Combine(newEffects, dataItem.QLs[i].Effects);
				}
			}
			SetItemSelectedView();
			GetDisplay().effectsSummary1.SkillItemCollection = skillEmulator.Skills;
			GetDisplay().effectsSummary1.Effects = newEffects;
		}
		#region GetTipText(IItemQL ql)
		string GetTipText(IItemQL ql)
		{
			StringBuilder sb = new StringBuilder();
			for(int i=0; i < ql.Effects.Count(); i++)
			{
				IEffect effect = ql.Effects[i];
				// "Effects:" is written once, before the first effect; with no effects, the text
				// starts with the blank line below.
				if(sb.Length == 0)
					sb.Append("Effects:");
				sb.Append(Environment.NewLine);
				sb.Append (Lookup.AttributeName(effect.ID) + " " + Lookup.AttributeValue(effect.ID, effect.Value));
			}
			if(sb.Length > 0)
				sb.Append(Environment.NewLine);
			sb.Append(Environment.NewLine);
			for(int i=0; i < ql.Requirements.Count(); i++)
			{
				IRequirement requirement = ql.Requirements[i];
				if(i==0) sb.Append("Requirements:");
				sb.Append(Environment.NewLine);
				// A requirement whose ID is not above zero adds only an empty line.
				if(requirement.ID > 0)
				{
					// "And" is left out, and any other child operator goes in front of the
					// attribute name.
					string oper = requirement.ChildOperator == "And" ? string.Empty : requirement.ChildOperator;
					sb.Append(oper);
					sb.Append(oper.Length > 0 ? " ": "");
					sb.Append (Lookup.AttributeName(requirement.ID));
					switch (requirement.Operator)
					{
						case "2":
							sb.Append(" >= ");
							break;
						case "3":
							sb.Append(" <= ");
							break;
						case "0":
						case "22":
							sb.Append(" == ");
							break;
						default:
							// Operator codes other than the four above are parsed as numbers and
							// shown as attribute names; a non-numeric code makes int.Parse throw.
							sb.Append(Lookup.AttributeName(int.Parse(requirement.Operator)));
							break;
					}
					sb.Append(Lookup.AttributeValue(requirement.ID, requirement.Value));
				}
			}
			return sb.ToString();
		}
		#endregion
		bool IsChecked(IDataItem dataItem, int qlIndex)
		{
			if (perkPoints.Perks.ContainsKey(dataItem.Name))
			{
				IItemQLs itemQLs = (IItemQLs)perkPoints.Perks[dataItem.Name];
				// With 2 QLs taken, indexes 0 and 1 are checked and index 2 is not.
				if(itemQLs.Count() > qlIndex)
					return true;
			}
			return false;
		}
		#region SetItemSelectedView();
		/// <summary>
		/// Rewrites each list entry's text from its Value, keeping "(Gen) " and adding the taken
		/// count; a generic perk X with 3 QLs shows "(Gen) X (3)".
		/// </summary>
		private void SetItemSelectedView()
		{
			// Update Items
			GetDisplay().lstPerks.SelectedIndexChanged -= new EventHandler(lstPerks_SelectedIndexChanged);
			// The handler is detached and the index is saved, so refreshing and restoring the
			// selection do not re-enter ShowPerkOptions, which calls this method.
			int selectedIndex = GetDisplay().lstPerks.SelectedIndex;
			foreach(ListItemString listItem in list)
			{
				// A perk no longer taken is not in Perks, and gets its plain name back.
				ItemQLs itemQLs = (ItemQLs)perkPoints.Perks[listItem.Value];
				string gen = string.Empty;
				if(listItem.Name.StartsWith("(Gen"))
				{
					gen = "(Gen) ";
				}
				if(itemQLs != null && itemQLs.Count() > 0)
				{
					listItem.Name =	listItem.Value + " (" + itemQLs.Count().ToString() + ")";
				}
				else
					listItem.Name =	listItem.Value;
				listItem.Name = gen + listItem.Name;
			}
			CurrencyManager currencyManager = (CurrencyManager)GetDisplay().lstPerks.BindingContext[list];
			// Changing Name inside the ArrayList raises no change notification, so Refresh makes
			// the bound list re-read the texts.
			if(currencyManager != null) currencyManager.Refresh();
			GetDisplay().lstPerks.SelectedIndex = selectedIndex;
			GetDisplay().lstPerks.SelectedIndexChanged += new EventHandler(lstPerks_SelectedIndexChanged);
		}
		#endregion
		#region SupportsProfession(IRequirement requirement)
		bool SupportsProfession(IRequirement requirement)
		{
			ListItem profItem = (ListItem)GetDisplay().cbProfession.SelectedItem;
			// A match needs the selected profession's Value to equal the requirement's Value;
			// "General Profession" carries -1.
			return ( profItem.Value == requirement.Value ); 
		}
		#endregion
		#region SupportsLevel(IRequirement requirement)
		bool SupportsLevel(IRequirement requirement)
		{
			// The requirement is met when the spinner's level is at least its value; level 100
			// against a requirement of 75 passes.
			return (int.Parse( QL.Value.ToString()) >= requirement.Value);
		}
		#endregion
		#region SupportsBreed(IRequirements requirements)
		bool SupportsBreed(IRequirements requirements)
		{
			bool supports = true;
			ListItem breedItem = (ListItem)GetDisplay().cbBreed.SelectedItem;
			// A breed Value of 0 accepts every perk without reading the requirements.
			if(breedItem.Value == 0)
				return true;
			// Otherwise, requirements with no Breed entry are accepted, and a Breed entry must
			// equal the selected breed's Value.
			foreach(int id in requirements.IDs)
			{
				if (id == Lookup.AttributeNum("Breed"))
				{
					if(requirements.GetByID(id).Value == breedItem.Value)
					{
						supports = true;
						break;
					}
					else
						supports = false;
				}
			}
			return supports;
		}
		#endregion
		#endregion
		#region PerkOption Changed()
		private void PerksPage_CheckedChanged(object sender, EventArgs e)
		{
			CustomCheckbox checkbox = (CustomCheckbox)sender;
			// The sender's position among PerkOptions gives the QL index that is passed on.
			for(int i=0; i < GetDisplay().PerkOptions.Length; i++)
			{
				CustomCheckbox box = GetDisplay().PerkOptions[i];
				if(checkbox == box)
				{
					
					SetPerkOption(i, checkbox.Checked);
					break;
				}
			}			
		}
		#region SetPerkOption(int iOption, bool enabled)
		private void SetPerkOption(int iOption, bool enabled)
		{
			// Unticking a perk that was never taken changes nothing.
			if(!perkPoints.Perks.ContainsKey(dataItem.Name) && !enabled)
				return;
			if(!perkPoints.Perks.ContainsKey(dataItem.Name))
				perkPoints.Perks.Add(dataItem.Name, new ItemQLs());
			ItemQLs itemQLs = (ItemQLs)perkPoints.Perks[dataItem.Name];
			itemQLs.Clear();
			// Ticking index i keeps QLs 0..i, and unticking index i keeps QLs 0..i−1; with four
			// taken, unticking index 2 leaves 2. Unticking index 0 leaves the entry with no QLs.
			iOption = enabled ? iOption : iOption-1;
			for(int j=0; j <= iOption; j++)
			{
				itemQLs.Add(dataItem.QLs[j]);
			}
			ShowPerkOptions();
			ShowPoints();
		}
		#endregion
		#endregion

		#region Info
		void Info (string text)
		{
			if(OnInfo != null)
				OnInfo(text);
		}
		private void PerksPage_GotFocus(object sender, EventArgs e)
		{
			// When an option gains focus, its tooltip text is sent out through OnInfo.
			Info(GetDisplay().tip.GetToolTip((Control)sender));
		}

		private void PerksPage_LostFocus(object sender, EventArgs e)
		{
			Info(string.Empty);
		}
		#endregion

		private void tabSetup_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Tab index 1 shows the second summary, so the combined buffs are refreshed when that
			// tab is opened.
			if(GetDisplay().tabSetup.SelectedIndex == 1)
			{
				GetDisplay().effectsSummary2.SkillItemCollection = skillEmulator.Skills;
				GetDisplay().effectsSummary2.Effects = Buffs;	
			}
		}
		private void Character_OnProfessionChanged(object sender, EventArgs e)
		{
			// The combos and the level follow the character only when the "filtercharsettings"
			// setting is "1".
			if(skillEmulator.ConfigSettings["filtercharsettings"].Value == "1" )
			{
				int profID = skillEmulator.Character.Profession;
				// If no entry matches the name exactly, FindStringExact gives -1, which clears the
				// selection.
				GetDisplay().cbProfession.SelectedIndex = GetDisplay().cbProfession.FindStringExact(skillEmulator.Professions[profID].Name, 0);
			}
		}
		private void Character_OnBreedChanged(object sender, EventArgs e)
		{
			if(skillEmulator.ConfigSettings["filtercharsettings"].Value == "1" )
			{
				int breedID = skillEmulator.Character.Race;
				GetDisplay().cbBreed.SelectedIndex = GetDisplay().cbBreed.FindStringExact(skillEmulator.Breeds[breedID].Name, 0);
			}
		}
		private void Character_OnLevelChanged(object sender, EventArgs e)
		{
			if(skillEmulator.ConfigSettings["filtercharsettings"].Value == "1" )
			{
				QL.Value = skillEmulator.Character.Level;
			}
		}

		private void cbBreed_SelectedIndexChanged(object sender, EventArgs e)
		{
			RefreshPerks();
		}

		private void AIQL_OnDataChanged(object sender, EventArgs e)
		{
			// SetLevel fires OnPointsChange, and so updates the points label, only when the AI
			// level actually changes the total.
			perkPoints.SetLevel(int.Parse( AIQL.Value.ToString()));
			ShowPerkOptions();
		}
    }
}
