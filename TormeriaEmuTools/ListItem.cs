/*
 * Pairs a display name with an integer value; ToString returns the name, which list controls
 * display.
 */
namespace Tormeria.EmuTools {
	public class ListItem {
		string name;
		int value;

		public ListItem(string name, int value) {
			this.name = name;
			this.value = value;
		}

		public string Name {
			get { return name; }
		}

		public int Value {
			get { return value; }
		}

		public override string ToString() {
			return Name;
		}
	}
}
