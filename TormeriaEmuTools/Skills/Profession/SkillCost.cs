/*
 * SkillCost pairs a skill ID with a double cost. SkillCostCollection stores these in a Hashtable
 * keyed by SkillID, so the indexer finds a cost by skill ID. Entries are added through add and
 * read through the ISkillCostCollection members.
 */
using System.Collections;
using Tormeria.EmuTools.Interface.Skills.Profession;

namespace Tormeria.EmuTools.Skills.Profession
{
    #region SkillCost
    /// <summary>
    /// Summary description for SkillCost.
    /// </summary>
    internal class SkillCost : ISkillCost
    {
        public double cost;
        public int skillID;

        #region ISkillCost Members

        public double Cost
        {
            get { return cost; }
        }

        public int SkillID
        {
            get { return skillID; }
        }

        #endregion
    }
    #endregion

    #region SkillCostCollection
    /// <summary>
    /// Summary description for SkillCostCollection.
    /// </summary>
    internal class SkillCostCollection : ISkillCostCollection
    {
        #region Variables declaration

        private Hashtable SkillCosts = new Hashtable();

        #endregion

        #region Public methods

        public void add(SkillCost value)
        {
            // Hashtable.Add throws ArgumentException if the same SkillID is added twice.
            SkillCosts.Add(value.SkillID, value);
        }

        #endregion

        #region ISkillCostCollection Members

        public ISkillCost this[int SkillID]
        {
            get
            {
                // Hashtable returns null for an absent key, so an unknown SkillID yields null
                // instead of throwing.
                return (ISkillCost)SkillCosts[SkillID];
            }
        }

        public int Count
        {
            get
            {
                return SkillCosts.Count;
            }
        }

        #endregion
    }
    #endregion
}
