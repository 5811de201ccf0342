/*
 * Runs the perks add-in page: the user picks a profession and a level, chooses a perk from the
 * list and ticks how many of its levels to take, while the page tracks points spent and summed
 * effects. Initialise must follow the SkillEmulator setter, since it reads professions and perk
 * data from it; it wires the level selector, the points calculator and the profession box, whose
 * selection rebuilds the perk list. Taken levels live in perkPoints.Perks, keyed by perk name, and
 * the shared dataItem field names the perk SetPerkOption acts on. SaveData and LoadData carry that
 * state to and from XML.
 */
using System;
using System.Collections;
using AODB.Utilities;
using System.Windows.Forms;
using System.Xml;
using System.IO;
using System.Text;
using Tormeria.EmuTools.Data;
using Tormeria.EmuTools.Data.Generic;
using Tormeria.EmuTools.Interface;
using Tormeria.EmuTools.Interface.Addin;
using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Index;

namespace Tormeria.EmuTools.Perks
{
    public class PerksPage : IAddinPage, ISaveData
	{		
        #region Variables

        private ISkillEmulator skillEmulator = null;
        private bool initialised = false;
        private IDataItemLookup dataItems = null;
        private PerksView view = null;
        /// <summary>
        /// Written as the version attribute of saved files.
        /// </summary>
        private int version = 1;
        private QLManipulator QL;
        private PerkPointsCalculator perkPoints;
        /// <summary>
        /// Data source of lstPerks; each ListItemString keeps the plain perk name as Value, while
        /// SetItemSelectedView rewrites its Name.
        /// </summary>
        private ArrayList list = new ArrayList();
        /// <summary>
        /// Shared by all instances; turns attribute names into numbers and numbers into display
        /// names and values.
        /// </summary>
        internal static Lookup Lookup = new Lookup();
        /// <summary>
        /// Requirement IDs that ShowPerkOptions tests: professionReq is looked up by name, and
        /// levelReq is a fixed ID compared as it stands.
        /// </summary>
        private int professionReq;
        private int levelReq;
        /// <summary>
        /// The perk being shown or edited; ShowPerkOptions and LoadData set it and SetPerkOption
        /// reads it, so it must be set before SetPerkOption runs.
        /// </summary>
        private IDataItem dataItem = null;

        public event InfoEventHandler OnInfo = null;
        #endregion

        #region IAddinPage Members
        public PerksPage()
        {
            professionReq = Lookup.AttributeNum("Profession");
            levelReq = 54;
        }

