/*
 * Builds per-profession implant indexes that group item names and their min/max quality levels
 * into named slots. IndexItems reads XML index files from a working directory, and IndexItemsEx
 * queries a DataItemLookup by profession requirement. Both fill an IndexItemSlots table, in which
 * each IndexItemSlot holds an ordered list of IndexItemGroup, and each group holds IndexItem
 * entries. Callers set Profesion before calling Load or LoadAll. On IndexItems that assignment
 * only stores the value, while on IndexItemsEx a changed value triggers an immediate reload.
 */
using System;
using System.IO;
using System.Collections;
using System.Xml;
using AODB.Utilities;
using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Index;

namespace Tormeria.EmuTools.Data.Generic
{

	internal class IndexItemsCreator
	{
		private const string ALL_INDEX = "all_items_idx.xml";
		private const string GENERIC_INDEX = "generic_items_idx.xml";

		private const string ADVENTURER_INDEX = "Adventurer_items_idx.xml";
		private const string AGENT_INDEX = "Agent_items_idx.xml";
		private const string BUREAUCRAT_INDEX = "Bureaucrat_items_idx.xml";
		private const string DOCTOR_INDEX = "Doctor_items_idx.xml";
		private const string ENFORCER_INDEX = "Enforcer_items_idx.xml";
		private const string ENGINEER_INDEX = "Engineer_items_idx.xml";
		private const string FIXER_INDEX = "Fixer_items_idx.xml";
		private const string KEEPER_INDEX = "Keeper_items_idx.xml";
		private const string MARTIAL_INDEX = "Martial Artist_items_idx.xml";
		private const string META_INDEX = "Meta-Physicist_items_idx.xml";
		private const string NANO_INDEX = "Nano-Technician_items_idx.xml";
		private const string SHADE_INDEX = "Shade_items_idx.xml";
		private const string SOLDIER_INDEX = "Soldier_items_idx.xml";
		private const string TRADER_INDEX = "Trader_items_idx.xml";


		#region IIndexItemsCreator Members
		/// <summary>
		/// Registers one file per profession key plus the "GENERIC" key, which Load merges ahead of
		/// every profession except "All". The returned object has an empty profession, so Load
		/// throws until Profesion is set to one of these keys.
		/// </summary>
		public static IIndexItems CreateImplantIndexItems(string WorkingDirectory)
		{
			IndexItems items = new IndexItems();
			items.SetWorkingDirectory(WorkingDirectory);

			items.SetFile(IndexItems.FILE_KEY_GENERIC, GENERIC_INDEX);
			items.SetFile("All", ALL_INDEX);
			items.SetFile("Adventurer", ADVENTURER_INDEX);
			items.SetFile("Agent", AGENT_INDEX);
			items.SetFile("Bureaucrat", BUREAUCRAT_INDEX);
			items.SetFile("Doctor", DOCTOR_INDEX);
			items.SetFile("Enforcer", ENFORCER_INDEX);
			items.SetFile("Engineer", ENGINEER_INDEX);
			items.SetFile("Fixer", FIXER_INDEX);
			items.SetFile("Keeper", KEEPER_INDEX);
			items.SetFile("Martial Artist", MARTIAL_INDEX);
			items.SetFile("Meta-Physicist", META_INDEX);
			items.SetFile("Nano-Technician", NANO_INDEX);
			items.SetFile("Shade", SHADE_INDEX);
			items.SetFile("Soldier", SOLDIER_INDEX);
			items.SetFile("Trader", TRADER_INDEX);
			return items;
		}
		/// <summary>
		/// Each number becomes the Profession requirement value in IndexItemsEx.Load. "Generic" is
		/// matched by name there before the table is consulted, so its number is never queried.
		/// "All" is also handled by name without being registered.
		/// </summary>
		public static IIndexItems CreateAlternateImplantIndexItems(DataItemLookup itemLookup)
		{
			IndexItemsEx items = new IndexItemsEx(itemLookup);
			
			items.SetFile("Generic", 999);
			items.SetFile("Adventurer", 6);
			items.SetFile("Agent", 5);
			items.SetFile("Bureaucrat", 8);
			items.SetFile("Doctor", 10);
			items.SetFile("Enforcer", 9);
			items.SetFile("Engineer", 3);
			items.SetFile("Fixer", 4);
			items.SetFile("Keeper", 14);
			items.SetFile("Martial Artist", 2);
			items.SetFile("Meta-Physicist", 12);
			items.SetFile("Nano-Technician", 11);
			items.SetFile("Shade", 15);
			items.SetFile("Soldier", 1);
			items.SetFile("Trader", 7);
			return items;

		}
		#endregion
	}
	internal class IndexItems : IIndexItems
	{
		internal const string FILE_KEY_GENERIC = "GENERIC";
		private string profession = string.Empty;
		private string workingDirectory = string.Empty;
		private Hashtable IndexFiles = new Hashtable();
		private IndexItemSlots slots = new IndexItemSlots();

