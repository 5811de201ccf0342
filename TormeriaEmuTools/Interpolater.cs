/*
 * Produces entries at any QL by linear interpolation between two known entries. Setting QLRange
 * stores the entries and rebuilds a text key of their contents, which ToString returns.
 * Interpolate(ql) finds the exact match or the nearest entries below and above ql, stores the
 * result for Value and returns it. The two-entry overload pairs effects and requirements by
 * position and interpolates each value.
 */
using System;
using Tormeria.EmuTools.Interface.Data;

namespace Tormeria.EmuTools {
	public class Interpolater : IInterpolater {
		IItemQLs qlRange = null;
		IItemQL itemValue = null;
		string Key = string.Empty;

		public Interpolater() {
		}

		public IItemQL Interpolate(IItemQL minQL, IItemQL maxQL, int ql) {
			if(ql == minQL.QL) {
				return minQL;
			} else if(ql == maxQL.QL) {
				return maxQL;
			} else {
				// The new entry keeps the lower entry's parent and AOID.
				IItemQL itemQL = new ItemQL(ql, minQL.Parent, minQL.AOID);

				for(int i = 0; i < minQL.Effects.Count(); i++) {
					IEffect effectMin = minQL.Effects[i];
					IEffect effectMax = maxQL.Effects[i];
					// Effects are matched by index, not by ID. If the upper entry has no effect at
					// that index, its indexer yields null and the effect is dropped.
					if(effectMax != null) {
						int value = Interpolate(minQL.QL, effectMin.Value, maxQL.QL, effectMax.Value, ql);
						itemQL.Effects.Add(new Effect(effectMin.ID, value));
					}
				}

				for(int i = 0; i < minQL.Requirements.Count(); i++) {
					IRequirement requirementMin = minQL.Requirements[i];
					IRequirement requirementMax = maxQL.Requirements[i];
					if(requirementMax != null) {
						int value = Interpolate(minQL.QL, requirementMin.Value, maxQL.QL, requirementMax.Value, ql);
						itemQL.Requirements.Add(new Requirement(requirementMin.ID, value, requirementMin.Operator, requirementMin.ChildOperator));
					}
				}

				return itemQL;
			}
		}

		public int Interpolate(int minQL, int minValue, int maxQL, int maxValue, int ql) {
			if(minQL == ql) {
				return minValue;
			} else if(maxQL == ql) {
				return maxValue;
			} else {
				// For example, QL 1 value 10 to QL 100 value 109 at ql 50: slope 99/99 = 1, then 1
				// * 49 + 10 = 59.
				int linearDenominator = maxQL - minQL;
				int linearNumerator = maxValue - minValue;
				double slope = (double) linearNumerator / linearDenominator;
				double valueFloat = slope * (ql - minQL);
				return Round(valueFloat + minValue);
			}
		}
		/// <summary>
		/// Rounds by the first three decimal digits of the magnitude, with halves going away from
		/// zero. So 2.5 gives 3, 2.4999 gives 2, -2.3 gives -2 and -2.7 gives -3.
		/// </summary>
		private int Round(double val) {
		
			double theNumber = val*1000;

			if( val != 0) {
				string theNumberAsString = ((int)Math.Abs(Math.Floor(theNumber))).ToString().PadLeft(3, '0');
				
				int theLast3Digits = int.Parse(theNumberAsString.Substring(theNumberAsString.Length-3));

				if( (theLast3Digits >= 500 && val > 0 ) || ( theLast3Digits < 500 && val < 0) ){
					return (int)Math.Ceiling(val);
				}else{
					return (int)Math.Floor(val);
				}
			}else{
				return 0;			
			}
		}
		
		public IItemQL Interpolate(int ql) {
			itemValue = null;

			if(qlRange == null || qlRange.Count() == 0) {
				return null;
			} else {
				IItemQL min = null;
				IItemQL max = null;

				for(int i = 0; i < qlRange.Count(); i++) {
					IItemQL item = qlRange[i];
					if(item.QL == ql) {
						itemValue = item;
						return Value;
					}
					// The entries arrive sorted by QL, so the last one below ql is the closest
					// below. max keeps the smallest QL above ql.
					if(item.QL < ql) {
						min = item;
					}

					if(item.QL > ql) {
						if(max == null || max.QL > item.QL) {
							max = item;
						}
					}
				}

				itemValue = Interpolate(min, max, ql);
				return Value;
			}
		}

		public IItemQL Value {
			get {
				return itemValue;
			}
		}

		public IItemQLs QLRange {
			set {
				qlRange = value;

				SetKey();
			}
		}

		public override string ToString() {
			return Key;
		}

		/// <summary>
		/// The key holds the entry count, then for each entry its effect and requirement counts and
		/// every ID, value and operator, all joined by |. Ranges with equal contents therefore give
		/// equal keys.
		/// </summary>
		private void SetKey() {
			if(qlRange == null) {
				Key = "null";
				return;
			}
			string key = qlRange.Count().ToString();
			for(int i = 0; i < qlRange.Count(); i++) {
				IItemQL ql = qlRange[i];
				key = key + "|" + ql.Effects.Count().ToString();
				key = key + "|" + ql.Requirements.Count().ToString();

				for(int j = 0; j < ql.Effects.Count(); j++) {
					IEffect effect = ql.Effects[j];
					key = key + "|" + effect.ID.ToString();
					key = key + "|" + effect.Value.ToString();
				}

				for(int j = 0; j < ql.Requirements.Count(); j++) {
					IRequirement requirement = ql.Requirements[j];
					key = key + "|" + requirement.ID.ToString();
					key = key + "|" + requirement.Value.ToString();
					key = key + "|" + requirement.Operator;
					key = key + "|" + requirement.ChildOperator;
				}
			}
			Key = key;
		}
	}
}
