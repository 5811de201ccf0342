/*
 * Keeps a table of name/value settings that is filled from an XML file in a working directory and
 * written back to it. Load clears the table and adds one ConfigSetting per child element of the
 * root. Add and the indexer work on that same table. Save rewrites the file from the table after
 * copying the old file to a .bak beside it, so the file must already exist.
 */
using System;
using System.Collections;
using System.Text;
using System.Xml;

namespace Tormeria.EmuTools.Addin.Config
{
    class ConfigSettings : Interface.Addin.IConfigSettings
    {
        #region data

        const string CONFIG_FILE = "emusettings.xml";
        const string CONFIG_FILE_BAK = "emusettings.xml.bak";

        string WorkingDirectory;
        Hashtable Settings = new Hashtable();

        #endregion

        #region constructors

        public ConfigSettings(string workingDirectory)
        {
            this.WorkingDirectory = workingDirectory;
        }
        #endregion

        #region IConfigSettings Members

        public void Load()
        {
            Settings.Clear();
            XmlDocument doc = new XmlDocument();
            // With no resolver, external DTDs or entities referenced by the file are not fetched.
            doc.XmlResolver = null;
            doc.Load(System.IO.Path.Combine(WorkingDirectory, CONFIG_FILE));
            
            // Each child of the root must carry both attributes, or the attribute lookup yields
            // null and the read fails; a repeated name makes Hashtable.Add throw, leaving the
            // table partly filled.
            foreach (XmlNode n in doc.DocumentElement.ChildNodes)
            {
                string name = n.Attributes["name"].InnerText;
                string value = n.Attributes["value"].InnerText;
                Settings.Add(name, new ConfigSetting(name,value));
            }
        }

        public Interface.Addin.IConfigSetting this[string name]
        {
            get
            {
                // Returns null for an unknown name rather than throwing.
                return (Interface.Addin.IConfigSetting)Settings[name];
            }
        }

        public bool Contains(string name)
        {
            return Settings.ContainsKey(name);
        }

        public void Add(string name, string value)
        {
            if (!Contains(name))
                Settings.Add(name, new ConfigSetting(name, value));
            else
                throw new Exception("Duplicate setting name");
           
        }

        public void Save()
        {
            string fileName = System.IO.Path.Combine(WorkingDirectory, CONFIG_FILE);
            string bakName = System.IO.Path.Combine(WorkingDirectory, CONFIG_FILE_BAK);
            // Overwrites any earlier backup, and throws before anything is written if the config
            // file is missing.
            System.IO.File.Copy(fileName, bakName, true);

            XmlTextWriter xtw = new XmlTextWriter(fileName, System.Text.Encoding.UTF8);
            // Opens the document
            xtw.Formatting =  Formatting.Indented;
            xtw.WriteStartDocument(true);

            xtw.WriteStartElement("emuconfig");
            // Hashtable order is not defined, so the saved elements need not follow the order they
            // were loaded in.
            foreach (ConfigSetting s in Settings.Values)
            {
                xtw.WriteStartElement("config");
                    xtw.WriteAttributeString("name", s.Name);
                    xtw.WriteAttributeString("value", s.Value);
                xtw.WriteEndElement();
            }

            xtw.WriteEndElement();
            xtw.WriteEndDocument();
            xtw.Close();
        }

        #endregion
    }
}
