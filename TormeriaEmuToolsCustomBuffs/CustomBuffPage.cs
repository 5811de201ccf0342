/*
 * Keeps three SortedLists of buffs (individual skills, named custom buffs and AO nano buffs), lets
 * the user change each one through a dialog button, and draws them into the view's panel through a
 * ControlRenderer. Initialise must run after the SkillEmulator property is set and before saving
 * or loading, because it reads the emulator's config and data and creates the named buff manager
 * and nano data that LoadData needs. After every change (a dialog closed, Clear, LoadData, named
 * buff management), Render builds a new ControlRenderer whose info, data-changed and focus events
 * are forwarded out of the page. Buffs merges the effects of all three lists by ID, and SaveData
 * and LoadData turn the lists into XML and back.
 */
namespace Tormeria.EmuTools.CustomBuffs
{

    #region using Directives
    using System;
    using System.IO;
    using System.Text;
    using System.Xml;
    using System.Collections;
    using System.Windows.Forms;

    using Tormeria.EmuTools;
    using Tormeria.EmuTools.Interface.Addin;
    using Tormeria.EmuTools.Interface.Skills.Item;
    using Tormeria.EmuTools.Interface.Data;
    using Tormeria.EmuTools.Data.Nano;
    using Tormeria.EmuTools.CustomBuffs.NamedBuffs;
    #endregion
    public class CustomBuffPage : IAddinPage, ISaveData
    {
        private CustomBuffManager NamedBuffManager; //used to maange the loaded ".cbuff" (custombuff) objects

        /// <summary>
        /// Shared by every instance because it is static; it is assigned only through the
        /// SkillEmulator setter, and Initialise, LoadData and the ad hoc dialog all read skills,
        /// config settings or data loaders from it.
        /// </summary>
        internal static ISkillEmulator skillEmulator; // object reference to mainform emulator data (for other objects)
        /// <summary>
        /// Converts between attribute numbers and names in the ad hoc dialog: AttributeName labels
        /// the available skills and AttributeNum turns a used skill's key back into its number.
        /// </summary>
        internal static AODB.Utilities.Lookup Lookup = new AODB.Utilities.Lookup(); //skill and attribute name lookup
        /// <summary>
        /// Set by Initialise and used as the base that the configured custom buff and nano
        /// directories are combined with.
        /// </summary>
        internal static string WorkingDirectory = string.Empty;

        /// <summary>
        /// Taken from the emulator's "Nanos" data loader in Initialise; LoadData resolves saved
        /// AOIDs through FindItem on it, and the AO buff dialog receives it.
        /// </summary>
        private IDataItemLookup nanoData = null; //data from Data/Nanos
        private SortedList buffsItems = new SortedList();

        private CustomBuffView view = null;
        private bool initialised = false;
        /// <summary>
        /// Written as the version attribute of the root buffs element by SaveData.
        /// </summary>
        private int version = 1;

        #region Inherited Members

        #region UserControls
        #endregion

        #region Constructor
        public CustomBuffPage()
        {

        }
        #endregion