        public string CurrentItemID
        {
            get
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Needs Initialise first, since it uses perkPoints and QL. ShowPerkOptions and ShowPoints
        /// run explicitly so the emptied state shows even when the profession selection does not
        /// change.
        /// </summary>
        public void Clear()
        {
            perkPoints.Perks.Clear();
            foreach (ListItem listItem in GetDisplay().cbProfession.Items)
            {
                if (listItem.Value == skillEmulator.Character.Profession)
                {
                    GetDisplay().cbProfession.SelectedItem = listItem;
                    break;
                }
            }
            QL.Value = skillEmulator.Character.Level;
            ShowPerkOptions();
            ShowPoints();
        }
        public string Title
        {
            get
            {
                return "Perks";
            }
        }

        /// <summary>
        /// Builds a fresh Effects from each taken level of each perk, summing values that share an
        /// attribute ID.
        /// </summary>
        public IEffects Buffs
        {
            get
            {
                Effects effects = new Effects();
                foreach (IItemQLs qls in perkPoints.Perks.Values)
                {
                    for (int i = 0; i < qls.Count(); i++)
                        Combine(effects, qls[i].Effects);
                }
                return effects;
            }
        }

        /// <summary>
        /// Adds each source value onto the entry with the same ID, or adds a new entry: ID 10
        /// holding 5 plus a source value of 3 becomes 8.
        /// </summary>
        private void Combine(Effects effects, IEffects sourceEffects)
        {
            foreach (int id in sourceEffects.IDs)
            {
                if (effects.GetByID(id) != null)
                    ((Effect)effects.GetByID(id)).Value += sourceEffects.GetByID(id).Value;
                else
                    effects.Add(new Effect(id, sourceEffects.GetByID(id).Value));
            }
        }


        public void UnInitialise()
        {
        }

        public MainMenu SubMenu
        {
            get
            {
                return null;
            }
        }

        /// <summary>
        /// Each set adds another subscription to the character events; it must come before
        /// Initialise, which reads Professions and DataLoader from the emulator.
        /// </summary>
        public ISkillEmulator SkillEmulator
        {
            set
            {
                skillEmulator = value;
                skillEmulator.Character.OnProfessionChanged += new EventHandler(Character_OnProfessionChanged);
                skillEmulator.Character.OnLevelChanged += new EventHandler(Character_OnLevelChanged);
            }
        }

        public void Initialise(string workingDirectory)
        {
            QL = new QLManipulator();
            QL.min = 1;
            QL.max = 220;
            QL.Value = 10;
            QL.Name = "Lvl:";
            QL.StepIncrement = 1;
            GetDisplay().selLevel.SetData(QL);
            // Subscribed after the starting value is set, so that assignment does not reach
            // QL_OnDataChanged, whose ShowPerkOptions needs a selected perk that exists only once
            // the list below is filled.
            QL.OnDataChanged += new EventHandler(QL_OnDataChanged);

            perkPoints = new PerkPointsCalculator();
            // Attached before SetLevel so the starting level 10, worth one point, already shows in
            // the points label.
            perkPoints.OnPointsChange += new EventHandler(perkPoints_OnPointsChange);
            perkPoints.SetLevel(int.Parse(QL.Value.ToString()));

            // Index 0 is the catch-all entry with value -1; the profession handler lists only
            // generic perks for it.
            ListItem item = new ListItem("General", -1);
            GetDisplay().cbProfession.Items.Add(item);
            foreach (int id in skillEmulator.Professions.GetIDs())
            {
                item = new ListItem(skillEmulator.Professions[id].Name, skillEmulator.Professions[id].ID);
                GetDisplay().cbProfession.Items.Add(item);
            }
            dataItems = skillEmulator.DataLoader["Perks"];
            dataItems.PreLoadFile();

            // Attached before selecting index 0 so this selection builds the first perk list and
            // shows its options.
            GetDisplay().cbProfession.SelectedIndexChanged += new EventHandler(cbProfession_SelectedIndexChanged);
            GetDisplay().cbProfession.SelectedIndex = 0;
            GetDisplay().tabSetup.SelectedIndexChanged += new EventHandler(tabSetup_SelectedIndexChanged);
            initialised = true;
        }

        /// <summary>
        /// Occurs when some data has changed
        /// </summary>
        public event EventHandler OnDataChanged = null;

        /// <summary>
        /// Creates the view on first use, so every caller shares one instance, even before
        /// Initialise.
        /// </summary>
        private PerksView GetDisplay()
        {
            if (view == null)
            {
                view = new PerksView();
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
            get { return "Perks"; }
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
        /// Returns null before Initialise. Writes a perks root with version, profession value and
        /// level, then one perk element per Perks entry whose ql is the index of the highest level
        /// held: three levels give 2, an entry with none gives -1.
        /// </summary>
        public XmlDocument SaveData()
        {
            if (!Initialised)
                return null;

            int profession = ((ListItem)GetDisplay().cbProfession.SelectedItem).Value;
            int level = int.Parse(QL.Value.ToString());

            StringBuilder sw = new StringBuilder();
            // Written to a string first and then parsed, so the caller receives a loaded
            // XmlDocument.
            XmlTextWriter xtw = new XmlTextWriter(new StringWriter(sw));
            xtw.Formatting = System.Xml.Formatting.Indented;

            xtw.WriteStartDocument(true);

            xtw.WriteStartElement("perks");
            xtw.WriteAttributeString("version", version.ToString());
            xtw.WriteAttributeString("profession", profession.ToString());
            xtw.WriteAttributeString("level", level.ToString());

            IItemQLs qls;
            foreach (DictionaryEntry entry in perkPoints.Perks)
            {
                xtw.WriteStartElement("perk");
                xtw.WriteAttributeString("name", entry.Key.ToString());
                qls = (IItemQLs)entry.Value;
                xtw.WriteAttributeString("ql", (qls.Count() - 1).ToString());
                xtw.WriteEndElement();
            }
            xtw.WriteEndElement();
            xtw.WriteEndDocument();

            XmlDocument doc = new XmlDocument();
            doc.LoadXml(sw.ToString());

            return doc;
        }

        public void LoadData(XmlDocument doc)
        {
            perkPoints.Perks.Clear();
            ShowPerkOptions();
            ShowPoints();
            string profession = doc.DocumentElement.Attributes["profession"].InnerText;
            string level = doc.DocumentElement.Attributes["level"].InnerText;
            // Matches by the profession value as text; with no match the selection stays. A
            // changed selection rebuilds the list and drops unlisted perks, which is why this runs
            // before any perk is added.
            foreach (ListItem item in GetDisplay().cbProfession.Items)
            {
                if (item.Value.ToString() == profession)
                {
                    GetDisplay().cbProfession.SelectedItem = item;
                    break;
                }
            }
            QL.Value = int.Parse(level);

            string name, ql;
            foreach (XmlNode node in doc.DocumentElement.ChildNodes)
            {
                name = node.Attributes["name"].InnerText;
                ql = node.Attributes["ql"].InnerText;
                // dataItem must hold the loaded perk because SetPerkOption reads it; ql 2 re-takes
                // the first three levels, and -1 leaves the entry with none.
                dataItem = dataItems.FindItem(name);
                SetPerkOption(int.Parse(ql), true);
            }
        }

        public string FileExtension
        {
            get { return "perk"; }
        }

        #endregion

        #region Event handlers
        /// <summary>
        /// SetLevel calls ShowPoints through OnPointsChange only when the total changes;
        /// ShowPerkOptions always re-judges which levels the new level enables.
        /// </summary>
        private void QL_OnDataChanged(object sender, EventArgs e)
        {
            perkPoints.SetLevel(int.Parse(QL.Value.ToString()));
            ShowPerkOptions();
        }

        private void perkPoints_OnPointsChange(object sender, EventArgs e)
        {
            ShowPoints();
        }
        #endregion

        #region GUI
        /// <summary>
        /// The label reads used over total, e.g. "Perk Points 3/15" for three taken levels at level
        /// 150. It also refreshes the summary tab with Buffs and raises OnDataChanged.
        /// </summary>
        private void ShowPoints()
        {
            GetDisplay().lblPoints.Text = "Perk Points " + perkPoints.PointsUsed + "/" + perkPoints.Points;
            // Show effects
            GetDisplay().effectsSummary2.SkillItemCollection = skillEmulator.Skills;
            GetDisplay().effectsSummary2.Effects = Buffs;

            if (OnDataChanged != null)
                OnDataChanged(this, new EventArgs());
        }

        private void cbProfession_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Perks         
            GetDisplay().lstPerks.SelectedIndexChanged -=
                new EventHandler(lstPerks_SelectedIndexChanged);
            // The list handler is detached above so clearing and rebinding do not run
            // ShowPerkOptions on an empty selection.
            list.Clear();
            GetDisplay().lstPerks.DataSource = null;
            GetDisplay().lstPerks.Items.Clear();
            
            #region Print perks
            Hashtable hash = new Hashtable();

            // For a real profession the first pass adds its profession-bound perks by plain name;
            // the second pass, shared with the catch-all entry, adds generic perks prefixed "(Gen)
            // ". IsGeneric splits the two passes, so no name enters hash twice.
            if (GetDisplay().cbProfession.SelectedIndex > 0)
            {
                ListItem profession = (ListItem)GetDisplay().cbProfession.SelectedItem;
                ((DataItemLookup)dataItems).AlternateIndexItems.Profesion = profession.Name;
                ((DataItemLookup)dataItems).AlternateIndexItems.Load("generic");
                IIndexItemSlot slot = ((DataItemLookup)dataItems).AlternateIndexItems.Slots["generic"];
                IIndexItemGroup group = slot[0];
                for (int i = 0; i < group.Count; i++)
                {
                    IDataItem dataItem = dataItems.FindItem(group[i].Name);
                    if (!IsGeneric(dataItem.QLs[0].Requirements))
                    {
                        ListItemString li = new ListItemString(group[i].Name, group[i].Name);
                        list.Add(li);
                        hash.Add(li.Value, null);
                    }
                }
            }
            else
                ((DataItemLookup)dataItems).AlternateIndexItems.Profesion = "All";

            ((DataItemLookup)dataItems).AlternateIndexItems.Load("generic");
            IIndexItemSlot slot2 = ((DataItemLookup)dataItems).AlternateIndexItems.Slots["generic"];
            IIndexItemGroup group2 = slot2[0];
            for (int i = 0; i < group2.Count; i++)
            {
                IDataItem dataItem = dataItems.FindItem(group2[i].Name);
                if (IsGeneric(dataItem.QLs[0].Requirements))
                {
                    ListItemString li = new ListItemString("(Gen) " + group2[i].Name, group2[i].Name);
                    list.Add(li);
                    hash.Add(li.Value, null);
                }
            }
            GetDisplay().lstPerks.DataSource = list;
            #endregion
            // Keys are copied to an array first because removing from a Hashtable while
            // enumerating its Keys throws.
            string[] keys = new string[perkPoints.Perks.Keys.Count];
            perkPoints.Perks.Keys.CopyTo(keys, 0);
            foreach (string key in keys)
            {
                if (!hash.ContainsKey(key))
                    perkPoints.Perks.Remove(key);
            }

            // Reset to no selection, then to the first entry, while the handler is still detached;
            // ShowPerkOptions then runs once directly.
            GetDisplay().lstPerks.SelectedIndex = -1;
            GetDisplay().lstPerks.SelectedIndex = 0;
            GetDisplay().lstPerks.SelectedIndexChanged += new EventHandler(lstPerks_SelectedIndexChanged);
            ShowPerkOptions();
            ShowPoints();
        }

        /// <summary>
        /// A set counts as generic when no requirement carries the Profession attribute ID; an
        /// empty set counts as generic too.
        /// </summary>
        private bool IsGeneric(IRequirements reqs)
        {
            for (int i = 0; i < reqs.Count(); i++)
            {
                IRequirement req = reqs[i];
                if (req.ID == Lookup.AttributeNum("Profession"))
                    return false;
            }
            return true;
        }

        private void lstPerks_SelectedIndexChanged(object sender, EventArgs e)
        {
            ShowPerkOptions();
        }

        /// <summary>
        /// Needs a selected perk in lstPerks. It points dataItem at that perk, lays out one box per
        /// level and sums the effects of the ticked levels into the setup tab's summary.
        /// </summary>
        private void ShowPerkOptions()
        {
            ListItemString item = (ListItemString)GetDisplay().lstPerks.SelectedItem;

            dataItem = dataItems.FindItem(item.Value);
            // Boxes past the perk's level count, up to the ten PerksView provides, are hidden and
            // unhooked.
            for (int i = dataItem.QLs.Count(); i < 10; i++)
            {
                GetDisplay().PerkOptions[i].Visible = false;
                GetDisplay().PerkOptions[i].OnCheckChanged -=
                    new EventHandler(PerksPage_CheckedChanged);
            }

            Effects effects = new Effects();
            for (int i = 0; i < dataItem.QLs.Count(); i++)
            {
                // The change handler stays detached while Checked is set below, so refreshing the
                // boxes does not call SetPerkOption back; detaching before attaching also keeps
                // one subscription.
                GetDisplay().PerkOptions[i].OnCheckChanged -=
                    new EventHandler(PerksPage_CheckedChanged);
                bool levelSup = false, profSup = false, hasProf = false;
                // Once a profession requirement matches, later ones are skipped, so matching any
                // one makes the level visible; likewise the first met level requirement sticks.
                for (int j = 0; j < dataItem.QLs[i].Requirements.Count(); j++)
                {
                    IRequirement requirement = dataItem.QLs[i].Requirements[j];
                    if (requirement.ID == professionReq && !profSup)
                    {
                        profSup = SupportsProfession(requirement);
                        hasProf = true;
                    }
                    else if (requirement.ID == levelReq && !levelSup)
                        levelSup = SupportsLevel(requirement);
                }
                // Visible when the level names the selected profession or names none; enabled only
                // when a level requirement is met, so a level without one stays disabled.
                GetDisplay().PerkOptions[i].Visible = (profSup || !hasProf);
                GetDisplay().PerkOptions[i].Enabled = levelSup;
                GetDisplay().PerkOptions[i].Text = dataItem.Name +" "+ (i + 1);
                GetDisplay().PerkOptions[i].Checked = IsChecked(dataItem, i);
                // The same text goes on the box and both its inner controls; PerksPage_GotFocus
                // later reads the view's copy.
                GetDisplay().tip.SetToolTip(GetDisplay().PerkOptions[i], GetTipText(dataItem.QLs[i]));
                GetDisplay().PerkOptions[i].tip.SetToolTip(GetDisplay().PerkOptions[i].lblText, GetTipText(dataItem.QLs[i]));
                GetDisplay().PerkOptions[i].tip.SetToolTip(GetDisplay().PerkOptions[i].checkBox1, GetTipText(dataItem.QLs[i]));
                GetDisplay().PerkOptions[i].OnCheckChanged +=
                    new EventHandler(PerksPage_CheckedChanged);
                
                GetDisplay().PerkOptions[i].GotFocus -= new EventHandler(PerksPage_GotFocus);
                GetDisplay().PerkOptions[i].LostFocus -= new EventHandler(PerksPage_LostFocus);
                GetDisplay().PerkOptions[i].GotFocus += new EventHandler(PerksPage_GotFocus);
                GetDisplay().PerkOptions[i].LostFocus += new EventHandler(PerksPage_LostFocus);

                if (IsChecked(dataItem, i))
                    Combine(effects, dataItem.QLs[i].Effects);
            }

            // Relabels the list with the new level counts.
            SetItemSelectedView();

            // Show effects
            GetDisplay().effectsSummary1.SkillItemCollection = skillEmulator.Skills;
            GetDisplay().effectsSummary1.Effects = effects;
        }

        /// <summary>
        /// Builds an "Effects:" block with one line per effect, a blank line, then a
        /// "Requirements:" block. A requirement with ID 0 or less still adds an empty line. Child
        /// operators other than "And" prefix the line, codes 2, 3, 0 and 22 become &gt;=, &lt;= and
        /// ==, and any other code is parsed as a number and shown as an attribute name.
        /// </summary>
        private string GetTipText(IItemQL ql)
        {
            StringBuilder ret = new StringBuilder();
            for (int i = 0; i < ql.Effects.Count(); i++)
            {
                IEffect effect = ql.Effects[i];
                if (ret.Length == 0)
                    ret.Append("Effects:");
                ret.Append(Environment.NewLine);
                ret.Append(Lookup.AttributeName(effect.ID) +" "+ Lookup.AttributeValue(effect.ID, effect.Value));
            }
            if (ret.Length > 0)
                ret.Append(Environment.NewLine);

            ret.Append(Environment.NewLine);
            for (int i = 0; i < ql.Requirements.Count(); i++)
            {
                IRequirement req = ql.Requirements[i];
                if (i == 0)
                    ret.Append("Requirements:");
                ret.Append(Environment.NewLine);
                if (req.ID > 0)
                {
                    string childOp = req.ChildOperator == "And" ? string.Empty : req.ChildOperator;
                    ret.Append(childOp);
                    ret.Append(childOp.Length > 0 ? " " : "");
                    ret.Append(Lookup.AttributeName(req.ID));

                    switch (req.Operator)
                    {
                        case "2": // gt
                            ret.Append(" >= ");
                            break;
                        case "3": // st
                            ret.Append(" <= ");
                            break;
                        case "0": // eq
                        case "22": // and
                            ret.Append(" == ");
                            break;
                        default:
                            ret.Append(Lookup.AttributeName(int.Parse(req.Operator)));
                            break;
                    }
                    ret.Append(Lookup.AttributeValue(req.ID, req.Value));
                }
            }

            return ret.ToString();
        }

        /// <summary>
        /// Levels are held as a prefix, so index qlIndex is ticked when more than qlIndex levels
        /// are held: with three held, indices 0 to 2 are ticked.
        /// </summary>
        private bool IsChecked(IDataItem dataItem, int qlIndex)
        {
            if (perkPoints.Perks.ContainsKey(dataItem.Name))
            {
                IItemQLs value = (IItemQLs)perkPoints.Perks[dataItem.Name];
                if (value.Count() > qlIndex)
                    return true;
            }
            return false;
        }

        private void SetItemSelectedView()
        {
            // Only way I could find to refresh the listbox...
            GetDisplay().lstPerks.SelectedIndexChanged -= new EventHandler(lstPerks_SelectedIndexChanged);
            // The selection is saved and restored around the refresh; with the handler detached,
            // restoring it does not rerun ShowPerkOptions, which calls this method.
            int selIndex = GetDisplay().lstPerks.SelectedIndex;
            ItemQLs qls;
            String prefix;

            foreach (ListItemString item in list)
            {
                // A perk no longer taken is not in Perks, and gets its plain name back.
                qls = (ItemQLs)perkPoints.Perks[item.Value];
                prefix = string.Empty;
                // The "(Gen" marker is carried over so generic perks keep it after renaming, e.g.
                // "(Gen) Name (2)".
                if (item.Name.StartsWith("(Gen"))
                    prefix = "(Gen) ";
                if (qls != null && qls.Count() > 0)
                {
                    item.Name = item.Value + " (" + qls.Count() + ")";
                }
                else
                    item.Name = item.Value;
                item.Name = prefix + item.Name;
            }

            // Refreshing the list's CurrencyManager makes the bound ListBox re-read the changed
            // Name values.
            CurrencyManager currencyManager = (CurrencyManager)GetDisplay().lstPerks.BindingContext[list];
            if (currencyManager != null)
                currencyManager.Refresh();
            GetDisplay().lstPerks.SelectedIndex = selIndex;
            GetDisplay().lstPerks.SelectedIndexChanged += new EventHandler(lstPerks_SelectedIndexChanged);
            // End refresh
        }

        /// <summary>
        /// The catch-all entry has value -1, so it matches only a requirement whose value is -1.
        /// </summary>
        private bool SupportsProfession(IRequirement requirement)
        {
            ListItem prof = (ListItem)GetDisplay().cbProfession.SelectedItem;
            return prof.Value == requirement.Value;
        }

        /// <summary>
        /// Compares the selector's level with the requirement value; equal counts as met.
        /// </summary>
        private bool SupportsLevel(IRequirement requirement)
        {
            return int.Parse(QL.Value.ToString()) >= requirement.Value;
        }

        /// <summary>
        /// Maps the sender back to its slot index, which is the level index ShowPerkOptions gave
        /// it.
        /// </summary>
        private void PerksPage_CheckedChanged(object sender, EventArgs e)
        {
            CustomCheckbox checkbox = (CustomCheckbox)sender;
            for (int i = 0; i < GetDisplay().PerkOptions.Length; i++)
            {
                CustomCheckbox comp = GetDisplay().PerkOptions[i];
                if (checkbox == comp)
                {
                    SetPerkOption(i, checkbox.Checked);
                    return;
                }
            }
        }

        /// <summary>
        /// Acts on the perk in dataItem. Ticking slot i keeps levels 0 to i; unticking it keeps 0
        /// to i-1, so unticking the second box of four held leaves only the first. Unticking a perk
        /// never taken does nothing, and unticking its first box leaves an entry with no levels,
        /// which costs no points.
        /// </summary>
        private void SetPerkOption(int iOption, bool enabled)
        {
            if (!perkPoints.Perks.ContainsKey(dataItem.Name) && !enabled)
                return;

            if (!perkPoints.Perks.ContainsKey(dataItem.Name))
                perkPoints.Perks.Add(dataItem.Name, new ItemQLs());

            ItemQLs qls = (ItemQLs)perkPoints.Perks[dataItem.Name];
            // Rebuilt from scratch each time, so the held levels stay a contiguous prefix.
            qls.Clear();
            iOption = enabled ? iOption : iOption - 1;
            for (int i = 0; i <= iOption; ++i)
                qls.Add(dataItem.QLs[i]);
            ShowPerkOptions();
            ShowPoints();
        }
        #endregion


        private void Info(string text)
        {
            if (OnInfo != null)
                OnInfo(text);
        }

        /// <summary>
        /// Sends the focused box's tooltip text to OnInfo listeners; losing focus clears it.
        /// </summary>
        private void PerksPage_GotFocus(object sender, EventArgs e)
        {
            Info(GetDisplay().tip.GetToolTip((Control)sender));
        }

        private void PerksPage_LostFocus(object sender, EventArgs e)
        {
            Info(string.Empty);
        }

        /// <summary>
        /// Index 1 is the Summary tab; Buffs is recomputed each time it is opened.
        /// </summary>
        private void tabSetup_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (GetDisplay().tabSetup.SelectedIndex == 1)
            {
                GetDisplay().effectsSummary2.SkillItemCollection = skillEmulator.Skills;
                GetDisplay().effectsSummary2.Effects = Buffs;
            }
        }

        /// <summary>
        /// Follows the character only when the filtercharsettings setting is "1"; the entry is
        /// found by exact profession name, and a changed selection rebuilds the perk list.
        /// </summary>
        private void Character_OnProfessionChanged(object sender, EventArgs e)
        {
            if (skillEmulator.ConfigSettings["filtercharsettings"].Value == "1")
            {
                int profId = skillEmulator.Character.Profession;
                GetDisplay().cbProfession.SelectedIndex = GetDisplay().cbProfession.FindStringExact(skillEmulator.Professions[profId].Name, 0);
            }
        }

        private void Character_OnLevelChanged(object sender, EventArgs e)
        {
            if (skillEmulator.ConfigSettings["filtercharsettings"].Value == "1")
            {
                QL.Value = skillEmulator.Character.Level;
            }
        }
	}

}
