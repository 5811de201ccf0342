/*
 * Provides the equipment page of the skill emulator, holding one slot control for each utility,
 * HUD, belt, implant and weapon slot in a lazily created view. Initialise needs SkillEmulator set
 * first. It points each slot control at the equipment or weapon lookup, fills the profession
 * filter and hooks the control events. Selecting that filter's first entry fires the profession
 * handler, which binds every slot to its index and fills the slot-name table that LoadData depends
 * on. Buffs sums the effects of the selected quality levels, and SaveData/LoadData round-trip the
 * setup as a "utilities" XML element with one "utility" child per slot.
 */
using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using AODB;
using System.Xml;
using System.Text;
using Tormeria.EmuTools.Data;
using Tormeria.EmuTools.Data.Generic;
using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Addin;
using AODB.Utilities;


namespace Tormeria.EmuTools.Equipment
{
	public class EquipmentPage : Tormeria.EmuTools.Interface.Addin.IAddinPage, Tormeria.EmuTools.Interface.Addin.ISaveData
	{
        public event InfoEventHandler OnInfo;
        private ISkillEmulator skillEmulator = null;
        internal static string WorkingDirectory;
        /// <summary>
        /// Position in this array matches position in the view's ArmorItems, which Clear,
        /// Initialise and the profession handler index by i. The two weapon names are what send a
        /// slot to the weapon lookup instead of the equipment lookup.
        /// </summary>
        private string[] slots = new string[] { "HUD1", "HUD2", "HUD3", "UTIL1", "UTIL2", "UTIL3", "RightWeapon", "BELT", "LeftWeapon", "NCU1", "NCU2", "NCU3", "NCU4", "NCU5", "NCU6" };
        /// <summary>
        /// Maps ArmorItem.Slot to its control, filled only by the profession handler; LoadData
        /// skips any saved slot whose name is not a key here.
        /// </summary>
        private Hashtable ArmorSlotItems = new Hashtable();
        private DataItemLookup lookup = null;
        private IDataItemLookup weaponLookup = null;
        private ArmorView view = null;
        private bool initialised = false;
        /// <summary>
        /// Written as the "version" attribute by SaveData; LoadData does not read it back.
        /// </summary>
        private int version = 1;
        /// <summary>
        /// The slot control that has focus, set by GotFocus and cleared by LostFocus; it feeds
        /// CurrentItemID.
        /// </summary>
        private ArmorItem CurrentItem = null;
		public EquipmentPage()
		{
			
		}

        /// <summary>
        /// Joins the focused item's JaydeAOID with its quality level, so ID "123" at QL 200 gives
        /// "123&amp;QL=200". Returns empty when no slot has focus, no item or QL is chosen, or the
        /// ID is empty.
        /// </summary>
        public string CurrentItemID
        {
            get
            {
                if (CurrentItem != null && CurrentItem.SelectedItem != null && CurrentItem.SelectedQL != null)
                {
                    if (CurrentItem.SelectedItem.JaydeAOID != string.Empty)
                        return CurrentItem.SelectedItem.JaydeAOID + "&QL=" + CurrentItem.SelectedQL.QL;
                    else
                        return string.Empty; 
                }
                else return string.Empty;
            }
        }

        public void Clear()
        {
            for(int i = 0;i < slots.Length;i++)
            {
                GetDisplay().ArmorItems[i].Clear();
            }
        }
 
        #region IAddinPage Members

        public string Title
        {
            get
            {
                return "Utilities";
            }
        }

        /// <summary>
        /// Builds a new Effects on every read, skipping slots with no selected QL, so the totals
        /// always reflect the current selections.
        /// </summary>
        public Tormeria.EmuTools.Interface.Data.IEffects Buffs
        {
            get
            {
                Effects effects = new Effects();
                foreach (ArmorItem item in GetDisplay().ArmorItems)
                {
                    if (item.SelectedQL != null)
                        Combine(effects, item.SelectedQL.Effects);
                }
                return effects;
            }
        }

        /// <summary>
        /// Adds source values into the target by effect ID. If the target holds ID 5 at 10 and the
        /// source has ID 5 at 3, the result is 13; IDs the target lacks are added with the source
        /// value.
        /// </summary>
        private void Combine(Effects effects, IEffects sourceEffects)
        {
            foreach (int i in sourceEffects.IDs)
            {
                if (effects.GetByID(i) != null)
                    ((Effect)effects.GetByID(i)).Value += sourceEffects.GetByID(i).Value;
                else
                    effects.Add(new Effect(i, sourceEffects.GetByID(i).Value));
            }
        }

