/*
 * Loads every breed and its abilities from an XML file, then serves them by name or by numeric id.
 * Each child element of the document root becomes a Breed built from its attributes, and each
 * child of that element becomes one BreedAbility in that breed's collection. Like
 * BreedAbilityCollection, it keeps a name Hashtable and an id SortedList side by side, and Add
 * fills both together. Load must run before any lookup. It clears both maps first, so calling it
 * again replaces the earlier contents rather than merging with them.
 */
using System;
using Tormeria.EmuTools.Interface.Skills.Breed;
using System.Collections;
using System.Xml;
using AODB.Utilities;
namespace Tormeria.EmuTools.Skills.Breed {
	internal class Breeds : IBreedCollection {
		private string BreedFile;
		private Hashtable NamedBreeds = new Hashtable();
		private SortedList BreedList = new SortedList();

		public Breeds(string breedFile) {
			this.BreedFile = breedFile;
		}

		public void Load() {
			Lookup lookup = new Lookup();
			this.NamedBreeds.Clear();
			this.BreedList.Clear();
			XmlDocument xml = new XmlDocument();
			xml.Load(this.BreedFile);
			Breed breed;
			BreedAbility ability;
			// If an attribute is missing, the attribute indexer returns null and reading InnerText
			// throws. A non-numeric value makes int.Parse throw.
			foreach (XmlNode breedNode in xml.DocumentElement.ChildNodes) {
				breed = new Breed();
				breed.name = breedNode.Attributes["name"].InnerText;
				breed.id = int.Parse(breedNode.Attributes["value"].InnerText);
				breed.baseHp = int.Parse(breedNode.Attributes["basehp"].InnerText);
				breed.baseNp = int.Parse(breedNode.Attributes["basen"].InnerText);
				breed.hpPerLevel = int.Parse(breedNode.Attributes["hpm"].InnerText);
				breed.npPerLevel = int.Parse(breedNode.Attributes["npm"].InnerText);
				breed.hpPerBodyDevelopment = int.Parse(breedNode.Attributes["bd"].InnerText);
				breed.npPerNanoPool = int.Parse(breedNode.Attributes["np"].InnerText);
				// The breed is registered before its abilities are read, so an exception in a
				// later ability leaves a partly filled breed in both maps.
				this.Add(breed);
				foreach (XmlNode abilityNode in breedNode.ChildNodes) {
					ability = new BreedAbility();
					ability.name = abilityNode.Attributes["name"].InnerText;
					// An ability element without an id attribute gets its id from
					// Lookup.AttributeNum of its name.
					if (abilityNode.Attributes["id"] == null) {
						ability.id = lookup.AttributeNum(ability.name);
					} else {
						ability.id = int.Parse(abilityNode.Attributes["id"].InnerText);
					}
					ability.ipCostPerLevel = int.Parse(abilityNode.Attributes["cost"].InnerText);
					ability.startValue = int.Parse(abilityNode.Attributes["start"].InnerText);
					ability.pre200Increment = int.Parse(abilityNode.Attributes["inc200pre"].InnerText);
					ability.post200Increment = int.Parse(abilityNode.Attributes["inc200"].InnerText);
					ability.pre200Cap = int.Parse(abilityNode.Attributes["pre200cap"].InnerText);
					ability.post200Cap = int.Parse(abilityNode.Attributes["post200cap"].InnerText);

					((BreedAbilityCollection)breed.Abilities).Add(ability);
				}
			}
		}

		public void Add(Breed breed) {
			this.NamedBreeds.Add(breed.Name,breed);
			this.BreedList.Add(breed.ID,breed);
		}

		public IBreed this [string Name] {
			get {
				return (IBreed)this.NamedBreeds[Name];
			}
		}

		public IBreed this [int ID] {
			get {
				return (IBreed)this.BreedList[ID];
			}
		}

		public int Count {
			get {
				return this.BreedList.Count;
			}
		}

		public string[] GetNames() {
			// The array is sized by Count, which is the id list's size; this matches the name map
			// only because Add grows both together.
			string[] names = new string[this.Count];
			this.NamedBreeds.Keys.CopyTo(names,0);
			return names;
		}

		public int[] GetIDs() {
			int[] ids = new int[this.Count];
			this.BreedList.Keys.CopyTo(ids,0);
			return ids;
		}
	}
}
