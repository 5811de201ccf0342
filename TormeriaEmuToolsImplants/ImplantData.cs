/*
 * Finds one implant by scanning implants.dat line by line on every FindItem call rather than
 * preloading, so PreLoaded and DataItems report nothing. The first line that begins with the name
 * is split on '|' into a slot, a requirement id and three numbers for each of the fixed QLs 1,
 * 200, 201 and 300. Those numbers become three requirements per QL on a new data item. FindItem
 * returns null when no line matches.
 */
using System;
using System.IO;
using AODB.Utilities;
using Tormeria.EmuTools.Interface;
using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Index;

namespace Tormeria.EmuTools.Implants
{
	public class ImplantData : IDataItemLookup
	{
		public ImplantData() { }
	
		#region ImplantDB-implementation
		public void Initialise(string dataDirectory) {
			this.dataFile = Path.Combine(dataDirectory, IMPLANT_FILE);
		}

		public IDataItems FindItems(string name, IEffects effects, IRequirements requirements, string slot) { return null; }
		public IDataItems FindItems(IEffects effects, IRequirements requirements, string slot) { return null; }
		public event EventHandler OnParseItem;
		public IIndexItems IndexItems { get { return null; } }
		public bool PreLoaded { get { return false; } }
		public IDataItems DataItems { get { return null; } }
		#endregion

		#region Load function
		public void PreLoadFile() {
			throw(new Exception("Not supported"));
		}
		#endregion

		#region FindItem
		public IDataItem FindItem(string Name) {
			StreamReader reader = new StreamReader(dataFile);
			DataItem dataItem = null;
			string line;

			while ((line = reader.ReadLine()) != null) {
				// StartsWith is a prefix match, so a name that is a prefix of another implant's
				// name matches whichever line comes first; the break keeps only that first match.
				if (line.StartsWith(Name)) {
					dataItem = new DataItem(Name);
					// Field 0 is the name, 1 the slot and 2 the requirement id, then triplets
					// follow: QL 1 uses fields 3–5, QL 200 uses 6–8, QL 201 uses 9–11 and QL 300
					// uses 12–14. A line with fewer than 15 fields throws
					// IndexOutOfRangeException.
					string[] parts = line.Split('|');
					int partnum = 1;
					string slot = parts[partnum++];
					dataItem.Slots.Add(slot);
	
					int reqId = int.Parse(parts[partnum++]);
					int[] qls = { 1, 200, 201, 300 };
					foreach (int ql in qls) {
						ItemQL itemQL = new ItemQL(ql, dataItem, 0);

						// Level requirement
						int val = int.Parse(parts[partnum++]) + 1;

						// The stored level is one more than the file value, so a field of 10
						// becomes a requirement of 11. Treatment below gets the same +1, but the
						// title level is stored as read.
						itemQL.Requirements.Add(new Requirement(reqId, val, string.Empty, string.Empty));

						// Treatment
						val = int.Parse(parts[partnum++]) + 1;

						itemQL.Requirements.Add(new Requirement(TREATMENT_ID, val, string.Empty, string.Empty));

						// Title requirements
						val = int.Parse(parts[partnum++]);

						itemQL.Requirements.Add(new Requirement(TITLELVL_ID, val, string.Empty, string.Empty));

						if (val > 0) {
							// +1 because the tool is using a lookup
							val++;
						}

						dataItem.QLs.Add(itemQL);

					}
					break;
				}
			}

			reader.Close();

			return(dataItem);
		}
		#endregion lookupdata

		public IInterpolater GetInterpolater() {
			return(new Interpolater());
		}

		#region private variables
		private string dataFile = string.Empty;
		private DataItems dataItems = new DataItems();
		private AODB.Utilities.Lookup Lookup = new AODB.Utilities.Lookup();
		private const string IMPLANT_FILE = "implants.dat";
		private const int TREATMENT_ID = 124;
		private const int TITLELVL_ID = 37;
		#endregion
	}
}