		internal void SetWorkingDirectory(string directory)
		{
			this.workingDirectory = directory;
		}
		/// <summary>
		/// A repeated key replaces the earlier file name instead of throwing, as Hashtable.Add
		/// would.
		/// </summary>
		internal void SetFile(string profession, string Filename)
		{
			if(IndexFiles.ContainsKey(profession) == false)
			{
				IndexFiles.Add(profession, Filename);
			}
			else
			{
				IndexFiles[profession] = Filename;
			}
		}
		#region IIndexLoader Members

		public string Profesion
		{
			get
			{
				return profession;
			}
			set
			{
				profession = value;
			}
		}

		public void Clear()
		{
			slots.Clear();
		}
		public IIndexItemSlots Slots
		{
			get
			{
				return slots;
			}
		}
		/// <summary>
		/// Both files append groups into the same slot, so generic groups come first. For example,
		/// with profession "Doctor" and slot "head", the groups from generic_items_idx.xml precede
		/// those from Doctor_items_idx.xml. The slot's groups are cleared first, so reloading does
		/// not duplicate them.
		/// </summary>
		public void Load(string Slot)
		{
			
			if(slots.ContainsSlot(Slot))
			{
				IndexItemSlot tmpSlot = (IndexItemSlot)slots[Slot];
				tmpSlot.Clear();
			}

			if(IndexFiles.ContainsKey(profession))
			{
				string file;
				// For "All" only the All file is read, without the generic one.
				if(profession != "All")
				{
					if(this.IndexFiles.ContainsKey(FILE_KEY_GENERIC))
					{
						file = Path.Combine(workingDirectory, IndexFiles[FILE_KEY_GENERIC].ToString());
						LoadFile(file, Slot);						
					}
				}

				file = Path.Combine(workingDirectory, IndexFiles[profession].ToString());
				LoadFile(file, Slot);
			}
			else
			{
				// Also reached with the initial empty profession.
				throw new Exception("Profession files not found, " + profession);
			}
		}
		/// <summary>
		/// Takes the first slot element anywhere under the root whose name attribute equals the
		/// requested slot. Each child of that slot becomes a group, and each grandchild becomes an
		/// item. A missing item attribute causes a NullReferenceException, and a non-integer minql
		/// or maxql causes a FormatException from int.Parse.
		/// </summary>
		private void LoadFile(string filename, string slot)
		{
			XmlDocument itemIndex = new XmlDocument();
			// A null resolver stops XmlDocument from fetching external resources such as DTDs
			// while loading.
			itemIndex.XmlResolver = null;
			itemIndex.Load(filename);
			XmlNode slotTree = null;
			foreach(XmlNode slotNode in itemIndex.DocumentElement.SelectNodes("descendant::slot"))
			{
				if(slotNode.Attributes["name"] != null && slotNode.Attributes["name"].InnerText == slot)
				{
					slotTree = slotNode;
					break;
				}
			}
			
			// The slot is registered even when the file has no match, so after Load the Slots
			// indexer returns an empty slot rather than null.
			if(slots.ContainsSlot(slot) == false)
			{
				slots.Add(new IndexItemSlot(slot));
			}
			if(slotTree == null)
			{
				return;
			}
			IndexItemSlot indexSlot = (IndexItemSlot)slots[slot];
			
			foreach(XmlNode group in slotTree.ChildNodes)
			{
				IndexItemGroup indexGroup = new IndexItemGroup();
				foreach(XmlNode item in group.ChildNodes)
				{
					string name = item.Attributes["name"].InnerText;
					int minql = int.Parse(item.Attributes["minql"].InnerText);
					int maxql = int.Parse(item.Attributes["maxql"].InnerText);
					indexGroup.Add(new IndexItem(minql, maxql, name));
				}
				indexSlot.Add(indexGroup);
			}
		}
		/// <summary>
		/// Only checks that the profession is known and loads nothing; slots are filled per slot
		/// through Load.
		/// </summary>
		public void LoadAll()
		{
			if(IndexFiles.ContainsKey(profession))
			{
				return;
			}
			else
			{
				throw new Exception("Profession files not found, " + profession);
			}

		}

