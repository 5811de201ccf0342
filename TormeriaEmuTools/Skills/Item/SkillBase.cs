/*
 * Holds one base-ability contribution to a skill: an ability ID, which is -1 until set, and a
 * percentage, which is 0 until set.
 */
using Interface = Tormeria.EmuTools.Interface;

namespace Tormeria.EmuTools.Skills.Item
{
	internal class SkillBase : Interface.Skills.Item.IBase
	{
		
		public int percentage = 0;
		public int skillID = -1;

		public SkillBase()
		{
		}
		
		public int Percentage
		{
			get {
				return this.percentage;
			}
			set {
				this.percentage = value;
			}
		}
		
		public int SkillID
		{
			get {
				return this.skillID;
			}
			set {
				this.skillID = value;
			}
		}
	}

}
