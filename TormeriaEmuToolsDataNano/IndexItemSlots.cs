/*
 * Slot table keyed by each slot's name; the indexer returns null for an unknown name because a
 * Hashtable miss yields null.
 */
using System;
using System.Collections;
using Tormeria.EmuTools.Interface.Index;

namespace Tormeria.EmuTools.Data.Nano
{
	/// <summary>
	/// Summary description for IndexItemSlots.
	/// </summary>
	internal class IndexItemSlots : IIndexItemSlots
	{
		private Hashtable slots = new Hashtable();
		
		public IIndexItemSlot this[String Slot]
		{
			get	{
				return slots[Slot] as IIndexItemSlot;
			}
		}
		
		public bool ContainsSlot(String Slot)
		{
			return slots.ContainsKey(Slot);
		}

		public void Add(IIndexItemSlot slot)
		{
			// Hashtable.Add throws on a duplicate key, so an existing name is overwritten instead,
			// discarding the earlier slot and its groups.
			if(!slots.ContainsKey(slot.Slot))
				slots.Add(slot.Slot, slot);
			else
				slots[slot.Slot] = slot;
		}

		public void	Clear()
		{
			slots.Clear();
		}
	
	}
}
