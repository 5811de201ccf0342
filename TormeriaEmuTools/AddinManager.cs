using System;
using System.Collections.Generic;
using System.Collections;
using System.IO;
using System.Xml;
using Tormeria.EmuTools.Interface.Addin;
using Tormeria.EmuTools.Interface.Addin.Default;

namespace Tormeria.EmuTools
{
    public class AddinManager
    {
        private const string ADDIN_DIR_FILE = "addindirectory";
        private const string ADDIN_ITEMS_FILE = "addins.xml";

        private System.Collections.SortedList Addins = new SortedList();
        
        private string workingDirectory;
        
        private int NextIndexer;

        /// <summary>
        /// Creates a new object that loads entries from file.
        /// </summary>
        /// <param name="workingDirectory">Directory where xml file with addins is located.</param>
        public AddinManager(string workingDirectory)
        {
            this.workingDirectory = workingDirectory;
            NextIndexer = 0;
        }

        /// <summary>
        /// Loads entries avaliable entries. All existing ones are cleared
        /// </summary>
        public void LoadAddins()
        {
            Addins.Clear();
            StreamReader fileStreamReader = new StreamReader(Path.Combine(workingDirectory, ADDIN_DIR_FILE));
            string addinDirectory = Path.Combine(workingDirectory, fileStreamReader.ReadLine());
            fileStreamReader.Close();
            string file = Path.Combine(workingDirectory, ADDIN_ITEMS_FILE);
            XmlDocument doc = new XmlDocument();
            doc.Load(file);
            foreach (XmlNode node in doc.DocumentElement.ChildNodes)
            {
                string assembly = Path.Combine(addinDirectory, node.Attributes["assembly"].InnerText);
                string typename = node.Attributes["typename"].InnerText;
                int order = int.Parse(node.Attributes["order"].InnerText);
                if (order == 0)
                {
                    Addins.Add(order, new AddinDefault(assembly, typename));
                }
                else
                {
                    Addins.Add(order, new AddinEntry(assembly, typename));
                }

            }

        }

        /// <summary>
        /// Returns all loaded addin keys.
        /// </summary>
        public int[] AddinKeys()
        {
            int[] keys = new int[Addins.Count];
            Addins.Keys.CopyTo(keys, 0);
            return keys;
        }

        /// <summary>
        /// Returns the default addin. Default addin has order 0.
        /// </summary>
        public IAddinDefaultPage GetDefaultPage()
        {
            AddinDefault defaultAddin = (AddinDefault)Addins[0];
            return defaultAddin.CreateObject();
        }

        /// <summary>
        /// returns information about next addin or null if all addins returned.
        /// </summary>
        public IAddinPage NextAddin()
        {
            NextIndexer++;
            IAddinPage entry = null;
            if (Addins.Count > NextIndexer)
            {
                entry = ((AddinEntry)Addins.GetByIndex(NextIndexer)).CreateObject();
            }
            
            return entry;
        }

        /// <summary>
        /// Sets next indexer to zero. Next call to <see cref="NextAddin"/> will return first addin in order.
        /// </summary>
        public void Reset()
        {
            NextIndexer = 0;
        }
    }
}
