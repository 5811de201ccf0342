/*
 * Indexes skill categories by ID and by name, and relays every skill they contain to its own OnAdd
 * subscribers.
 */
using System;
using System.Collections;
using Interface = Tormeria.EmuTools.Interface;

namespace Tormeria.EmuTools.Skills.Item
{

	//Maintains -ALL- skills
	internal class SkillCategoryCollection : Interface.Skills.Item.ISkillCategoryCollection
	{
		private SortedList categoriesByID = new SortedList();
		private Hashtable categoriesByName = new Hashtable();
		private EventHandler OnAddEvent = null;
		private EventHandler OnRemoveEvent = null;

		
		public event EventHandler OnAdd
		{
			add
			{
				OnAddEvent +=value;
			}
			remove
			{
				OnAddEvent -=value;
			}
		}
		
		public event EventHandler OnRemove
		{
			add
			{
				this.OnRemoveEvent +=value;
			}
			remove
			{
				this.OnRemoveEvent -=value;
			}
		}

		/// <summary>
		/// A duplicate ID or name makes SortedList.Add or Hashtable.Add throw. Skills already in
		/// the category are announced at once, and later additions arrive through the subscribed
		/// handler.
		/// </summary>
		public void Add(SkillCategory skillCategory)
		{
			this.categoriesByID.Add(skillCategory.id, skillCategory);
			this.categoriesByName.Add(skillCategory.name, skillCategory);
			skillCategory.OnAdd +=new EventHandler(skillCategory_OnAdd);

			if(OnAddEvent != null)
			{
				for(int i=0; i < skillCategory.Count; i++) { 
					OnAddEvent(skillCategory[i], new EventArgs());
				}
			}

		}
		
		/// <summary>
		/// Both indexers return null for an unknown key.
		/// </summary>
		public Interface.Skills.Item.ISkillCategory this[string name]
		{
			get {
				return (Interface.Skills.Item.ISkillCategory)this.categoriesByName[name];
			}
		}
		
		public Interface.Skills.Item.ISkillCategory this[int ID]
		{
			get {
				return (Interface.Skills.Item.ISkillCategory)this.categoriesByID[ID];
			}
		}
		
	
		public int Count
		{
			get {
				return this.categoriesByID.Count;
			}
		}

		private void skillCategory_OnAdd(object sender, EventArgs e)
		{
			if(OnAddEvent != null)
			{
				OnAddEvent(sender, e);
			}
		}
		
		/// <summary>
		/// IDs come out in ascending order because SortedList keeps its keys sorted.
		/// </summary>
		public int[] GetIDs()
		{
			int[] ids;
			ids = new int[this.categoriesByID.Count];
			this.categoriesByID.Keys.CopyTo(ids, 0);
			
			return ids;
		}

	}

}
