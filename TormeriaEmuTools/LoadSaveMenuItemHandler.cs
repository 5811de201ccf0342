/*
 * Adds Load, Save and Clear entries to a given menu, plus a View submenu for page add-ins, and
 * routes each click to the supplied save-data object. Save asks that object for an XML document
 * and writes its root element to a chosen file as UTF-8. Load parses a chosen file and hands the
 * document back through LoadData. The name and extension kept from construction build every
 * dialog's filter.
 */
using System;
using System.Windows.Forms;
using System.Xml;
using System.Text;

namespace Tormeria.EmuTools {
    internal class LoadSaveMenuItemHandler {
        private Interface.Addin.ISaveData saveData;
        private string Name;
        private string FileExt;

        /// <summary>
        /// Fields are assigned last, but the Click handlers that read them only run later, when a
        /// user picks an item.
        /// </summary>
        public LoadSaveMenuItemHandler(Interface.Addin.ISaveData saveData, MenuItem menu, string name, string fileExt)
        {
            MenuItem menuLoad = new MenuItem("Load Data");
            menu.MenuItems.Add(menuLoad);
            menuLoad.Click += new EventHandler(menuLoad_Click);

            MenuItem menuSave = new MenuItem("Save Data");
            menu.MenuItems.Add(menuSave);
            menuSave.Click += new EventHandler(menuSave_Click);

            MenuItem menuSeparator = new MenuItem("-");
            menu.MenuItems.Add(menuSeparator);

            MenuItem menuClear = new MenuItem("Clear");
            menu.MenuItems.Add(menuClear);
            menuClear.Click += new EventHandler(menuClear_Click);
            
            // The View submenu is added only when the save-data object is also a page; otherwise
            // the menu ends at Clear.
            if (saveData is Interface.Addin.IAddinPage) {
                menuSeparator = new MenuItem("-");
                menu.MenuItems.Add(menuSeparator);

                MenuItem menuView = new MenuItem("View");
                menu.MenuItems.Add(menuView);

                MenuItem menuViewAODB = new MenuItem("Item with AODB");
                menuViewAODB.Click += new EventHandler(menuView_Click);
                menuView.MenuItems.Add(menuViewAODB);
            }

            this.saveData = saveData;
            this.Name = name;
            this.FileExt = fileExt;
        }

        private void menuSave_Click(Object sender, EventArgs e)
        {
            SaveFileDialog fd = new SaveFileDialog();
            fd.AddExtension = true;
            fd.DefaultExt= "."+FileExt;
            // For name "Notes" and extension "xml", this gives the filter "Notes Files
            // (*.xml)|*.xml" and the default extension ".xml".
            fd.Filter = Name+" Files (*."+FileExt+")|*."+FileExt;

            if (fd.ShowDialog() == DialogResult.OK) {
                XmlDocument xml = saveData.SaveData();
                // The check comes before OpenFile, so an empty result never opens or creates the
                // chosen file.
                if (xml == null || xml.DocumentElement == null) {
                    MessageBox.Show("No Data To Save");
                    return;
                }
                XmlTextWriter writer = new XmlTextWriter(fd.OpenFile(), System.Text.Encoding.UTF8);
                // Writes an XML declaration marked standalone, then the root element's markup
                // verbatim, so the file holds just that element.
                writer.WriteStartDocument(true);
                writer.WriteRaw(xml.DocumentElement.OuterXml);
                writer.Flush();
                writer.Close();
            }
        }

        private void menuLoad_Click(Object sender, EventArgs e)
        {
            OpenFileDialog fd = new OpenFileDialog();
            fd.AddExtension = true;
            fd.DefaultExt= "."+FileExt;
            fd.Filter = Name+" Files (*."+FileExt+")|*."+FileExt;

            if (fd.ShowDialog() == DialogResult.OK) {
                XmlDocument xml = new XmlDocument();
                // With no resolver, external references in the loaded file are not fetched while
                // parsing.
                xml.XmlResolver = null;
                xml.Load(fd.FileName);
                saveData.LoadData(xml);
            }
        }

        private void menuClear_Click(Object sender, EventArgs e)
        {
            saveData.Clear();
        }

        private void menuView_Click(Object sender, EventArgs e)
        {
            // The ID is appended unencoded as the query string of the item page address.
            string itemId = saveData.CurrentItemID;
            if (itemId != String.Empty) {
                // Mono opens no address through the shell: it is handed to xdg-open there.
                if (Environment.OSVersion.Platform == PlatformID.Unix)
                    System.Diagnostics.Process.Start("xdg-open", "\"http://www.aodb.info/showitem.asp?"+itemId+"\"");
                else
                    System.Diagnostics.Process.Start("http://www.aodb.info/showitem.asp?"+itemId);
            }
        }
    }
}
