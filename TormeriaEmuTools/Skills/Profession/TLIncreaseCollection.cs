/*
 * Stores the HP and NP gains for each title level in a SortedList keyed by level. Add builds a
 * TitleLevelIncrease from the two numbers, and the indexer returns it by level.
 */
using System.Collections;
using Tormeria.EmuTools.Interface.Skills.Profession;

namespace Tormeria.EmuTools.Skills.Profession
{
	#region TLIncrease
	/// <summary>
	/// Summary description for TitleLevelIncrease.
	/// </summary>
	internal class TitleLevelIncrease : ITitleLevelIncrease
	{
		public int HP;

		public int NP;

		/// <summary>
		/// The lowercase properties return the uppercase fields set by Add.
		/// </summary>
		public int hp
		{ 
			get 
			{
				return HP;
			}
		}

		public int np	
		{ 
			get 
			{
				return NP;
			}
		}

	}
	#endregion
	
	#region TLIncreaseCollection
	/// <summary>
	/// Summary description for TitleLevelIncreaseCollection.
	/// </summary>
	internal class TitleLevelIncreaseCollection : ITitleLevelIncreaseCollection
	{
		#region Variables declaration

		private SortedList levels = new SortedList();

		#endregion

		#region Public methods

		public void Add(int level, int hp, int np)
		{
			TitleLevelIncrease increase =	new TitleLevelIncrease();
			
			increase.HP = hp;
			increase.NP = np;

			// SortedList.Add throws ArgumentException if the same level is added twice.
			levels.Add(level, increase);
		}
		
		#endregion

		#region Public properties
		
		public int Count
		{
			get
			{
				return levels.Count;
			}	
		}

		public ITitleLevelIncrease this[int titleLevel]
		{
			get
			{
				// A level that was never added yields null, because the SortedList indexer returns
				// null for an absent key.
				return (ITitleLevelIncrease)this.levels[titleLevel];
			}
		}
		
		#endregion
	}
	#endregion
}