        public void UnInitialise()
        {

        }

        public System.Windows.Forms.MainMenu SubMenu
        {
            get
            {
                return null;
            }
        }

        public ISkillEmulator SkillEmulator
        {
            set
            {
                skillEmulator = value;
                // The value must be non-null, because its Character is dereferenced here to follow
                // profession changes.
                value.Character.OnProfessionChanged += new System.EventHandler(Character_OnProfessionChanged);
            }
        }

        public void Initialise(string workingDirectory)
        {
            WorkingDirectory = workingDirectory;
            // Cast to DataItemLookup because the profession filter later sets AlternateIndexItems
            // on it, which the weapon lookup does not need.
            lookup = (DataItemLookup)skillEmulator.DataLoader["Equipment"];
            lookup.PreLoadFile();

            weaponLookup = skillEmulator.DataLoader["Weapons"];
            weaponLookup.PreLoadFile();

            // Weapon slots get the weapon lookup and all others the equipment lookup. Each
            // control's info, change and focus events are routed back to this page.
            for(int i = 0;i < slots.Length;i++)
            {
                if (slots[i] == "RightWeapon" || slots[i] == "LeftWeapon")
                {
                    GetDisplay().ArmorItems[i].ItemLookup = weaponLookup;
                }
                else
                {
                    GetDisplay().ArmorItems[i].ItemLookup = lookup;
                }
                GetDisplay().ArmorItems[i].OnInfo += new InfoEventHandler(ArmorPage_OnInfo);
                GetDisplay().ArmorItems[i].OnItemChange += new System.EventHandler(ArmorPage_OnItemChange);
                GetDisplay().ArmorItems[i].GotFocus += new System.EventHandler(ArmorPage_GotFocus);
                GetDisplay().ArmorItems[i].LostFocus += new System.EventHandler(ArmorPage_LostFocus);

            }

            // "All" with value -1 goes first, so index 0 means no profession filter, and SaveData
            // writes -1 for it.
            ListItem item = new ListItem("All", -1);
            GetDisplay().cbProfession.Items.Add(item);
            foreach (int id in skillEmulator.Professions.GetIDs())
            {
                item = new ListItem(skillEmulator.Professions[id].Name, skillEmulator.Professions[id].ID);
                GetDisplay().cbProfession.Items.Add(item);
            }

            // The handler is attached before SelectedIndex is set, so that first selection runs
            // it, giving each slot its ItemSlot and filling ArmorSlotItems.
            GetDisplay().cbProfession.SelectedIndexChanged += new System.EventHandler(cbProfession_SelectedIndexChanged);
            GetDisplay().cbProfession.SelectedIndex = 0;
            GetDisplay().btnPresets.Visible = false;

            GetDisplay().tabSetup.MouseLeave += new System.EventHandler(ArmorPage_MouseLeave);
            GetDisplay().tabSetup.MouseMove += new MouseEventHandler(ArmorPage_MouseMove);
            GetDisplay().tabArmor.SelectedIndexChanged += new EventHandler(tabArmor_SelectedIndexChanged);
            GetDisplay().btnSearch.Visible = false;
            
            GetDisplay().btnDetailed.Click += new EventHandler(btnDetailed_Click);

            GetDisplay().btnWeaponSearch.Click += new EventHandler(btnWeaponSearch_Click);

            // Set last; SaveData returns null while this is false.
            initialised = true;
        }

        public event EventHandler OnDataChanged;

        /// <summary>
        /// Creates the view on first use; Display, Initialise and every handler share this one
        /// instance.
        /// </summary>
        private ArmorView GetDisplay()
        {
            if (view == null)
            {
                view = new ArmorView();
            }
            return view;
        }

        public System.Windows.Forms.UserControl Display
        {
            get
            {
                return GetDisplay();
            }
        }

        public bool Initialised
        {
            get
            {
                return initialised;
            }
        }

        public string Name
        {
            get
            {
                return "Utilities";
            }
        }

        public void Activate()
        {
            
        }

        public void Leave()
        {
           
        }
        #endregion

        #region ISaveData Members

