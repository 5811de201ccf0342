/*
 * Holds one title level's IP and start-level settings plus its skill cap rows, and picks the row
 * that applies to a skill cost.
 */
using System.Collections;
using Tormeria.EmuTools.Interface.Skills.Title;

namespace Tormeria.EmuTools.Skills.Title
{
	/// <summary>
	/// Summary description for TitleLevel.
	/// </summary>
	internal class TitleLevelClass : ITitleLevel
	{
		public int		ipPerLevel = 0;
		public int		titleLevel = 0;
		public int		skillCapFromLevel = 0;
		public int		startLevel = 0;

		/// <summary>
		/// Rows keep the order they were added in, which is the order GetForCost searches.
		/// </summary>
		ArrayList SkillMaps = new ArrayList();

		public TitleLevelClass()
		{

		}

		public void Add(SkillTitleMap skillMap)
		{
			SkillMaps.Add( skillMap );
		}

		public int		IPPerLevel {
			get { return ipPerLevel;	}
		}

		public ISkillTitleMap this[int index] {
			get {return (ISkillTitleMap)SkillMaps[index]; }
		}

		public int Count {
			get { return SkillMaps.Count; }
		}

		public int		TitleLevel {
			get { return titleLevel;	}
		}

		/// <summary>
		/// Returns the first row whose MaxCost is at least the cost; rows 1.0, 2.5, 4.0 give the
		/// 2.5 row for a cost of 2.0. A cost above every row gets the last row, so at least one row
		/// must exist.
		/// </summary>
		public ISkillTitleMap GetForCost(double skillCost)
		{
			foreach (SkillTitleMap stm in SkillMaps ) {
				if ( skillCost <= stm.MaxCost )
					return stm;
			}

			return this[ Count-1 ];
		}

		public int		SkillCapFromLevel {
			get { return skillCapFromLevel; }
		}

		public int		StartLevel {
			get { return  startLevel; }
		}
	} // End Class

} // End Namespace
