/*
 * Hosts the implants page as an add-in: it lazily builds one ImplantView, wires its implant
 * locations to cluster and item data, and relays their changes outward as data-changed and info
 * events. The SkillEmulator setter must run before Initialise, which reads the emulator's data
 * loader and profession list. Combined buffs are summed by attribute ID across all locations. Save
 * and load round-trip an XML document holding the chosen profession and one element per location.
 * A shopping list is produced by filling a render template with file paths and opening the result.
 */
using System;
using System.IO;
using System.Xml;
using Tormeria.EmuTools.Interface.Addin;
using Tormeria.EmuTools.Interface.Data;
using System.Collections;
using System.Windows.Forms;
using System.Text;

namespace Tormeria.EmuTools.Implants
{
	public class ImplantPage : IAddinPage, ISaveData
	{
		public event InfoEventHandler OnInfo;
		
		#region Variables
		ClusterEffects clusters = null;
		/// <summary>
		/// Built in Initialise; whenever its value changes, that value is pushed to every location
		/// as its QL.
		/// </summary>
		QLManipulator SyncQL = null;
		
		private int version = 1;
		private ISkillEmulator skillEmulator = null;
		private bool initialised = false;
		/// <summary>
		/// Cluster data items, kept so the search dialog can build its skill list from them.
		/// </summary>
		private IDataItemLookup clusterItems = null;
		private ImplantView view = null; 
		/// <summary>
		/// Created on the first search click and then reused, so its skill list is built only once.
		/// </summary>
		private ClusterSeach search = null;
		#endregion

		#region Public methods

		public ImplantPage()
		{
		}
		/// <summary>
		/// Always empty for this page.
		/// </summary>
		public string CurrentItemID
		{
			get { return string.Empty; }
		}
		/// <summary>
		/// Empties each location; the profession selection is left as it is.
		/// </summary>
		public void Clear()
		{
			foreach(ImplantLocation loc in GetView().ImplantLocations.Values)
			{
				loc.Clear();
			}
		}
		/// <summary>
		/// Returns null before Initialise. Each location's own XML is copied raw into the root
		/// element, and the text is parsed back so the caller gets a document; the profession
		/// attribute is the selected item's numeric value, which is -1 for "All".
		/// </summary>
		public XmlDocument SaveData()
		{
			if(!Initialised )
				return null;

			System.Text.StringBuilder sb = new System.Text.StringBuilder();
			XmlTextWriter xtw = new XmlTextWriter(new StringWriter(sb));
			xtw.Formatting = Formatting.Indented;
			xtw.WriteStartDocument();
			xtw.WriteStartElement("implants");
			xtw.WriteAttributeString("version", version.ToString());
			xtw.WriteAttributeString("profession", ((ListItem)GetView().cbProfession.SelectedItem).Value.ToString());
			foreach(DictionaryEntry o in GetView().ImplantLocations)
			{
				ImplantLocation loc = (ImplantLocation)o.Value;
				xtw.WriteRaw(loc.SaveData().DocumentElement.OuterXml);
			}
			xtw.WriteEndElement();
			xtw.WriteEndDocument();

			XmlDocument doc = new XmlDocument();
			doc.LoadXml(sb.ToString());
			return doc;
		}
		public string Title
		{
			get
			{
				return "Implants";
			}
		}

