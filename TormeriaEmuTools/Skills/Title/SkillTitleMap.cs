/*
 * Holds one skill cap row of a title level: the highest skill cost it covers, the maximum skill
 * value and the increase per level.
 */
using Tormeria.EmuTools.Interface.Skills.Title;

namespace Tormeria.EmuTools.Skills.Title
{
	/// <summary>
	/// Summary description for SkillTitleMap.
	/// </summary>
	internal class SkillTitleMap : ISkillTitleMap
	{
		public int		MaxValue {
			get { return maxValue; }
		}

		public double	MaxCost {
			get { return maxCost; }
		}

		public int		IncreasePerLevel {
			get { return increasePerLevel; }
		}

		/// <summary>
		/// These public fields are set directly by the title file loader; the properties above only
		/// read them.
		/// </summary>
		public int		maxValue = 0;
		public double	maxCost = 0;
		public int		increasePerLevel = 0;

		public SkillTitleMap()
		{

		}

	} // End Class

} // End Namespace
