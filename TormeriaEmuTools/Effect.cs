/*
 * Pairs an effect ID, fixed at construction, with a value that can be changed later.
 */
using Tormeria.EmuTools.Interface.Data;

namespace Tormeria.EmuTools {
	public class Effect : IEffect {
		private int id;
		private int value;

		public Effect(int id, int value) {
			this.id = id;
			this.value = value;
		}

		public int Value {
			get { return this.value; }
			set { this.value = value; }
		}

		public int ID {
			get { return id; }
		}
	}
}
