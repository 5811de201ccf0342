/*
 * Holds one requirement: an ID, an integer value, an operator and a child operator, all fixed at
 * construction.
 */
using Tormeria.EmuTools.Interface.Data;

namespace Tormeria.EmuTools {
	public class Requirement : IRequirement {
		private string childOperator;
		private int value;
		private int id;
		private string oper;

		private string _Target = string.Empty;

		public Requirement(int id, int value, string Oper, string childOperator) {
			this.id = id;
			this.value = value;
			this.oper = Oper;
			this.childOperator = childOperator;
		}

		/// <summary>
		/// Also sets Target, which stays empty when the shorter constructor is used.
		/// </summary>
		public Requirement(int id, int value, string Oper, string childOperator, string target) : this(id, value, Oper, childOperator) {
			_Target = target;
		}

		public string Target {
			get { return _Target; }
		}

		public string ChildOperator {
			get { return childOperator; }
		}

		public int Value {
			get { return value; }
		}

		public string Operator {
			get { return oper; }
		}

		public int ID {
			get { return id; }
		}
	}
}
