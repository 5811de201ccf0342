/*
 * Holds one breed's id, name, base HP and NP, their per-level and per-skill increments, and its
 * ability list. Breeds.Load writes the public fields directly, and everything else reads them
 * through the read-only IBreed properties.
 */
using Tormeria.EmuTools.Interface.Skills.Breed;
namespace Tormeria.EmuTools.Skills.Breed {
	internal class Breed : IBreed {
		public int id = 0;
		public string name;

		public int baseHp = 0;
		public int baseNp = 0;
		
		public int hpPerLevel = 0;
		public int npPerLevel = 0;

		public int hpPerBodyDevelopment = 0;
		public int npPerNanoPool = 0;

		/// <summary>
		/// Breeds.Load adds abilities by casting Abilities back to BreedAbilityCollection, so this
		/// field must keep that concrete type.
		/// </summary>
		private BreedAbilityCollection abilities = new BreedAbilityCollection();

		#region Properties

		public int BaseHp {
			get {
				return this.baseHp;
			}
		}

		public int HpPerBodyDevelopment {
			get {
				return this.hpPerBodyDevelopment;
			}
		}

		public int ID {
			get {
				return this.id;
			}
		}

		public int BaseNp {
			get {
				return this.baseNp;
			}
		}

		public int NpPerLevel {
			get {
				return this.npPerLevel;
			}
		}

		public string Name {
			get {
				return this.name;
			}
		}

		public int HpPerLevel {
			get {
				return this.hpPerLevel;
			}
		}

		public IBreedAbilityCollection Abilities {
			get {
				return this.abilities;
			}
		}

		public int NpPerNanoPool {
			get {
				return this.npPerNanoPool;
			}
		}

		#endregion
	}
}
