/*
 * Keeps a skill's base-ability entries in insertion order and only ever adds to them. The indexer
 * casts each stored object back to its interface.
 */
using System.Collections;
using Interface = Tormeria.EmuTools.Interface;

namespace Tormeria.EmuTools.Skills.Item
{
	internal class SkillBaseCollection : Interface.Skills.Item.IBaseCollection
	{
		private ArrayList baseSkills = new ArrayList();
		
		public SkillBaseCollection()
		{
		}
		
		public void Add(SkillBase value)
		{
			this.baseSkills.Add(value);
		}
		
		public Interface.Skills.Item.IBase this[int index]
		{
			get {
				return (Interface.Skills.Item.IBase)this.baseSkills[index];
			}
		}
		
		public int Count
		{
			get {
				return this.baseSkills.Count;
			}
		}
		
	}

}
