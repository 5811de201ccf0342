/*
 * Builds a slot index of item names and QL ranges for one profession at a time, drawing on a
 * DataItemLookup. SetFile maps profession names to IDs, and assigning a different Profesion
 * rebuilds the index at once.
 */
using System;
using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Index;
using AODB.Utilities;

namespace Tormeria.EmuTools.Data.Generic
{
	#region IndexItemsEx
	internal class IndexItemsEx : IIndexItems
	{
		DataItemLookup _DataItemLookup;
		string profession = string.Empty;
		IndexItemSlots slots = new IndexItemSlots();
		System.Collections.Hashtable IndexFiles = new System.Collections.Hashtable();
		AODB.Utilities.Lookup _Lookup = new Lookup();

		internal IndexItemsEx(DataItemLookup dataItemLookup)
		{
			_DataItemLookup = dataItemLookup;
		}

		/// <summary>
		/// Adding a profession that is already present replaces its ID.
		/// </summary>
		internal void SetFile(string profession, int id)
		{
			if(!IndexFiles.ContainsKey(profession))
				IndexFiles.Add(profession, id);
			else
				IndexFiles[profession] = id;
		}

		public string Profesion
		{
			get	{ return profession; }
			set
			{
				if (profession != value)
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
			get	{ return slots; }
		}

		/// <summary>
		/// Each item is listed once under every slot it has, always in the single group at index 0
		/// of that slot, with its minimum and maximum QL.
		/// </summary>
		private void LoadDataItems(DataItems items)
		{
			this.slots.Clear();
			foreach(DataItem item in items.Items)
			{
				foreach(string slotname in item.Slots)
				{
					if (!slots.ContainsSlot(slotname))
						slots.Add(new IndexItemSlot(slotname));
					IndexItemSlot slot = (IndexItemSlot)slots[slotname];

					if (slot.Count == 0)
						slot.Add(new IndexItemGroup());

					IndexItemGroup group = (IndexItemGroup)slot[0];
					string itemName = item.Name;
					int minQL = item.MinQL;
					int maxQL = item.MaxQL;
					group.Add(new IndexItem(minQL, maxQL, itemName));
				}
			}
		}

		/// <summary>
		/// "All" indexes the lookup's preloaded list; any other name must have been given to
		/// SetFile or an exception is thrown. The search uses one Profession requirement and no
		/// effect or slot filter, so items with no profession requirement of their own pass too.
		/// </summary>
		private void Load()
		{
			slots.Clear();
			if (profession == "All")
				LoadDataItems((DataItems)_DataItemLookup.DataItems);
			else if(IndexFiles.ContainsKey(profession))
			{
				Requirements profReqs = new Requirements();
				Requirement profReq = new Requirement(_Lookup.AttributeNum("Profession"), int.Parse(IndexFiles[profession].ToString()), "0","");
				profReqs.Add(profReq);
				DataItems items = (DataItems)_DataItemLookup.FindItems(new Effects(), profReqs, string.Empty);

				this.LoadDataItems(items);
			}
			else
				throw new System.Exception("Profession not found, " + profession);
		}

		public void Load(string Slot) { }
		public void LoadAll() { Load(); }
	}
	#endregion

}
