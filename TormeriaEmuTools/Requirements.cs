/*
 * Keeps requirements in insertion order in a list, and Interpolater pairs them by that position.
 */
using System.Collections;
using Tormeria.EmuTools.Interface.Data;

namespace Tormeria.EmuTools {
	public class Requirements : IRequirements {
		private ArrayList requirements = new ArrayList();

		public IRequirement this[int index] {
			get {
				// Unlike Effects, an index out of range is not mapped to null here, so ArrayList
				// throws.
				return (IRequirement)requirements[index];
			}
		}

		/// <summary>
		/// Scans in insertion order and returns the first match, or null.
		/// </summary>
		public IRequirement GetByID(int ID) {
			foreach(IRequirement r in requirements) {
				if(r.ID == ID) {
					return r;
				}
			}
			return null;
		}

		public int[] IDs {
			get {
				int[] ids = new int[requirements.Count];
				int i = 0;
				foreach(IRequirement r in requirements) {
					ids[i++] = r.ID;
				}
				return ids;
			}
		}

		public int Count() {
			return requirements.Count;
		}

		public void Clear() {
			requirements.Clear();
		}

		public int Add(IRequirement requirement) {
			return requirements.Add(requirement);
		}
	}
}