        #region Properties
        /// <summary>
        /// Holds "AOID=" plus the number when the last focused control belonged to an AOBuff, and
        /// is empty otherwise, as set in render_OnSelectedItem.
        /// </summary>
        public string CurrentItemID
        {
            get { return this.SelectedBuff; }
        }
        /// <summary>
        /// Clears the in/out controls
        /// </summary>
        public void Clear()
        {
            // All three lists are emptied before Render, so the panel is rebuilt with no controls
            // and the renderer still raises its data-changed event to listeners.
            this.IndividualSkills.Clear();
            this.CustomSkills.Clear();
            this.AOSkills.Clear();

            this.Render();
        }
        /// <summary>
        /// Title that appears on the select box on the main page list
        /// </summary>
        public string Title
        {
            get { return "Buffs"; }
        }
        /// <summary>
        /// Offers effects
        /// </summary>
        public IEffects Buffs
        {
            get 
            {
                // A new Effects object is built on every read, so the result reflects the lists at
                // that moment; effects with the same ID from different buffs are added together,
                // so their order does not change the totals.
                Effects effects = new Effects();
                #region AO skills
                //individual
                foreach (ICustomBuff buff in IndividualSkills.Values)
                {
                    Combine(effects, buff.Effects);
                }

                //custom
                foreach (ICustomBuff buff in CustomSkills.Values)
                {
                    Combine(effects, buff.Effects);
                }

                foreach (ICustomBuff buff in AOSkills.Values)
                {
                    Combine(effects, buff.Effects);
                }
                #endregion

                return effects;
            }
        }
        /// <summary>
        /// Used to combine two effects objects
        /// </summary>
        /// <param name="effects">instance of effects</param>
        /// <param name="sourceEffects">effects to add</param>
        private void Combine(Effects effects, IEffects sourceEffects)
        {
            foreach (int id in sourceEffects.IDs)
            {
                // Merges by ID: an ID already present has the source value added to it, otherwise
                // a new Effect with that ID and value is added; for example ID 17 at 10 in effects
                // plus ID 17 at 5 in sourceEffects leaves ID 17 at 15.
                if (effects.GetByID(id) != null)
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
            //not used
        }
        /// <summary>
        /// Is shown next to the menu
        /// </summary>
        public MainMenu SubMenu
        {
            get { return null; }
        }
        /// <summary>
        /// Write-only property that sets the reference to the mainforms skillemulator object
        /// </summary>
        public ISkillEmulator SkillEmulator
        {
            set { skillEmulator = value; }
        }
        /// <summary>
        /// Sets the page up
        /// </summary>
        /// <param name="workingDirectory">working directory of skilleditor</param>
        public void Initialise(string workingDirectory)
        {
            // The button and tab handlers are attached to the lazily created view, so the view
            // exists after this call even if Display was never read.
            WorkingDirectory = workingDirectory;

            GetDisplay().btnAdHoc.Click += new EventHandler(btnAdHoc_Click);
            GetDisplay().btnAOBuffs.Click += new EventHandler(btnAOBuffs_Click);
            GetDisplay().btnNamed.Click += new EventHandler(btnNamed_Click);
            GetDisplay().tabControl1.SelectedIndexChanged += new EventHandler(tabControl1_SelectedIndexChanged);

            //get the filename of the buff config
            string dir = Path.Combine(WorkingDirectory, skillEmulator.ConfigSettings["custombuffdirectory"].Value);
            //load all custom buff objects
            this.NamedBuffManager = new CustomBuffManager(dir);

            //support for nanolines to load item aos's
            this.nanoData = skillEmulator.DataLoader["Nanos"];
            // The nano data is prepared here so that LoadData's FindItem lookups and the AO buff
            // dialog can use it later.
            nanoData.IndexItems.LoadAll();
            //some last things to do
            initialised = true;
        }
        /// <summary>
        /// Event that triggers when fields change
        /// </summary>
        public event EventHandler OnDataChanged;
        /// <summary>
        /// Returns an instance of the form (nubbins) CustomBuffView (gui)
        /// </summary>
        /// <returns>instance of view</returns>
        private CustomBuffView GetDisplay()
        {
            // The view is created on first use and the same instance is returned afterwards, so
            // handlers, dialogs and the render panel all refer to one control.
            if (view == null) view = new CustomBuffView();
            return view;
        }
        /// <summary>
        /// Returns a usercontrol (or windows form) (CustomBuffView) controlling what is visible in the page
        /// </summary>
        public UserControl Display
        {
            get { return GetDisplay(); }
        }
        /// <summary>
        /// Has the page been initialised yet
        /// </summary>
        public bool Initialised
        {
            get { return initialised; }
        }
        /// <summary>
        /// The name of the page (not used)
        /// </summary>
        public string Name
        {
            get { return "Buffs"; }
        }
        /// <summary>
        /// Function to call when page becomes visible
        /// </summary>
        public void Activate()
        {
            //not used
        }
        /// <summary>
        /// Used to show info to the Statusbar
        /// </summary>
        public event InfoEventHandler OnInfo;
        /// <summary>
        /// Function to call when page becomes invisible
        /// </summary>
        public void Leave()
        {
            //not used
        }

        #endregion
        #endregion

        #region Skilleditor ISaveData 

        #region Properties
        public XmlDocument SaveData()
        {
            // Nothing is saved before Initialise; callers get null instead of a document.
            if (!this.Initialised) return null;

            #region Make xmldocument from input
            //create output string
            StringBuilder output = new StringBuilder();

            //start writing the xml doc
            XmlTextWriter writer = new XmlTextWriter(new StringWriter(output));
            // The document has the shape buffs with a version attribute, holding one type element
            // per non-empty list, each containing buff elements.
            writer.Formatting = Formatting.Indented;
            writer.WriteStartDocument(true);
            writer.WriteStartElement("buffs");
            writer.WriteAttributeString("version", this.version.ToString());

            #region AO Skills
            // A type element is written only for a non-empty list, so an empty list simply has no
            // entry and LoadData leaves that list empty.
            if (AOSkills.Count > 0)
            {
                //write aobuffs entry
                writer.WriteStartElement("type");
                writer.WriteAttributeString("name", "aobuffs");

                foreach (AOBuff item in AOSkills.Values)
                {
                    writer.WriteStartElement("buff");
                    // The AOID is stored as the name, and LoadData parses it back as an integer to
                    // find the nano again.
                    writer.WriteAttributeString("name", item.AOID.ToString());
                    // The selected flag is derived from whether the buff currently yields any
                    // effects, not read from a Selected field: a buff with two effects writes "1",
                    // one with none writes "0".
                    writer.WriteAttributeString("selected", (item.Effects.Count() > 0) ? "1" : "0");
                    writer.WriteAttributeString("target", item.Target.ToString());
                    writer.WriteEndElement();
                }
                writer.WriteEndElement();
            }
            #endregion
            #region Custom Skills
            if (CustomSkills.Count > 0)
            {
                //write custombuffs entry
                writer.WriteStartElement("type");
                writer.WriteAttributeString("name", "custombuffs");

                foreach (CustomBuff item in CustomSkills.Values)
                {
                    writer.WriteStartElement("buff");
                    // Only the buff's name is stored; on load the effects come from the named buff
                    // with that name in the manager.
                    writer.WriteAttributeString("name", item.Name);
                    writer.WriteAttributeString("selected", (item.Effects.Count() > 0) ? "1" : "0");
                    writer.WriteEndElement();
                }
                writer.WriteEndElement();
            }
            #endregion
            #region Individual skills
            if (IndividualSkills.Count > 0)
            {
                //write individualbuffs entry
                writer.WriteStartElement("type");
                writer.WriteAttributeString("name", "individualbuffs");

                foreach (IndividualBuff item in IndividualSkills.Values)
                {
                    writer.WriteStartElement("buff");
                    // An individual buff is stored through its first effect: the ID goes into name
                    // and the value into selected, so ID 17 at 25 becomes name="17" selected="25",
                    // which LoadData reads back into IndividualBuff(17) with Value 25.
                    writer.WriteAttributeString("name", item.Effects[0].ID.ToString());
                    writer.WriteAttributeString("selected", item.Effects[0].Value.ToString());
                    writer.WriteEndElement();
                }
                writer.WriteEndElement();
            }
            #endregion

            //stop writing the xml doc
            writer.WriteEndElement();
            writer.WriteEndDocument();
            #endregion


            #region return the xmldocument
            {
            // The XML text collected in the StringBuilder is parsed again to hand back an
            // XmlDocument.
            XmlDocument toReturn = new XmlDocument();
            toReturn.LoadXml(output.ToString());
            return toReturn;
            }
            #endregion
        }

        public void LoadData(XmlDocument doc)
        {
            // Loading before Initialise does nothing, because the named buff manager and nano data
            // would not exist yet.
            if (!initialised) return;
            //remove all items
            this.AOSkills.Clear();
            this.CustomSkills.Clear();
            this.IndividualSkills.Clear();

            //start loading items
            foreach (XmlNode entry in doc.DocumentElement.ChildNodes)
            {
                #region Build AOBuffs
                // Every child of the root must carry a name attribute; without one, reading
                // InnerText throws a NullReferenceException.
                if (entry.Attributes["name"].InnerText == "aobuffs") 
                {
                    string directory = skillEmulator.ConfigSettings["nanodirectory"].Value;
                    directory = Path.Combine(WorkingDirectory, directory);

                    // A NanoController is built on the configured nano directory, relative to the
                    // working directory, to turn each saved nano and target into an AOBuff.
                    NanoController nanocont = new NanoController(null, directory, null);
                        
                    foreach (XmlNode buff in entry.ChildNodes)
                    {
                        // name and target must be integers, otherwise int.Parse throws a
                        // FormatException and loading stops part way.
                        int name = int.Parse(buff.Attributes["name"].InnerText);
                        NanoData nano = (NanoData)nanoData.FindItem(name.ToString());
                        AOBuff current = nanocont.CreateAOBuff(nano, int.Parse(buff.Attributes["target"].InnerText));
                        current.Selected = buff.Attributes["selected"].InnerText == "1"; //set selected var
                        // SortedList.Add throws an ArgumentException if two saved buffs produce
                        // the same Name.
                        this.AOSkills.Add(current.Name, current);
                    }
                }
                #endregion
                #region Build CustomBuffs
                if (entry.Attributes["name"].InnerText == "custombuffs")
                {
                    foreach (XmlNode buff in entry.ChildNodes)
                    {
                        string name = buff.Attributes["name"].InnerText; //tie selected to existance of named buff
                        CustomNamedBuff buffObject = this.NamedBuffManager.GetBuff(name);
                        // A saved name with no matching named buff in the manager is skipped
                        // without any message.
                        if (buffObject != null)
                        {
                            CustomBuff skill = new CustomBuff(buffObject.Effects, buffObject.Name);
                            skill.Selected = buff.Attributes["selected"].InnerText == "1"; //set selected var
                            this.CustomSkills.Add(skill.Name, skill);
                        }
                    }
                }
                #endregion
                #region Build Individual Buffs
                if (entry.Attributes["name"].InnerText == "individualbuffs")
                {
                    foreach (XmlNode buff in entry.ChildNodes)
                    {
                        int id = int.Parse(buff.Attributes["name"].InnerText);
                        // For individual buffs the selected attribute holds the effect value, not
                        // a 0 or 1 flag.
                        int selected = int.Parse(buff.Attributes["selected"].InnerText);
                        IndividualBuff indi = new IndividualBuff(id);
                        indi.Value = selected;
                        // Re-rendering happens once per type element, so the panel and the
                        // data-changed event update after each list is read.
                        this.IndividualSkills.Add(indi.Name, indi);
                    }
                }
                #endregion

                //re-render
                this.Render();
            }
        }

        public string FileExtension
        {
            get { return "buffs"; }
        }
        #endregion
        #endregion

        //called when adhoc changing
        void btnAdHoc_Click(object sender, EventArgs e)
        {
            // The dialog is filled with every emulator skill under its attribute name, and with
            // the current individual buffs under their keys.
            SkillAdder adhoc = new SkillAdder();

            for (int i = 0; i < skillEmulator.Skills.Count; i++)
            {
                ISkillItem item = skillEmulator.Skills.GetByIndex(i);
                ListItem li = new ListItem(Lookup.AttributeName(item.ID), item.ID);
                adhoc.SkillsAvailable.Add(li.Name, li);
            }

            foreach (string item in this.IndividualSkills.Keys)
            {
                adhoc.SkillsUsed.Add(item, new ListItem(item, Lookup.AttributeNum(item)));
            }

            if (adhoc.ShowDialog(this.GetDisplay()) == DialogResult.OK)
            {
                SortedList newlist = new SortedList();
                //get the ones that should be gone
                foreach (ListItem item in adhoc.SkillsUsed.Values)
                {
                    // Buffs that stay in the used list keep their existing IndividualBuff object
                    // and value; new ones get a fresh IndividualBuff; any left out are dropped
                    // because a new list replaces the old one.
                    if (this.IndividualSkills.ContainsKey(item.Name))
                    {
                        newlist.Add(item.Name, this.IndividualSkills[item.Name]);
                    }
                    else { newlist.Add(item.Name, new IndividualBuff(item.Value)); }
                }
                //save the vurrent state
                IndividualSkills = newlist;
            }
            adhoc.Dispose();
            // Render runs whether the dialog was accepted or cancelled.
            this.Render();
        }

        private string SelectedBuff = string.Empty;

        /// <summary>
        /// Renders the controls form IndividualSkill, CustomSkill and AOSkills in the viewport
        /// </summary>
        private void Render()
        {
            SortedList temp = new SortedList();

            //individual skills first
            foreach (DictionaryEntry entry in IndividualSkills) { temp.Add(entry.Key, entry.Value); }
            //custom buffs second
            foreach (DictionaryEntry entry in CustomSkills) { temp.Add(entry.Key, entry.Value); }
            //aobuffs third
            foreach (DictionaryEntry entry in AOSkills) { temp.Add(entry.Key, entry.Value); }

            // The three-list constructor makes the renderer draw AO buffs, then custom buffs, then
            // individual buffs under bold headings, starting a new column whenever the next
            // control would pass the panel's height.
            this.render = new ControlRenderer(AOSkills, CustomSkills, IndividualSkills, GetDisplay().panBuffViewer);
            render.Info += new InfoEventHandler(render_Info);
            render.OnDataChanged += new EventHandler(render_OnDataChanged);
            render.OnSelectedItem += new EventHandler(render_OnSelectedItem);
            render.Render();
        }

        void btnAOBuffs_Click(object sender, EventArgs e)
        {
            // The dialog receives the nano data and the current AO buffs so it can list and add
            // nanos.
            AOBuffForm form = new AOBuffForm();
            form.NanoData = this.nanoData;

            foreach (ICustomBuff item in AOSkills.Values)
                if (item is AOBuff)
                {
                    AOBuff buff = (AOBuff)item;
                    form.SkillsUsed.Add(buff.Name, buff);
                }
                
            if (form.ShowDialog(this.GetDisplay()) == DialogResult.OK)
            {
                SortedList newlist = new SortedList();
                //get the ones that should be gone
                foreach (AOBuff item in form.SkillsUsed.Values)
                {
                    // As with individual buffs, existing AOBuff instances are kept for names still
                    // chosen, and the form's new instances are used for names that were not
                    // present.
                    if (AOSkills.ContainsKey(item.Name))
                    {
                        newlist.Add(item.Name, AOSkills[item.Name]);
                    }
                    else { newlist.Add(item.Name, item); }
                }
                AOSkills = newlist;
            }
            form.Dispose();
            Render();
        }
        void render_Info(string text)
        {
            // Renderer info text is passed on to the page's OnInfo listeners.
            if (OnInfo != null) OnInfo(text);
        }

        void render_OnDataChanged(object sender, EventArgs e)
        {
            // Data changes are re-raised with the page, not the renderer, as sender.
            if (OnDataChanged != null) OnDataChanged(this, new EventArgs());
        }

        ControlRenderer render;

        void tabControl1_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Tab index 1 holds the effects summary, which is given the emulator skills and a
            // freshly combined Buffs each time that tab is selected.
            if (GetDisplay().tabControl1.SelectedIndex == 1)
            {
                GetDisplay().effectsSummary2.SkillItemCollection = skillEmulator.Skills;
                GetDisplay().effectsSummary2.Effects = this.Buffs;
            }
        }

        void btnNamed_Click(object sender, EventArgs e)
        {
            // ManageBuffs shows its own modal dialog; afterwards CustomSkills refers to the
            // manager's SelectedCustomBuffs list itself, so a later Clear or LoadData also changes
            // that list.
            this.NamedBuffManager.ManageBuffs();
            CustomSkills = NamedBuffManager.SelectedCustomBuffs;
            this.Render();
        }
        //selected a item somewhere in the list
        void render_OnSelectedItem(object sender, EventArgs e)
        {
            //only for aobuffs (allowing one temply to be loaded)
            if (sender is AOBuff)
            {
                // Only AOBuff senders set an ID; focus on any other control clears SelectedBuff.
                AOBuff buff = (AOBuff)sender;
                SelectedBuff = "AOID=" + buff.AOID.ToString();
            }
            else SelectedBuff = string.Empty;

        }

        #region local vars
        //normal buffs
        private SortedList IndividualSkills = new SortedList();
        private SortedList CustomSkills = new SortedList();
        //source skills
        private SortedList AOSkills = new SortedList();
        #endregion
    }
}