		/// <summary>
		/// Builds a fresh collection on each read, so changing it does not reach the locations.
		/// </summary>
		public IEffects Buffs
		{
			get
			{
				Effects combinedEffects = new Effects();
				foreach(ImplantLocation loc in GetView().ImplantLocations.Values)
				{
					Combine(combinedEffects, loc.Effects);
				}
				return combinedEffects;
			}
		}
		/// <summary>
		/// Adds each source effect's value to an existing entry with the same ID, or else appends a
		/// new entry; for example, ID 5 at 3 in two locations gives one entry of 6.
		/// </summary>
		void Combine(Effects effects, IEffects sourceEffects)
		{
			for(int n = 0; n < sourceEffects.Count(); n++)
			{
				int i = sourceEffects[n].ID;
				if(effects.GetByID(i) != null)
				{
					((Effect)effects.GetByID(i)).Value += sourceEffects[n].Value;
				} 
				else 
				{
					effects.Add(new Effect(i,sourceEffects[n].Value));
				}
			}
		}
		public void UnInitialise()
		{
		}
		public MainMenu SubMenu
		{
			get {return null;}
		}
		/// <summary>
		/// Also subscribes to the character's level and profession change events.
		/// </summary>
		public ISkillEmulator SkillEmulator
		{
			set
			{
				skillEmulator = value;
				value.Character.OnLevelChanged += new System.EventHandler(Character_OnLevelChanged);
				value.Character.OnProfessionChanged += new System.EventHandler(Character_OnProfessionChanged);
			}
		}
		/// <summary>
		/// Selects the profession whose numeric value matches the saved attribute, leaving the
		/// selection unchanged if none matches. Each location is then handed the child element
		/// named after its slot, so slots must already be set by Initialise and every slot must
		/// appear in the document.
		/// </summary>
		public void LoadData(XmlDocument doc)
		{
			string profession = doc.DocumentElement.Attributes["profession"].InnerText;
			foreach(ListItem li in GetView().cbProfession.Items)
			{
				if(li.Value == int.Parse(profession))
				{
					GetView().cbProfession.SelectedItem = li;
					break;
				}
			}

			foreach(ImplantLocation loc in GetView().ImplantLocations.Values)
			{
				XmlDocument locDoc = new XmlDocument();
				locDoc.LoadXml(doc.DocumentElement[loc.ClusterSlot.Slot].OuterXml);
				loc.LoadData(locDoc);
			}
		}
		public string FileExtension
		{
			get { return "imp";}
		}
		public bool Initialised
		{
			get {return initialised;}
		}
		/// <summary>
		/// Cluster wiring happens only when the loader has a "Clusters" set, and it also reads
		/// "ClusterImplants" and "ImplantItems"; each location takes its slot from the clusters
		/// keyed by its own view key.
		/// </summary>
		public void Initialise(string workingDirectory)
		{
			if(skillEmulator.DataLoader.Contains("Clusters"))
			{
				clusterItems = skillEmulator.DataLoader["Clusters"];
				clusters = new ClusterEffects(clusterItems);
				clusters.LoadClusters();
				IDataItemLookup implants = skillEmulator.DataLoader["ClusterImplants"];
				IDataItemLookup shinies = skillEmulator.DataLoader["ImplantItems"];
				foreach(DictionaryEntry de in GetView().ImplantLocations)
				{		
					ImplantLocation loc = (ImplantLocation)de.Value;
					loc.ImplantData = implants;
					loc.ItemData = shinies;

					loc.ClusterSlot = (ClusterSlot)clusters.Slots[de.Key.ToString()];
					loc.OnBuffChange += new EventHandler(loc_OnBuffChange);
					loc.GotFocus += new EventHandler(loc_GotFocus);
					loc.LostFocus += new EventHandler(loc_LostFocus);
				}
			}

			// "All" carries -1 and is added first, so index 0 is the entry that preset_Apply
			// returns to.
			ListItem li = new ListItem("All", -1);
			GetView().cbProfession.Items.Add(li);
			foreach(int id in skillEmulator.Professions.GetIDs())
			{
				li = new ListItem(skillEmulator.Professions[id].Name, skillEmulator.Professions[id].ID);
				GetView().cbProfession.Items.Add(li);
			}
			GetView().cbProfession.SelectedIndex = 0;

			// Subscribed only after index 0 is chosen, so the initial selection does not push a
			// profession to the locations.
			GetView().cbProfession.SelectedIndexChanged +=new EventHandler(cbProfession_SelectedIndexChanged);

			GetView().tabImps.SelectedIndexChanged +=new EventHandler(tabImps_SelectedIndexChanged);
			GetView().btnClusterSearch.Click +=new EventHandler(btnClusterSearch_Click);
			
			GetView().btnSymbiants.Click +=new EventHandler(btnSymbiants_Click);
			GetView().btnShoppingList.Click +=new EventHandler(btnShoppingList_Click);

			// QL runs from 1 to 300 in steps of 10.
			SyncQL = new QLManipulator();
			SyncQL.min = 1;
			SyncQL.max = 300;
			SyncQL.Value = 1;
			SyncQL.StepIncrement = 10;
			SyncQL.Name = "Sync QL:";
			GetView().selAllQL.SetData(SyncQL);

			SyncQL.OnDataChanged+=new EventHandler(SyncQL_OnDataChanged);

			initialised = true;
		}
		public event EventHandler OnDataChanged;
		/// <summary>
		/// Creates the view on first use; every member goes through here, so all of them share the
		/// one instance.
		/// </summary>
		private ImplantView GetView()
		{
			if(view==null)
				view = new ImplantView();
			return view;
		}
		public UserControl Display
		{
			get 
			{
				return GetView();
			}
		}
		public string Name
		{
			get 
			{
				return "Implants";
			}
		}
		public void Activate()
		{
		}
		public void Leave()
		{
		}
		
