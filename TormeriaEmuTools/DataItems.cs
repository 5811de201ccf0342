/*
 * Holds data items keyed by name in a sorted list, so integer indexes follow name order.
 * ParseLinkIDs joins the items into Previous/Next chains.
 */
using System;
using System.Collections;
using Tormeria.EmuTools.Interface.Data;

namespace Tormeria.EmuTools {
	public class DataItems : IDataItems {
		private SortedList dataItems = new SortedList();

		public IDataItem this[string name] {
			get {
				if(dataItems.ContainsKey(name)) {
					return (IDataItem)dataItems[name];
				}
				
				return null;
			}
		}

		public IDataItem this[int index] {
			get {
				return (IDataItem)dataItems.GetByIndex(index);
			}
		}

		public int Count() {
			return dataItems.Count;
		}

		public ICollection Items {
			get {
				return dataItems.Values;
			}
		}

		/// <summary>
		/// First maps each item's first-entry AOID, when it is positive, to that item, with the
		/// first item winning. It also maps the AOID of each entry flagged Link to the item holding
		/// it. Each link then makes the holder the Previous of the item whose first AOID matches,
		/// and makes that item the holder's Next.
		/// </summary>
		public void ParseLinkIDs() {
			Hashtable ids = new Hashtable();
			Hashtable idLinks = new Hashtable();
			foreach(IDataItem di in dataItems.Values) {
				if(di.QLs.Count() > 0) {
					if(di.QLs[0].AOID > 0 && !ids.ContainsKey(di.QLs[0].AOID)) {
						ids.Add(di.QLs[0].AOID, di);
					}
				}

				for(int i = 0; i < di.QLs.Count(); i++) {
					if(di.QLs[i].Link && !idLinks.ContainsKey(di.QLs[i].AOID)) {
						idLinks.Add(di.QLs[i].AOID, di);
					}
				}
			}

			int id;
			DataItem helperPrevious;
			DataItem helperFound;
			foreach(DictionaryEntry link in idLinks) {
				id = (int)link.Key;
				helperPrevious = (DataItem)link.Value;
				helperFound = (DataItem)ids[id];

				// Link the data items
				helperFound.Previous = helperPrevious;
				helperPrevious.Next = helperFound;
			}
		}

		public void Add(IDataItem dataItem) {
			// An item whose name is already present is ignored.
			if(!dataItems.ContainsKey(dataItem.Name)) {
				dataItems.Add(dataItem.Name, dataItem);
			}
		}
	}
}
