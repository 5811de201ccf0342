/*
 * Named slot holding an ordered list of index item groups. The nano loader appends one group per
 * file read, so a slot filled by LoadAll holds one group per configured profession. Clear drops
 * the groups but keeps the slot name.
 */
using System;
using System.Collections;
using Tormeria.EmuTools.Interface.Index;

namespace Tormeria.EmuTools.Data.Nano
{
	public class IndexItemSlot : IIndexItemSlot
	{
		#region variables
		private String slot = String.Empty;
		private ArrayList Groups = new ArrayList();
		#endregion

		public IndexItemSlot(String slot)
		{
			this.slot = slot;
		}

		#region properties
		public String	Slot
		{
			get	{
				return slot;
			}
		}
		public IIndexItemGroup	this[int index]
		{
			get	{
				return Groups[index] as IIndexItemGroup;
			}
		}
		public int	Count
		{
			get	{
				return Groups.Count;
			}
		}
		#endregion
		#region Public functions
		public void Clear()
		{
			Groups.Clear();
		}
		public void		Add(IIndexItemGroup group)
		{
			Groups.Add(group);
		}
		#endregion
	}
}