        /// <summary>
        /// Returns null before Initialise has run. The XML is written into a StringBuilder and then
        /// parsed into an XmlDocument for the caller.
        /// </summary>
        public System.Xml.XmlDocument SaveData()
        {
            if (!Initialised) return null;
            int profession = ((ListItem)GetDisplay().cbProfession.SelectedItem).Value;

            StringBuilder sb = new StringBuilder();
		    XmlTextWriter writer = new XmlTextWriter(new StringWriter(sb));
            writer.Formatting = Formatting.Indented;
		    writer.WriteStartDocument(true);
		    writer.WriteStartElement("utilities");
            writer.WriteAttributeString("version", version.ToString());
            writer.WriteAttributeString("profession", profession.ToString());
            
            foreach(ArmorItem item in GetDisplay().ArmorItems)
            {
                writer.WriteStartElement("utility");
                writer.WriteAttributeString("slot", item.Slot);

                // Empty slots still get an element, with empty name and ql, so a load can clear
                // them.
                if (item.SelectedItem != null)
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
            doc.LoadXml(sb.ToString());
            return doc;
        }

        /// <summary>
        /// A missing attribute makes Attributes[...] return null and InnerText throw. A non-numeric
        /// ql makes int.Parse throw.
        /// </summary>
        public void LoadData(XmlDocument doc)
        {
            string profession = doc.DocumentElement.Attributes["profession"].InnerText;

            // Matches the saved profession by the string form of each entry's value. Selecting the
            // match fires the profession handler, which rebinds all slots before the items below
            // are restored. With no match, the filter stays as it was.
            foreach (ListItem item in GetDisplay().cbProfession.Items)
            {
                if (item.Value.ToString() == profession)
                {
                    GetDisplay().cbProfession.SelectedItem = item;
                    break;
                }
            }
            
            string slot, name, ql;
            ArmorItem armorItem;

            foreach (XmlNode element in doc.DocumentElement.ChildNodes)
            {
                slot = element.Attributes["slot"].InnerText;
                name = element.Attributes["name"].InnerText;
                ql = element.Attributes["ql"].InnerText;
                // Slot names not present in ArmorSlotItems are ignored.
                if (ArmorSlotItems.ContainsKey(slot))
                {
                    armorItem = (ArmorItem)ArmorSlotItems[slot];
                    // An empty name is how SaveData marks an unused slot, so it clears the
                    // control.
                    if (name == string.Empty)
                    {
                        armorItem.Clear();
                    }
                    else
                    {
                        if (slot == "LeftWeapon" || slot == "RightWeapon")
                        {
                            // Because lookup for weapon pages is done by a specific DataItemLookup
                            armorItem.Lookup(name);
                        }
                        else
                        {
                            armorItem.Find(name);
                        }
                        armorItem.SetQL(int.Parse(ql));
                    }
                }
            }

        }

        public string FileExtension
        {
            get
            {
                return "util";
            }
        }
        #endregion

        public static AODB.Utilities.Lookup Lookup = new AODB.Utilities.Lookup();

        #region Event Handlers

        private void ArmorPage_OnInfo(string text)
        {
            if (OnInfo != null)
                OnInfo(text);
        }

        /// <summary>
        /// Re-raises any slot control's change as one page-level change, with this page as sender.
        /// </summary>
        private void ArmorPage_OnItemChange(object sender, EventArgs e)
        {
            if (OnDataChanged != null)
                OnDataChanged(this, new System.EventArgs());
        }
        #endregion

        /// <summary>
        /// Runs on every filter change. Each slot's chosen item and QL are recorded before it is
        /// rebound to the filtered index, then found again by name, so selections survive a filter
        /// change.
        /// </summary>
        private void cbProfession_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // SelectedIndex is -1 when a profession lookup fails to find its entry; nothing is
            // rebound then.
            if (GetDisplay().cbProfession.SelectedIndex < 0) return;
            ListItem item = (ListItem)GetDisplay().cbProfession.SelectedItem;
            // The equipment lookup's alternate index is filtered by the entry's name, for example
            // "All".
            lookup.AlternateIndexItems.Profesion = item.Name;
            for (int i = 0; i < slots.Length; i++)
            {
                ArmorItem armorItem = GetDisplay().ArmorItems[i];

                IDataItem selectedItem = null;
                IItemQL selectedQL = null;
                if (armorItem.SelectedItem != null && armorItem.SelectedQL != null)
                {
                    selectedItem = armorItem.SelectedItem;
                    selectedQL = armorItem.SelectedQL;
                }

                if (slots[i] == "RightWeapon" || slots[i] == "LeftWeapon")
                {
                    // Weapon slots get a fixed IndexItemSlot once, unaffected by the profession
                    // filter.
                    if (armorItem.ItemSlot == null) armorItem.ItemSlot = new IndexItemSlot(slots[i]);
                }
                else
                {
                    // Other slots take their slot list from the profession-filtered alternate
                    // index each time.
                    armorItem.ItemSlot = lookup.AlternateIndexItems.Slots[slots[i]];
                }
                // Fills the name table on the first run; later runs find the keys already present.
                if (!ArmorSlotItems.ContainsKey(armorItem.Slot))
                {
                    ArmorSlotItems.Add(armorItem.Slot, armorItem);
                }
                if (selectedItem != null && selectedQL != null)
                {
                    armorItem.Find(selectedItem.Name);
                    armorItem.SetQL(selectedQL.QL);
                }
            }
        }