		#endregion

		#region Event Handlers
		/// <summary>
		/// Forwarded as this page's OnDataChanged, with this page as the sender.
		/// </summary>
		private void loc_OnBuffChange(object sender, System.EventArgs e)
		{
			if(OnDataChanged != null)
				OnDataChanged(this, new EventArgs());
		}
		/// <summary>
		/// Locations receive the item's Name, not its numeric value.
		/// </summary>
		private void cbProfession_SelectedIndexChanged(object sender, EventArgs e)
		{
			ListItem profession = (ListItem)GetView().cbProfession.SelectedItem;
			foreach(DictionaryEntry o in GetView().ImplantLocations)
			{
				ImplantLocation loc = (ImplantLocation)o.Value;
				loc.Profession = profession.Name;
			}
		}
		private void btnClusterSearch_Click(object sender, EventArgs e)
		{
			if(search == null)
			{
				search = new Tormeria.EmuTools.Implants.ClusterSeach();
				search.SkillsAvailable.Clear();
				// The skill name is the part of the item name before the first '|'. The first item
				// seen for a name supplies the skill ID from its first QL's first effect, and
				// later items with the same name are skipped.
				foreach(DataItem di in clusterItems.DataItems.Items)
				{
					string[] parts = di.Name.Split(new char[]{'|'});
					string name = parts[0];
					if(!search.SkillsAvailable.Contains(name))
					{
						int skillID = di.QLs[0].Effects[0].ID;
						ListItem li = new ListItem(name, skillID);
						search.SkillsAvailable.Add(name,li);
					}
				}
			}
			// The search runs only when the dialog closes with OK.
			DialogResult res = search.ShowDialog(GetView());
			if(res == DialogResult.OK)
			{
				DoSearch();
			}
		}
		
		/// <summary>
		/// Each chosen skill is searched in every location in turn, with the replace checkbox
		/// passed through.
		/// </summary>
		private void DoSearch()
		{
			foreach(ListItem li in search.SkillsUsed.Values)
			{
				foreach(ImplantLocation loc in GetView().ImplantLocations.Values)
				{
					loc.Search(li.Value, search.chkReplace.Checked);
				}
			}
		}

		private void BuildSummary()
		{
			GetView().effectsSummary1.SkillItemCollection = skillEmulator.Skills;
			GetView().effectsSummary1.Effects = Buffs;
		}
		/// <summary>
		/// Only the tab at index 1 rebuilds the summary, so buffs are recomputed each time that tab
		/// is selected.
		/// </summary>
		private void tabImps_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			int tabsel = GetView().tabImps.SelectedIndex;
			switch(tabsel)
			{
				case 1:
					BuildSummary();
					break;
			}			
		}
		private void SyncQL_OnDataChanged(object sender, System.EventArgs e)
		{
			foreach(ImplantLocation loc in GetView().ImplantLocations.Values)
			{
				// The value goes through its string form to become an int.
				loc.SetQL(int.Parse(SyncQL.Value.ToString()));
			}
		}

