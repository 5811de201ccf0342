namespace Tormeria.EmuTools.CustomBuffs.NamedBuffs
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
    using Tormeria.EmuTools.Interface.Data;
    #endregion

    /// <summary>
    /// Manages all buff actions, like loading and returning them
    /// </summary>
    internal class CustomBuffManager
    {
        private string path; //the path to save and load custom buffs to/from

        public SortedList SelectedCustomBuffs = new SortedList();

        private SortedList SelectedBuffs = new SortedList(); //stores buffs selected (and their corresponing effects) in "manage"

        //used to store all loaded CustomNamedBuff objects
        private SortedList AllBuffs = new SortedList();

        //temp vars
        CustomSelectForm form = null;

        public CustomBuffManager(string path)
        {
            LoadAllBuffs(path);
            this.path = path;
        }

        //loads all buffs in a specific directory
        private void LoadAllBuffs(string path)
        {
            //temp vars
            XmlDocument doc;
            string name;
            CustomNamedBuff buff;

            foreach (string f in Directory.GetFiles(path, "*.cbuff"))
            {
                doc = new XmlDocument();
                doc.Load(f);
                name = doc.DocumentElement.Attributes["name"].InnerText;
                buff = new CustomNamedBuff();
                buff.Name = name;
                buff.Filename = Path.GetFileName(f);

                string ID, value;
                foreach (XmlNode n in doc.DocumentElement.ChildNodes)
                {
                    ID = n.Attributes["id"].InnerText;
                    value = n.Attributes["value"].InnerText;

                    buff.Effects.Add(new Effect(int.Parse(ID), int.Parse(value)));
                }
                AllBuffs.Add(buff.Name, buff);
            }
        }
        /// <summary>
        /// Returns a buff object matching a name
        /// </summary>
        /// <param name="name">the name of the buff</param>
        /// <returns>a CustomNamedBuff</returns>
        public CustomNamedBuff GetBuff(string name)
        {
            if (AllBuffs.ContainsKey(name)) return (CustomNamedBuff)AllBuffs[name];
            else return null;
        }
        /// <summary>
        /// Allows the user to select buffs form the list
        /// </summary>
        public void ManageBuffs()
        {
            form = new CustomSelectForm();

            form.SkillsAvailable.Clear();
            //load all skill objects into the form
            foreach (CustomNamedBuff buff in AllBuffs.Values)
            {
                form.SkillsAvailable.Add(buff.Name, new ListItem(buff.Name, 0));
            }
            form.SkillsUsed.Clear();
            //and load all selected skills into the form
            foreach (CustomNamedBuff buff in SelectedBuffs.Values)
            {
                form.SkillsUsed.Add(buff.Name, new ListItem(buff.Name, 0));
            }

            //suscribe to edit buttton click
            form.btnEdit.Click += new EventHandler(btnEdit_Click);
                
            //show the form
            if (form.ShowDialog() == DialogResult.OK)
            {
                //reset selected stuff
                SelectedBuffs.Clear();
                SelectedCustomBuffs.Clear();

                //load the selected buffs and create selected buffs
                foreach (ListItem item in form.SkillsUsed.Values)
                {
                    if (AllBuffs.ContainsKey(item.Name))
                    {
                        SelectedBuffs.Add(item.Name, AllBuffs[item.Name]);
                        SelectedCustomBuffs.Add(item.Name, new CustomBuff(((CustomNamedBuff)AllBuffs[item.Name]).Effects, item.Name));
                    }
                }
            }
            form.Dispose();
        }
        /// <summary>
        /// Opens a form to add / alter and save buffs
        /// </summary>
        /// <param name="sender">unused</param>
        /// <param name="e">unused</param>
        void btnEdit_Click(object sender, EventArgs e)
        {
            NamedBuffForm editForm = new NamedBuffForm();
            editForm.Buffs = this.AllBuffs;
            editForm.OnAddBuff += new EventHandler(form_OnAddBuff);
            editForm.OnSaveBuff += new EventHandler(form_OnSaveBuff);
            editForm.OnDeleteBuff += new EventHandler(form_OnDeleteBuff);
            editForm.ShowDialog(form);
            editForm.Dispose();
        }
        //add a buff for editing, saving and loading
        void form_OnAddBuff(object sender, EventArgs e)
        {
            CustomNamedBuff buff = (CustomNamedBuff)sender;

            if (AllBuffs.ContainsKey(buff.Name)) {
                AllBuffs[buff.Name] = buff;
            }
            else {
                AllBuffs.Add(buff.Name, buff);
            }
            
            this.Save(buff);

            form.SkillsAvailable.Add(buff.Name, new ListItem(buff.Name, 0));
            form.ReloadSkills();
        }
        //save buff to file
        private void Save(CustomNamedBuff buff)
        {
            if (buff.Filename == string.Empty) buff.Filename = buff.Name + ".cbuff";
            XmlTextWriter writer = new XmlTextWriter(Path.Combine(path, buff.Filename), System.Text.Encoding.UTF8);
            writer.Formatting = Formatting.Indented;
            writer.WriteStartDocument(true);
            writer.WriteStartElement("buffs");
            writer.WriteAttributeString("name", buff.Name);
            for (int i = 0; i < buff.Effects.Count(); i++)
            {
                writer.WriteStartElement("buff");
                writer.WriteAttributeString("id", buff.Effects[i].ID.ToString());
                writer.WriteAttributeString("value", buff.Effects[i].Value.ToString());
                writer.WriteEndElement();
            }
            writer.WriteEndElement();
            writer.WriteEndDocument();
            writer.Close();
        }
        //save a selected buff
        void form_OnSaveBuff(object sender, EventArgs e)
        {
            CustomNamedBuff buff = (CustomNamedBuff)sender;

            if (AllBuffs.ContainsKey(buff.Name))
            {
                AllBuffs[buff.Name] = buff;
            }
            else
            {
                AllBuffs.Add(buff.Name, buff);
            }

            this.Save(buff);
        }
        //delete a buff
        void form_OnDeleteBuff(object sender, EventArgs e)
        {
            CustomNamedBuff buff = (CustomNamedBuff)sender;

            if (AllBuffs.ContainsKey(buff.Name))
            {
                File.Delete(Path.Combine(path, buff.Filename));

                AllBuffs.Remove(buff.Name);

                if (SelectedBuffs.ContainsKey(buff.Name)) SelectedBuffs.Remove(buff.Name);
                if (SelectedCustomBuffs.ContainsKey(buff.Name)) SelectedCustomBuffs.Remove(buff.Name);

                form.SkillsAvailable.Remove(buff.Name);
                form.RemoveItem(buff.Name);
            }
        }
    }

    /// <summary>
    /// The object used for the custombuff list
    /// </summary>
    internal class CustomNamedBuff
    {
        public string Name = string.Empty;
        public string Filename = string.Empty;
        public IEffects Effects = new Tormeria.EmuTools.Effects();
        public CustomNamedBuff() { }
    }
}
