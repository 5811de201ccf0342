/*
 * Ordered list of index items kept in insertion order. The indexer casts with as, so an index
 * outside 0..Count-1 throws from the underlying ArrayList rather than returning null.
 */
using System.Collections;
using Tormeria.EmuTools.Interface.Index;

namespace Tormeria.EmuTools.Data.Nano
{
	internal class IndexItemGroup : IIndexItemGroup
	{
		#region variables
		private ArrayList items = new ArrayList();
		#endregion
		#region properties
		public IIndexItem this[int index]
		{
			get	{
				return items[index] as IIndexItem;
			}
		}
		public int	Count
		{
			get	{
				return items.Count;
			}
		}
		#endregion
		#region public functions
		public void Add(IIndexItem item)
		{
			items.Add(item);
		}
		#endregion
	}
}
