/*
 * Represents a named item as a set of entries sorted by QL, optionally chained to neighbouring
 * items through Previous and Next so that one quality range spans several items. MinQL and MaxQL
 * walk to the ends of the chain. InteropolateItem finds the item that covers a QL and builds a new
 * one-entry item for it. JaydeAOID formats the item's IDs as query text.
 */
using System;
using System.Collections;
using Tormeria.EmuTools.Interface.Data;

namespace Tormeria.EmuTools {
	public class DataItem : IDataItem {
		private string name;
		IDataItem _Previous;
		IDataItem _Next;

		IItemQLs itemQLs = new ItemQLs();
		ArrayList slots = new ArrayList();

		IItemQL _InterpolatedQL = null;

		internal DataItem previousItem = null;
		internal DataItem nextItem = null;

		public DataItem(string name) {
			this.name = name;
		}

		public IItemQLs QLs {
			get {
				return itemQLs;
			}
		}

		public string Name {
			get {
				return name;
			}
		}

		public ArrayList Slots {
			get { return slots; }
		}

		public IItemQL Interopolate(int ql) {
			IInterpolater i = new Interpolater();
			i.QLRange = QLs;
			// The result is also kept, so InterpolatedQL returns it until the next call.
			_InterpolatedQL = i.Interpolate(ql);
			return InterpolatedQL;
		}
		
		public int MinQL {
			get {
				return GetMinQL();
			}
		}

		/// <summary>
		/// Walks Previous to the head of the chain and returns the first entry there not flagged as
		/// Link, which is the lowest such QL, or 0 if there is none. GetMaxQL does the same toward
		/// the tail.
		/// </summary>
		protected int GetMinQL() {
			if(Previous != null) {
				return ((DataItem)Previous).GetMinQL();
			} else {
				for(int i = 0; i < itemQLs.Count(); i++) {
					if(!itemQLs[i].Link) return itemQLs[i].QL;
				}
				return 0;
			}
		}

		protected int GetMaxQL() {
			if(Next != null) {
				return ((DataItem)Next).GetMaxQL();
			} else {
				for(int i = (itemQLs.Count() - 1); i >= 0; i--) {
					if(!itemQLs[i].Link) return itemQLs[i].QL;
				}
				return 0;
			}
		}

		public int MaxQL {
			get {
				return GetMaxQL();
			}
		}

		/// <summary>
		/// For a linked item: a ql equal to its first QL reuses that entry object. Below it, the
		/// call goes to Previous. Above its last QL, it goes to Next. Otherwise the value is
		/// interpolated from this item's first entry to Next's first entry.
		/// </summary>
		public IDataItem InteropolateItem(int ql) {
			IDataItem newItem = null;
			if(_Previous == null && _Next == null) {
				newItem = new DataItem(name);
				newItem.QLs.Add(Interopolate(ql));
			} else {
				if(ql == QLs[0].QL) {
					newItem = new DataItem(name);
					newItem.QLs.Add(QLs[0]);
				} else if(ql < QLs[0].QL) {
					newItem = _Previous.InteropolateItem(ql);
				} else if(ql > QLs[QLs.Count()-1].QL) {
					newItem = _Next.InteropolateItem(ql);
				} else {
					newItem = new DataItem(name);
					IItemQL loQL = QLs[0];
					IItemQL hiQL = _Next.QLs[0];
					Interpolater ipol = new Interpolater();
					newItem.QLs.Add(ipol.Interpolate(loQL, hiQL, ql));
				}
			}

			// If the effects print the same as Next's first entry, the new item takes Next's name.
			if(_Next != null && newItem.QLs[0].Effects.ToString() == _Next.QLs[0].Effects.ToString()) {
				((DataItem)newItem).name = _Next.Name;
			}
			return newItem;
		}

		public IDataItem Previous {
			get {
				return _Previous;
			}
			set {
				_Previous = value;
			}
		}

		public IDataItem Next {
			get {
				return _Next;
			}
			set {
				_Next = value;
			}
		}

		public IItemQL InterpolatedQL {
			get {
				return _InterpolatedQL;
			}
		}
		
		public string JaydeAOID {
			get {
				string link = string.Empty;
				// Linked or single-entry items give AOID=. Otherwise the outer entries give LowID
				// and HiID, or an empty string if either ID is 0.
				if(_Previous != null || _Next != null || QLs.Count() == 1) {
					// 1 QL
					link = "AOID=" + QLs[0].AOID.ToString();
				} else {
					// 2 QLs
					int lowID = QLs[0].AOID;
					int hiID = QLs[QLs.Count()-1].AOID;
					if(lowID != 0 && hiID != 0) {
						link = "LowID=" + QLs[0].AOID.ToString() + "&HiID=" + QLs[QLs.Count()-1].AOID.ToString();
					}
				}
				return link;
			}
		}
	}
}
