/*
 * Keeps effects in insertion order. Interpolater pairs effects across two entries by this
 * position.
 */
using System.Collections;
using Tormeria.EmuTools.Interface.Data;

namespace Tormeria.EmuTools {
	public class Effects : IEffects {
		private ArrayList effects = new ArrayList();

		public IEffect this[int index] {
			get {
				// An index at or past Count returns null instead of throwing, and Interpolater
				// checks for that null.
				if(effects.Count > index) {
					return (IEffect)effects[index];
				}

				return null;
			}
		}

		public IEffect GetByID(int ID) {
			foreach(IEffect e in effects) {
				if(e.ID == ID) {
					return e;
				}
			}
			return null;
		}

		public int[] IDs {
			get {
				int[] ids = new int[effects.Count];
				int i = 0;
				foreach(IEffect e in effects) {
					ids[i++] = e.ID;
				}
				return ids;
			}
		}

		public int Count() {
			return effects.Count;
		}

		public void Clear() {
			effects.Clear();
		}

		public int Add(IEffect effect) {
			return effects.Add(effect);
		}

		/// <summary>
		/// Prints each effect as ID|Value;, so (1,5),(2,7) gives 1|5;2|7;. DataItem compares these
		/// strings to detect equal effect lists.
		/// </summary>
		public override string ToString() {
			string text = string.Empty;
			foreach(IEffect effect in effects) {
				text = text + effect.ID.ToString() + "|" + effect.Value.ToString() + ";";
			}
			return text;
		}
	}
}
