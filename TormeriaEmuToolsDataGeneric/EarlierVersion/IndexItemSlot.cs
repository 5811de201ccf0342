/*
 * Holds item indexes read from XML files, organised as named slots that contain groups of items
 * with a quality range. IndexItems maps profession names to file names. SetWorkingDirectory and
 * SetFile must be called before Load, which parses one slot and stores it in a shared
 * IndexItemSlots table keyed by slot name. Each IndexItemSlot keeps its IndexItemGroup objects in
 * order, and each group keeps its IndexItem entries in file order.
 */
using System;
using System.Collections;
using Tormeria.EmuTools.Interface.Index;

namespace Tormeria.EmuTools.Data.Generic
{
	#region IndexItems
	/// <summary>
	/// Index of all items by profession.
	/// </summary>
	internal class IndexItems : IIndexItems
	{
		/// <summary>
		/// Key under which the file shared by all professions is registered; Load reads that file
		/// before the profession's own one.
		/// </summary>
		internal const string FILE_KEY_GENERIC = "GENERIC";
		string profession = string.Empty;
		string workingDirectory = string.Empty;
		Hashtable IndexFiles = new Hashtable();
		IndexItemSlots slots = new IndexItemSlots();

		internal void SetWorkingDirectory(string directory)
		{
			workingDirectory = directory;
		}

		/// <summary>
		/// A later call for the same profession replaces the earlier file name.
		/// </summary>
		internal void SetFile(string profession, string Filename)
		{
			if(!IndexFiles.ContainsKey(profession))
				IndexFiles.Add(profession, Filename);
			else
				IndexFiles[profession] = Filename;
		}

		public string Profesion
		{
			get	{ return profession; }
			set { profession = value; }
		}

		public void Clear()
		{
			slots.Clear();
		}

		public IIndexItemSlots Slots
		{
			get	{ return slots; }
		}

		/// <summary>
		/// Empties any groups already held for the slot, then appends groups from the generic file
		/// followed by those from the profession file. For "Doctor" the slot ends up with the
		/// generic groups first; the "All" profession skips the generic file. Throws when the
		/// current profession has no registered file.
		/// </summary>
		public void Load(string Slot)
		{
			if (slots.ContainsSlot(Slot))
			{
				IndexItemSlot item = (IndexItemSlot)slots[Slot];
				item.Clear();
			}

			if (IndexFiles.ContainsKey(profession))
			{
				string Filename;
				if (profession != "All")
				{
					if (IndexFiles.ContainsKey(FILE_KEY_GENERIC))
					{
						Filename = System.IO.Path.Combine(workingDirectory, IndexFiles[FILE_KEY_GENERIC].ToString());
						LoadFile(Filename, Slot);
					}
				}
				Filename = System.IO.Path.Combine(workingDirectory, IndexFiles[profession].ToString());
				LoadFile(Filename, Slot);
			}
			else
				throw new System.Exception("Profession files not found, " + profession);
		}

		private void LoadFile(string filename, string slot)
		{
			System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
			// Keeps the loader from fetching external resources that the document references.
			doc.XmlResolver = null;
			doc.Load(filename);
			System.Xml.XmlNode node = null;
			// Takes the first slot element anywhere in the document whose name attribute matches.
			foreach(System.Xml.XmlNode slotNode in doc.DocumentElement.SelectNodes("descendant::slot"))
			{
				if (slotNode.Attributes["name"] != null && slotNode.Attributes["name"].InnerText == slot)
				{
					node = slotNode;
					break;
				}
			}

			// The slot is registered even when the file has no matching node, so Slots then
			// returns an empty slot instead of null.
			if (!slots.ContainsSlot(slot))
				slots.Add(new IndexItemSlot(slot));

			if (node == null)
				return;
			IndexItemSlot indexItemSlot = (IndexItemSlot)slots[slot];

			foreach(System.Xml.XmlNode subnode in node.ChildNodes)
			{
				IndexItemGroup indexItemGroup = new IndexItemGroup();
				// Each child of a group node must carry name, minql and maxql attributes; a
				// non-numeric quality makes int.Parse throw.
				foreach(System.Xml.XmlNode itemNode in subnode.ChildNodes)
				{
					string itemName = itemNode.Attributes["name"].InnerText;
					int minQL = int.Parse(itemNode.Attributes["minql"].InnerText);
					int maxQL = int.Parse(itemNode.Attributes["maxql"].InnerText);
					indexItemGroup.Add(new IndexItem(minQL, maxQL, itemName));
				}
				indexItemSlot.Add(indexItemGroup);
			}
		}

		public void LoadAll()
		{
			if (IndexFiles.ContainsKey(profession))
			{
				
			}
			else
				throw new System.Exception("Profession files not found, " + profession);
		}
	}
	#endregion

	#region IndexItemSlots
	internal class IndexItemSlots : IIndexItemSlots
	{
		Hashtable slots = new Hashtable();

		/// <summary>
		/// Returns null for a slot name that has not been loaded.
		/// </summary>
		public IIndexItemSlot this[string Slot]
		{
			get {
					return (IIndexItemSlot)slots[Slot];
			}
		}

		public bool ContainsSlot(string Slot)
		{
			return slots.ContainsKey(Slot);
		}

		/// <summary>
		/// A slot with the same name replaces the stored one.
		/// </summary>
		public void Add(IIndexItemSlot slot)
		{
			if(!slots.ContainsKey(slot.Slot))
				slots.Add(slot.Slot, slot);
			else
				slots[slot.Slot] = slot;
		}

		public void Clear()
		{
			slots.Clear();
		}
	}
	#endregion

	#region IndexItemSlot
	public class IndexItemSlot : IIndexItemSlot
	{
		private string slot = string.Empty;
		private System.Collections.ArrayList Groups = new ArrayList();

		public IndexItemSlot(string slot)
		{
			this.slot = slot;
		}

		public string Slot
		{
			get { return slot; }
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
			get	{ return Groups.Count; }
		}

		public void Clear()
		{
			Groups.Clear();
		}

		public void Add(IIndexItemGroup group)
		{
			Groups.Add(group);
		}
	}
	#endregion

	#region IndexItemGroup
	internal class IndexItemGroup : IIndexItemGroup
	{
		ArrayList items = new ArrayList();

		public IndexItemGroup()
		{

		}

		public IIndexItem this[int index]
		{
			get	{ return (IIndexItem)items[index]; }
		}

		public int Count
		{
			get { return items.Count; }
		}

		public void Add(IIndexItem item)
		{
			items.Add(item);
		}
	}
	#endregion
}
