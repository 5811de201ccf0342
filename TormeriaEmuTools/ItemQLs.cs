/*
 * Keeps entries in a sorted list keyed by QL, so integer indexes run from the lowest QL to the
 * highest.
 */
using System.Collections;
using Tormeria.EmuTools.Interface.Data;

namespace Tormeria.EmuTools {
	public class ItemQLs : IItemQLs {
		private SortedList itemQLs = new SortedList();

		public IItemQL this[int index] {
			get {
				if(itemQLs.Count > index) {
					return (IItemQL)itemQLs.GetByIndex(index);
				}
				return null;
			}
		}

		public IItemQL GetByQL(int ql) {
			if(itemQLs.ContainsKey(ql)) {
				return (IItemQL)itemQLs[ql];
			}
			return null;
		}

		public int Count() {
			return itemQLs.Count;
		}

		public void Clear() {
			itemQLs.Clear();
		}

		/// <summary>
		/// The key is the entry's QL at the time of the call. Adding a second entry with the same
		/// QL throws, as SortedList.Add does.
		/// </summary>
		public int Add(IItemQL itemQL) {
			itemQLs.Add(itemQL.QL, itemQL);
			return itemQLs.IndexOfKey(itemQL.QL);
		}

		public void Remove(int index) {
			itemQLs.RemoveAt(index);
		}
	}
}
