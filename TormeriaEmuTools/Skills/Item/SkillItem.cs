/*
 * Represents one skill: its ID, a default value, display and edit flags, the category it belongs
 * to and the base abilities it draws on.
 */
using Interface = Tormeria.EmuTools.Interface;

namespace Tormeria.EmuTools.Skills.Item
{
	internal class SkillItem : Interface.Skills.Item.ISkillItem
	{

		public bool Editable = true;
		public bool Show = true;

		public SkillCategory ParentCategory = null;
		
		public int id = 0;
		public int defaultValue = 0;
		public SkillBaseCollection skillBase = new SkillBaseCollection();
		
		public int ID
		{
			get {
				return this.id;
			}
		}
		
		public Interface.Skills.Item.IBaseCollection BaseSkills
		{
			get {
				return this.skillBase;
			}
		}
	}

}
