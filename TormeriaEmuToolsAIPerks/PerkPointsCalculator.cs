/*
 * Holds the chosen perks as a Hashtable from perk name to the ItemQLs taken, together with the
 * total perk points. SetLevel raises OnPointsChange only when the total really changes.
 */
using System;
using System.Collections;

namespace Tormeria.EmuTools.AIPerks
{
	class PerkPointsCalculator
	{
		#region Events
		public event EventHandler OnPointsChange;
		#endregion
		public Hashtable Perks = new Hashtable();
		#region PointsCalculator
		int points =0;
		public PerkPointsCalculator()
		{
			
		}
		public int Points
		{
			get
			{
				return points;
			}
		}
		public void SetLevel(int level)
		{
			if(level != points)
			{
				points = level;
				if(OnPointsChange != null)
					OnPointsChange(this, new EventArgs());
			}
		}
		
		public int PointsUsed
		{
			get
			{
				int usedPoints = 0;
				// Each taken QL costs one point; for example, perks with 3 and 2 QLs taken give 5.
				foreach(ItemQLs itemQLs in Perks.Values )
				{
					usedPoints += itemQLs.Count();
				}
				return usedPoints;
			}
		}

		#endregion
	}
}
