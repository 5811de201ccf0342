/*
 * Indexes one breed's abilities twice, by name in a Hashtable and by id in a SortedList. Add
 * writes to both so they stay the same size, and either indexer returns null for an unknown key.
 */
using System;
using System.Collections;
using Tormeria.EmuTools.Interface.Skills.Breed;
namespace Tormeria.EmuTools.Skills.Breed {
	internal class BreedAbilityCollection : IBreedAbilityCollection {
		private Hashtable NamedAbilities = new Hashtable();
		private SortedList Abilities = new SortedList();

		public void Clear() {
			this.NamedAbilities.Clear();
			this.Abilities.Clear();
		}

		/// <summary>
		/// Hashtable.Add and SortedList.Add both throw on a duplicate key, so names and ids must
		/// each be unique.
		/// </summary>
		public void Add(BreedAbility ability) {
			this.NamedAbilities.Add(ability.name, ability);
			this.Abilities.Add(ability.id, ability);
		}

		public IBreedAbility this [string Name] {
			get {
				return (IBreedAbility)this.NamedAbilities[Name];
			}
		}

		public IBreedAbility this [int ID] {
			get {
				return (IBreedAbility)this.Abilities[ID];
			}
		}

		public int Count {
			get {
				return this.Abilities.Count;
			}
		}

		public string[] GetNames() {
			string[] names = new string[this.NamedAbilities.Count];
			this.NamedAbilities.Keys.CopyTo(names,0);
			return names;
		}

		/// <summary>
		/// Ids come back in ascending order because SortedList keeps its keys sorted, while
		/// GetNames follows the Hashtable's order.
		/// </summary>
		public int[] GetIDs() {
			int[] ids = new int[this.Abilities.Count];
			this.Abilities.Keys.CopyTo(ids,0);
			return ids;
		}
	}
}
