/*
 * Keeps a slot index of item names and QL ranges filtered by profession, rebuilding it whenever
 * Profesion changes to a new value. Profession names map to IDs through SetFile, and "All" takes
 * the lookup's preloaded item list instead of running a search.
 */
using System;
using Tormeria.EmuTools.Interface.Index;
using Tormeria.EmuTools.Interface.Data;
using System.Collections;

using AODB.Utilities;

namespace Tormeria.EmuTools.Data.Nano
{
	/// <summary>
	/// Summary description for IndexItemsEx.
	/// </summary>
	internal class IndexItemsEx : IIndexItems
	{
		#region variables
		private String profession = String.Empty;
		private IndexItemSlots slots = new IndexItemSlots();
		private Hashtable IndexFiles =	new Hashtable();
		private DataItemLookup _DataItemLookup;
		private Lookup _Lookup = new Lookup();
		#endregion
		#region Constructors
		internal IndexItemsEx(DataItemLookup dataItemLookup)
		{
			_DataItemLookup = dataItemLookup;
		}
		#endregion

		#region create representation
		/// <summary>
		/// A repeated profession overwrites its stored ID.
		/// </summary>
		internal void		SetFile(String profession, int id)
		{
			if(!IndexFiles.ContainsKey(profession))
				IndexFiles.Add(profession, id);
			else
				IndexFiles[profession] = id;
		}
		#endregion
		#region properties
		public String Profesion
		{
			get { return profession; }
			set
			{
				// Setting the same value again does nothing, so the index is rebuilt only on a
				// change.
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
		public IIndexItemSlots	Slots
		{
			get	{
				return slots;
			}
		}
		#endregion

		#region private functions
		private void LoadDataItems(DataItems items)
		{
			slots.Clear();			

			foreach(DataItem item in items.Items)
			{
				foreach(String slotname in item.Slots)
				{
					if(!slots.ContainsSlot(slotname))
					{
						slots.Add(new IndexItemSlot(slotname));
					}

					// The as casts give null rather than throwing when an entry is of another
					// type.
					IndexItemSlot islot = slots[slotname] as IndexItemSlot;
					if(islot.Count == 0)
						islot.Add(new IndexItemGroup());
					
					// Every item goes into the first group of each of its slots, created when the
					// slot has none yet, together with its QL range.
					IndexItemGroup group = islot[0] as IndexItemGroup;
					String name = item.Name;
					int minql = item.MinQL;
					int maxql = item.MaxQL;
					group.Add(new IndexItem(minql, maxql, name));
				}
			}
		}
		private void Load()
		{
			slots.Clear();
			if(profession == "All")
			{
				LoadDataItems(_DataItemLookup.DataItems as DataItems);
			}
			else if(IndexFiles.ContainsKey(profession))
			{	
				Requirements reqs = new Requirements();
				// The stored ID is an object and is reparsed from its string form; the requirement
				// carries operator "0" and an empty child operator.
				Requirement req   = new Requirement(_Lookup.AttributeNum("Profession"), int.Parse(IndexFiles[profession].ToString()), "0", String.Empty);
				reqs.Add(req);

				DataItems items = _DataItemLookup.FindItems(new Effects(), reqs, String.Empty) as DataItems;
				LoadDataItems(items);
			}
			else
				throw new Exception("Profession not found, " + profession);
		}
		#endregion
		#region IIndexItems Members
		public void Load(string Slot)
		{
		}
		public void LoadAll()
		{
			Load();
		}
		#endregion
	}
}