		private void loc_GotFocus(object sender, EventArgs e)
		{
			ImplantLocation loc = (ImplantLocation)sender;
			// Gaining focus shows the location's info string; losing focus sends an empty string.
			Info(loc.BuildInfoString());
		}
		private void loc_LostFocus(object sender, EventArgs e)
		{
			Info(String.Empty);
		}
		/// <summary>
		/// Does nothing when there is no listener.
		/// </summary>
		private void Info(string text)
		{
			if(OnInfo!=null)
				OnInfo.Invoke(text);
		}
		private void btnSymbiants_Click(object sender, EventArgs e)
		{
			FormSymbiantPresets frmPresets = new Tormeria.EmuTools.Implants.FormSymbiantPresets();
			frmPresets.Apply += new System.EventHandler(preset_Apply);
			frmPresets.StartPosition =System.Windows.Forms.FormStartPosition.CenterParent;
			frmPresets.ShowDialog(GetView());
		}
		private void preset_Apply(object sender, EventArgs e)
		{
			FormSymbiantPresets frm = (FormSymbiantPresets)sender;
			// Profession goes back to "All" before each location looks up the chosen symbiant at
			// the form's QL.
			GetView().cbProfession.SelectedIndex = 0; 
			
			foreach(DictionaryEntry o in GetView().ImplantLocations)
			{
				ImplantLocation loc = (ImplantLocation)o.Value;
				loc.FindSymbiant(frm.cbSymbiants.SelectedItem.ToString(), int.Parse(frm.ql.Value.ToString()));
			}
		}
		private void Character_OnLevelChanged(object sender, System.EventArgs e)
		{
		}

		private void Character_OnProfessionChanged(object sender, System.EventArgs e)
		{
			// Acts only when the "filtercharsettings" setting is "1". The entry is matched by
			// exact text, and FindStringExact gives -1 when none matches, which clears the
			// selection.
			if(skillEmulator.ConfigSettings["filtercharsettings"].Value=="1")
			{
				int professionID = skillEmulator.Character.Profession;
				GetView().cbProfession.SelectedIndex = GetView().cbProfession.FindStringExact(skillEmulator.Professions[professionID].Name, 0);
			}
		}

		/// <summary>
		/// Saves the page to a temp file and reads render.xml from the configured implant directory
		/// under the app base directory. It substitutes {0}, {1} and {2} with the data,
		/// clusters.xml and render.xsl paths, then writes ShoppingList.xml in the temp folder and
		/// opens it.
		/// </summary>
		private void btnShoppingList_Click(object sender, System.EventArgs e)
		{
			string dataPath = Path.Combine(Path.GetTempPath(), "ShoppingListData.xml");
			SaveData().Save(dataPath);

			string implantDir = skillEmulator.ConfigSettings["implantdirectory"].Value;
			implantDir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, implantDir);

			string render = Path.Combine(implantDir, "render.xml");
			StreamReader reader = new StreamReader(render);
			render = reader.ReadToEnd();
			reader.Close();
			render = render.Replace("{0}", dataPath);
			render = render.Replace("{1}", Path.Combine(implantDir, "clusters.xml"));
			render = render.Replace("{2}", Path.Combine(implantDir, "render.xsl"));

			dataPath = Path.Combine(Path.GetTempPath(), "ShoppingList.xml");
			StreamWriter writer = new StreamWriter(dataPath);
			writer.Write(render);
			writer.Close();
			// Mono opens no file through the shell: it is handed to xdg-open there.
			if (Environment.OSVersion.Platform == PlatformID.Unix)
				System.Diagnostics.Process.Start("xdg-open", "\"" + dataPath + "\"");
			else
				System.Diagnostics.Process.Start(dataPath);
		}
		#endregion

		#region Lookups
		/// <summary>
		/// Static, and used by this page and DataItemParser for attribute names, attribute values
		/// and operator names.
		/// </summary>
		internal static AODB.Utilities.Lookup Lookup = new AODB.Utilities.Lookup();

		#endregion
	}
}
