/*
 * Turns a character level into a number of perk points and counts the points spent, one for each
 * level held in each entry of Perks. SetLevel raises OnPointsChange only when the total actually
 * changes.
 */
using System;
using System.Collections;

namespace Tormeria.EmuTools.Perks
{
	internal class PerkPointsCalculator
	{
        #region Variables

        public event EventHandler OnPointsChange = null;

        #endregion

        #region Properties

        public int Points
        {
            get { return points; }
        }

        /// <summary>
        /// Maps a perk name to the ItemQLs of its taken levels; PointsUsed sums their counts.
        /// </summary>
        public Hashtable Perks = new Hashtable();

        public int PointsUsed
        {
            get
            {
                int used = 0;
                foreach (ItemQLs qls in Perks.Values)
                    used += qls.Count();

                return used;
            }
        }

        private int points = 0;
		#endregion

		#region Methods
		/// <summary>
		/// Below 10 gives 0, 10 to 200 gives a tenth rounded down, and above 200 adds one per
		/// level: 155 gives 15, 200 gives 20, 215 gives 35.
		/// </summary>
		public void SetLevel(int level)
        {
            int newPoints = 0;
            if (level < 10)
                newPoints = 0;
            else if (level < 201)
                newPoints = (int)Math.Floor(level / 10.0);
            else
                newPoints = 20 + (level - 200);

            if (newPoints != points)
            {
                points = newPoints;
                if (OnPointsChange != null)
                    OnPointsChange(this, new EventArgs());
            }
        }
        #endregion



    }
}