        private void ArmorPage_MouseLeave(object sender, System.EventArgs e)
        {
        }

        private void ArmorPage_MouseMove(object sender, MouseEventArgs e)
        {
           
        }

        /// <summary>
        /// The effects summary on tab 1 is refreshed only when that tab is selected, from a fresh
        /// Buffs total.
        /// </summary>
        private void tabArmor_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (GetDisplay().tabArmor.SelectedIndex == 1)
            {
                GetDisplay().effectsSummary1.SkillItemCollection = skillEmulator.Skills;
                GetDisplay().effectsSummary1.Effects = this.Buffs;
            }
        }

        /// <summary>
        /// Modal search over the equipment lookup; an applied result comes back through
        /// form_ApplyItem.
        /// </summary>
        private void DetailedSearch()
        {
            DetailedSearchForm form = new DetailedSearchForm();
            form.SkillEmulator = this.skillEmulator;
            form.Slots = slots;
            form.DataItemLookup = lookup;
            form.ApplyItem += new ApplyItemHandler(form_ApplyItem);
            form.ShowDialog();
            form.Dispose();
        }

        private void WeaponSearch()
        {
            WeaponSearchForm form = new WeaponSearchForm();
            form.SkillEmulator = this.skillEmulator;
            form.Slots = slots;
            form.DataItemLookup = weaponLookup;
            form.ApplyItem += new ApplyItemHandler(formWeapon_ApplyItem);
            form.ShowDialog();
            form.Dispose();
        }

        /// <summary>
        /// Finds the slot control by name, selects the item by name, then sets the requested QL.
        /// </summary>
        private void form_ApplyItem(IDataItem dataItem, int QL, string slot)
        {
            foreach (ArmorItem item in GetDisplay().ArmorItems)
            {
                if (item.Slot == slot)
                {
                    item.SuspendLayout();
                    item.Find(dataItem.Name);
                    item.SetQL(QL);
                    item.ResumeLayout();
                }
            }
        }

        private void btnDetailed_Click(object sender, EventArgs e)
        {
            DetailedSearch();
        }

        /// <summary>
        /// Same as form_ApplyItem but uses Lookup, the weapon path also used by LoadData.
        /// </summary>
        private void formWeapon_ApplyItem(IDataItem dataItem, int QL, string slot)
        {
            foreach (ArmorItem item in GetDisplay().ArmorItems)
            {
                if (item.Slot == slot)
                {
                    item.SuspendLayout();
                    item.Lookup(dataItem.Name);
                    item.SetQL(QL);
                    item.ResumeLayout();
                }
            }
        }

        private void btnWeaponSearch_Click(object sender, EventArgs e)
        {
            WeaponSearch();
        }

        private void Character_OnProfessionChanged(object sender, EventArgs e)
        {
            // Follows the character's profession only when the "filtercharsettings" setting is
            // "1".
            if (skillEmulator.ConfigSettings["filtercharsettings"].Value == "1")
            {
                int profession = skillEmulator.Character.Profession;
                // FindStringExact returns -1 when no entry has that name, and the profession
                // handler then returns without changes.
                GetDisplay().cbProfession.SelectedIndex = GetDisplay().cbProfession.FindStringExact(skillEmulator.Professions[profession].Name, 0);
            }
        }

        /// <summary>
        /// Only ArmorItem controls have this handler attached, which the cast relies on.
        /// </summary>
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
