/*
 * Reports total and used IP, and computes IP from cost, level and start point.
 */
namespace Tormeria.EmuTools.Skills.Character
{
	interface IIPManager
	{
		int TotalIP
		{
			get;
		}

		int UsedIP
		{
			get;
		}

		int		CalcIP(double cost, int level, int startFrom);
		int		CalcIPAlt(double cost, int level, int startFrom, int lvlInc);
	}

}