		#endregion

	

	}
	/// <summary>
	/// Slot table keyed by slot name. Adding a slot whose name already exists replaces the stored
	/// slot and drops its groups.
	/// </summary>
	internal class IndexItemSlots : IIndexItemSlots
	{
		private Hashtable slots = new Hashtable();
		#region IIndexItemSlots Members

		/// <summary>
		/// Returns null for an unknown name, because the Hashtable lookup yields null for a missing
		/// key.
		/// </summary>
		public IIndexItemSlot this[string Slot]
		{
			get
			{
				return (IIndexItemSlot)(slots[Slot]);
			}
		}
		public bool ContainsSlot(string Slot)
		{
			return slots.ContainsKey(Slot);
			
		}
		public void Add(IIndexItemSlot slot)
		{
			if(slots.ContainsKey(slot.Slot) == false)
			{
				slots.Add(slot.Slot, slot);
			}
			else
			{
				slots[slot.Slot] = slot;
			}
		}
		public void Clear()
		{
			slots.Clear();
		}
		#endregion
	}
	/// <summary>
	/// Holds groups in the order they were added, and the int indexer follows that order.
	/// </summary>
	public class IndexItemSlot : IIndexItemSlot
	{

		private string slot = string.Empty;
		private ArrayList Groups = new ArrayList();
		public IndexItemSlot(string slot)
		{
			this.slot = slot;
		}
		#region IIndexItemSlot Members

		public string Slot
		{
			get
			{
				return slot;
			}
		}

		public IIndexItemGroup this[int index]
		{
			get
			{
				return (IIndexItemGroup)Groups[index];
			}
		}

		public int Count
		{
			get
			{
				return Groups.Count;
			}
		}

		#endregion
		public void Clear()
		{
			Groups.Clear();
		}
		public void Add(IIndexItemGroup group)
		{
			Groups.Add(group);
		}

	
		
	}
	internal class IndexItemGroup : IIndexItemGroup
	{
		private ArrayList items = new ArrayList();
		#region IIndexItemGroup Members

		public IIndexItem this[int index]
		{
			get
			{
				return (IIndexItem)items[index];
			}
		}

		public int Count
		{
			get
			{
				return items.Count;
			}
		}
		public void Add(IIndexItem item)
		{
			items.Add(item);
		}
		#endregion
	}
	/// <summary>
	/// Read-only after construction. The values are taken unchecked from the XML or data item, so
	/// nothing enforces minQL &lt;= maxQL.
	/// </summary>
	internal class IndexItem : IIndexItem
	{
		#region IIndexItem Members
		private int minQL;
		private int maxQL;
		private string name;

		public IndexItem(int minql, int maxql, string name)
		{
			minQL = minql;
			maxQL = maxql;
			this.name = name;
		}
		public int MinQL
		{
			get
			{
				return minQL;
			}
		}

		public string Name
		{
			get
			{
				return name;
			}
		}

		public int MaxQL
		{
			get
			{
				return maxQL;
			}
		}

		#endregion
	}

	/// <summary>
	/// Builds slots from item data instead of files. Every load rebuilds all slots at once, so a
	/// slot argument has no effect.
	/// </summary>
	internal class IndexItemsEx : IIndexItems
	{
		private DataItemLookup _DataItemLookup;
		private string profession = string.Empty;
		private IndexItemSlots slots = new IndexItemSlots();
		private Hashtable IndexFiles = new Hashtable();
		Lookup _Lookup = new Lookup();

