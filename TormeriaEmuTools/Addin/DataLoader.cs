/*
 * Maps names to data-lookup plug-ins described in an XML registry file and builds them on demand.
 * Load reads one DataEntry per child of the root, holding a name, an assembly file, a type name
 * and a data subfolder. The indexer has that entry load its assembly by reflection and create the
 * type, then initialises it with the subfolder joined to the loader's data directory. Nothing is
 * cached: each indexer access builds and initialises a fresh instance.
 */
using System;
using System.Collections;
using System.Xml;
using Tormeria.EmuTools.Interface.Data;
using System.IO;
using System.Reflection;

namespace Tormeria.EmuTools.Addin
{
    public class DataLoader : Interface.Addin.IDataLoader
    {
        #region data

        string DataLoaderFile;
        Hashtable DataEntries = new Hashtable();
        string DataDirectory;
        #endregion
        #region constructors
        public DataLoader(string dataLoaderFile, string dataDirectory)
        {
            DataLoaderFile = dataLoaderFile;
            DataDirectory = dataDirectory;
        }
        #endregion

        #region IDataLoader Members

        public void Load()
        {
            DataEntries.Clear();
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.Load(DataLoaderFile);

            foreach (XmlNode n in doc.DocumentElement.ChildNodes)
            {
                string name = n.Attributes["name"].InnerText;
                string assembly = n.Attributes["assembly"].InnerText;
                string typeName = n.Attributes["typename"].InnerText;
                string dataDirectory = n.Attributes["datadirectory"].InnerText;
                // A repeated name makes Hashtable.Add throw, and a missing attribute fails the
                // read.
                DataEntries.Add(name, new DataEntry(name, assembly, typeName, dataDirectory));
            }
        }

        public IDataItemLookup this[string name]
        {
            get 
            {
                if (DataEntries.ContainsKey(name))
                {
                    DataEntry entry = (DataEntry)DataEntries[name];
                    IDataItemLookup lookup = entry.CreateObject();
                    // If the entry's folder is an absolute path, Path.Combine returns it unchanged
                    // and the loader's data directory is ignored.
                    lookup.Initialise(System.IO.Path.Combine(DataDirectory, entry.DataDirectory));
                    return lookup;
                }
                // An unknown name gives null instead of an exception.
                return null;
            }
        }

        public bool Contains(string name)
        {
            return DataEntries.ContainsKey(name);
        }

        #endregion

        #region IDataLoader Members


        public string GetDataItemNames()
        {
            return "";
        }

        #endregion
    }
    /// <summary>
    /// Plain record of one registry row; only CreateObject has behaviour.
    /// </summary>
    class DataEntry
    {
        #region data

        public string Assembly;
        public string TypeName;
        string name;
        string dataDirectory;

        #endregion
        #region constructors
        public DataEntry(string name, string assembly, string typeName, string dataDirectory)
        {
            this.Assembly = assembly;
            this.TypeName = typeName;
            this.name = name;
            this.dataDirectory = dataDirectory;
        }
        #endregion

        #region properties

        public string Name
        {
            get { return name; }
        }
        public string DataDirectory
        {
            get { return dataDirectory; }
        }
        #endregion

        public IDataItemLookup CreateObject()
        {
            // CodeBase is a URI, so it is turned into a local path and cut to its folder; the
            // entry's assembly file is looked for in that folder, not in the working directory.
            string ActivatorDirectory = new Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase).LocalPath;
            ActivatorDirectory = Path.GetDirectoryName(ActivatorDirectory);
            
            // CreateInstanceFrom loads the file and runs the type's public parameterless
            // constructor, returning a handle; the cast throws if the type does not implement
            // IDataItemLookup.
            IDataItemLookup lookup = (IDataItemLookup)Activator.CreateInstanceFrom(
                Path.Combine(ActivatorDirectory, this.Assembly),
                this.TypeName).Unwrap();

            return lookup;
        }
    }
}
