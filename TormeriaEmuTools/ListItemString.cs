/*
 * Pairs a display name with a value. ToString returns the name, so anything shown through ToString
 * displays the name.
 */
namespace Tormeria.EmuTools {
	public class ListItemString {
		string name;
		string value;

		public ListItemString(string name, string value) {
			Name = name;
			Value = value;
		}

		public string Name {
			get { return name; }
			set { name = value; }
		}

		public string Value {
			get { return value; }
			set { this.value = value; }
		}

		public override string ToString() {
			return Name;
		}
	}
}