		internal IndexItemsEx(DataItemLookup dataItemLookup)
		{
			this._DataItemLookup = dataItemLookup;
		}


		internal void SetFile(string profession, int id)
		{
			if(IndexFiles.ContainsKey(profession) == false)
			{
				IndexFiles.Add(profession, id);
			}
			else
			{
				IndexFiles[profession] = id;
			}
		}
		#region IIndexItems Members

		public string Profesion
		{
			get
			{
				return profession;
			}
			set
			{
				// Assigning the current value again skips the reload. Any other value reloads at
				// once and throws here if the profession is unknown.
				if(profession != value)
				{
					profession = value;
					LoadAll();
				}
			}
		}

		public void Clear()
		{
			slots.Clear();
		}
		public IIndexItemSlots Slots
		{
			get
			{
				return slots;
			}
		}

		/// <summary>
		/// Every item is added to each slot it lists. All of a slot's items go into the single
		/// group at index 0, which is created on first use. For example, an item with slots "head"
		/// and "eye" appears in group 0 of both slots. An item listing no slots is filed under
		/// "generic".
		/// </summary>
		private void LoadDataItems(DataItems items)
		{
			slots.Clear();
			
			IndexItemSlot indexSlot;
			IndexItemGroup indexGroup;
			foreach(DataItem dataItem in items.Items)
			{
				if(dataItem.Slots.Count == 0)
				{
					dataItem.Slots.Add("generic");
				}
				foreach(string slotName in dataItem.Slots)
				{
					if(slots.ContainsSlot(slotName) == false)
					{
						slots.Add(new IndexItemSlot(slotName));
					}
					indexSlot = (IndexItemSlot)(slots[slotName]);
					if(indexSlot.Count == 0)
					{
						indexSlot.Add(new IndexItemGroup());
					}
					indexGroup = (IndexItemGroup)(indexSlot[0]);


					string name = dataItem.Name;
					int minql = dataItem.MinQL;
					int maxql = dataItem.MaxQL;
					indexGroup.Add(new IndexItem(minql, maxql, name));
					
				}
			}
		}
		/// <summary>
		/// Returns true as soon as any requirement's ID equals the attribute number of
		/// "Profession". An empty requirement list yields false.
		/// </summary>
		private bool ContainsProfRequirement(IRequirements reqs)
		{
			for(int i = 0; i < reqs.Count(); i++)
			{
				IRequirement req = reqs[i];
				if(req.ID == this._Lookup.AttributeNum("Profession"))
				{
					return true;
				}
			}
			return false;
		}
		/// <summary>
		/// "All" indexes every item. "Generic" keeps items whose first QL has no Profession
		/// requirement. A registered profession runs FindItems with a single Profession
		/// requirement; for example, "Soldier" queries value 1. Any other name throws.
		/// </summary>
		private void Load()
		{
			slots.Clear();

			if(profession == "All")
			{
				this.LoadDataItems((DataItems)(this._DataItemLookup.DataItems));
			}
			else if(profession == "Generic")
			{
				DataItems dataItems = new DataItems();
				foreach(DataItem dataItem in this._DataItemLookup.DataItems.Items)
				{
					if(ContainsProfRequirement(dataItem.QLs[0].Requirements) == false)
					{
						dataItems.Add(dataItem);
					}
				}
				this.LoadDataItems(dataItems);
			}
			else if(IndexFiles.ContainsKey(profession))
			{
				Requirements reqs = new Requirements();
				// The id is stored as a boxed int, so it is turned back into an int through
				// ToString and int.Parse.
				Requirement requirement = new Requirement(this._Lookup.AttributeNum("Profession"), int.Parse(IndexFiles[profession].ToString()), "0", string.Empty);
				reqs.Add(requirement);
				DataItems dataItems = (DataItems)this._DataItemLookup.FindItems(new Effects(), reqs, string.Empty);
				this.LoadDataItems(dataItems);

			}
			else
			{
				throw new Exception("Profession not found, " + profession);
			}
		}
		/// <summary>
		/// The slot name is ignored, and the whole index is rebuilt from the current profession.
		/// </summary>
		public void Load(string Slot)
		{
			this.Load();
		}
		public void LoadAll()
		{
			this.Load();
		}

		#endregion
	}
}
