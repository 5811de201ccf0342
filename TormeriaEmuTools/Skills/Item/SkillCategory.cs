/*
 * Groups skills under an ID and a name, and announces each added skill to its subscribers.
 */
using System;
using System.Collections;

namespace Tormeria.EmuTools.Skills.Item
{

	//Skill Group
	internal class SkillCategory : Tormeria.EmuTools.Interface.Skills.Item.ISkillCategory
	{

		public bool Editable = true;
		
		public int id = 0;
		public string name = string.Empty;
		private ArrayList Skills = new ArrayList();
		private EventHandler OnAddEvent = null;
		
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

		/// <summary>
		/// Links the skill back to this category, then raises OnAdd with the skill as sender. The
		/// category collection relies on this event to index skills that are added after the
		/// category itself. The same skill added twice is stored twice.
		/// </summary>
		public void Add(SkillItem skill)
		{
			this.Skills.Add(skill);
			skill.ParentCategory = this;

			if(OnAddEvent != null)
			{
				OnAddEvent(skill, new EventArgs());
			}
		}
		
		public Tormeria.EmuTools.Interface.Skills.Item.ISkillItem this[int index]
		{
			get {
				return (Tormeria.EmuTools.Interface.Skills.Item.ISkillItem)this.Skills[index];
			}
		}
		
		public int Count
		{
			get {
				return this.Skills.Count;
			}
		}
		
		public int ID
		{
			get {
				return this.id;
			}
		}
		
		public string Name
		{
			get {
				return this.name;
			}
		}
		


		
		
	}


}
