/*
 * Holds one profession's skill cost table, its title-level HP/NP increases, an ID and a name.
 * Loading code fills the public fields directly, and the interface properties expose them
 * read-only as interface types.
 */
using System;
using Tormeria.EmuTools.Interface.Skills.Profession;

namespace Tormeria.EmuTools.Skills.Profession
{
	/// <summary>
	/// Summary description for ProfessionSkill.
	/// </summary>
	internal class ProfessionSkill : IProfessionSkill
	{
		#region IProfessionSkill Members
		public SkillCostCollection skillCosts = new SkillCostCollection();
		public TitleLevelIncreaseCollection titleLevels = new TitleLevelIncreaseCollection();
		public int id = 0;
		public string name = String.Empty;

		public ISkillCostCollection SkillCosts
		{
			get
			{
				return skillCosts;
			}
		}

		public ITitleLevelIncreaseCollection TitleLevels
		{
			get
			{
				return titleLevels;
			}
		}

		public int ID
		{
			get
			{
				return id;
			}
		}

		public string Name
		{
			get
			{
				return name;
			}
		}
		#endregion
	}
}
