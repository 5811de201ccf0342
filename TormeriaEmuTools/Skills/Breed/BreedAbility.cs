/*
 * Holds one breed ability's id, name, start value, IP cost per level, and its pre-200 and post-200
 * increments and caps. Breeds.Load sets the public fields from one ability element's attributes,
 * and readers use the IBreedAbility properties.
 */
using Tormeria.EmuTools.Interface.Skills.Breed;
namespace Tormeria.EmuTools.Skills.Breed {
	internal class BreedAbility : IBreedAbility {
		public int post200Increment = 0;
		public int pre200Increment = 0;

		/// <summary>
		/// This is the key in BreedAbilityCollection's id list, so it must be unique within one
		/// breed.
		/// </summary>
		public int id;
		public int post200Cap = 0;
		public int pre200Cap = 0;

		public string name;
		public int startValue = 0;
		public int ipCostPerLevel = 0;
		
		public int Post200Increment {
			get {
				return this.post200Increment;
			}
		}

		public int Pre200Increment {
			get {
				return this.pre200Increment;
			}
		}

		public int ID {
			get {
				return this.id;
			}
		}

		public int Post200cap {
			get {
				return this.post200Cap;
			}
		}

		public string Name {
			get {
				return this.name;
			}
		}

		public int Pre200cap {
			get {
				return this.pre200Cap;
			}
		}

		public int StartValue {
			get {
				return this.startValue;
			}
		}

		public int IPCostPerLevel {
			get {
				return this.ipCostPerLevel;
			}
		}

	}
}
