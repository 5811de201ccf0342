/*
 * Holds one quality level of an item: its QL, parent, AOID, effects and requirements.
 */
using Tormeria.EmuTools.Interface.Data;

namespace Tormeria.EmuTools {
	public class ItemQL : IItemQL {
		protected int ql;
		private object parent;
		private IRequirements requirements = new Requirements();
		private IEffects effects = new Effects();
		private int _aoid = 0;
		/// <summary>
		/// Link marks an entry whose AOID matches the first entry of another item.
		/// DataItems.ParseLinkIDs uses it to chain items.
		/// </summary>
		private bool _link = false;

		public ItemQL(int ql, object parent, int aoid) {
			this.ql = ql;
			this.parent = parent;
			_aoid = aoid;
		}

		public int AOID {
			get { return _aoid; }
			set { _aoid = value; }
		}

		public bool Link {
			get { return _link; }
			set { _link = value; }
		}

		public IRequirements Requirements {
			get { return requirements; }
		}

		public IEffects Effects {
			get { return effects; }
		}

		public int QL {
			get { return ql; }
			set { ql = value; }
		}

		public object Parent {
			get { return parent; }
		}
	}
}
