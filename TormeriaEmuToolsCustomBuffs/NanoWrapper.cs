/*
 * Sorts a nano by the types of its on-use entries, then gathers the effects and sums the NCU that
 * apply to a caster or to a recipient. The predicates read the wrapped NanoData's OnUse
 * collection, which is looked up by on-use type. GetEffects and GetNCU test the same cases in the
 * same order, so a nano is handled by the first branch it matches. A nano matching no branch
 * yields an empty Effects and zero NCU.
 */
using System;
using System.Linq;
using Tormeria.EmuTools.Data.Nano;

namespace Tormeria.EmuTools.CustomBuffs
{
    class NanoWrapper
    {
        /// <summary>
        /// The nano being sorted. Every method reads its OnUse entries, and GetNCU also reads its
        /// own NCU.
        /// </summary>
        private NanoData _NanoData;

        public NanoWrapper(NanoData nanoData)
        {
            _NanoData = nanoData;
        }

        /// <summary>
        /// True when every on-use entry is SelfModify or SelfCastNano. A nano with no entries also
        /// returns true, because the loop never reaches a return false.
        /// </summary>
        public bool IsSelfOnly()
        {
            foreach (OnUse oUse in _NanoData.OnUse.Values)
            {
                if (oUse.Type != OnUse.eOnUseTypes.SelfModify && oUse.Type != OnUse.eOnUseTypes.SelfCastNano)
                     return false;
            }

            return true;
        }

        /// <summary>
        /// Same test as IsSelfOnly, but for the two target types. With no entries it also returns
        /// true, so an empty nano takes the first branch of GetEffects and GetNCU and yields
        /// nothing.
        /// </summary>
        public bool IsCastableOnPerson()
        {
            foreach (OnUse oUse in _NanoData.OnUse.Values)
            {
                if (oUse.Type != OnUse.eOnUseTypes.TargetCastNano && oUse.Type != OnUse.eOnUseTypes.TargetModify)
                    return false;
            }

            return true;
        }

        /// <summary>
        /// True only when the nano-level NCU is above zero.
        /// </summary>
        public bool HasCastableNCU()
        {
            return (_NanoData.NCU > 0);
        }

        /// <summary>
        /// This check, its three siblings and HostileArea each require exactly one entry, of that
        /// type. A nano that mixes TeamNanoAll with a self entry fails them.
        /// </summary>
        public bool TeamCastAll()
        {
            return (_NanoData.OnUse.Count == 1 && _NanoData.OnUse.ContainsKey(OnUse.eOnUseTypes.TeamNanoAll));
        }

        public bool AreaCastAll()
        {
            return (_NanoData.OnUse.Count == 1 && _NanoData.OnUse.ContainsKey(OnUse.eOnUseTypes.AreaNanoAll));
        }

        public bool TeamCastNotSelf()
        {
            return (_NanoData.OnUse.Count == 1 && _NanoData.OnUse.ContainsKey(OnUse.eOnUseTypes.TeamNanoNotSelf));
        }

        public bool AreaCastNotSelf()
        {
            return (_NanoData.OnUse.Count == 1 && _NanoData.OnUse.ContainsKey(OnUse.eOnUseTypes.AreaNanoNotSelf));
        }

        public bool HostileArea()
        {
            return (_NanoData.OnUse.Count == 1 && _NanoData.OnUse.ContainsKey(OnUse.eOnUseTypes.HostileArea));
        }

        /// <summary>
        /// True when at least one target entry and at least one self entry exist. Other entry types
        /// are ignored, so a nano with self, target and team entries still qualifies.
        /// </summary>
        public bool SelfAndTarget()
        {
            bool hasTarget = false, hasSelf = false;
            foreach (OnUse oUse in _NanoData.OnUse.Values)
            {
                if (oUse.Type == OnUse.eOnUseTypes.TargetCastNano ||
                    oUse.Type == OnUse.eOnUseTypes.TargetModify)
                {
                    hasTarget = true;
                }

                if (oUse.Type == OnUse.eOnUseTypes.SelfModify ||
                    oUse.Type == OnUse.eOnUseTypes.SelfCastNano)
                {
                    hasSelf = true;
                }
            }

            return ((hasTarget) ? hasSelf : false);
        }

        /// <summary>
        /// Like SelfAndTarget, but pairs self entries with TeamNanoNotSelf. TeamNanoAll does not
        /// count as a team entry here.
        /// </summary>
        public bool SelfAndTeam()
        {
            bool hasSelf = false, hasTeam = false;
            foreach (OnUse oUse in _NanoData.OnUse.Values)
            {
                if (oUse.Type == OnUse.eOnUseTypes.SelfModify  ||
                    oUse.Type == OnUse.eOnUseTypes.SelfCastNano)
                {
                    hasSelf = true;
                }

                if (oUse.Type == OnUse.eOnUseTypes.TeamNanoNotSelf)
                {
                    hasTeam = true;
                }
            }

            return ((hasTeam) ? hasSelf : false);
        }

        /// <summary>
        /// Builds a new Effects from the statistics of the entries that apply. The caster flag
        /// matters only in the mixed self-and-target case; area and team nanos give the same list
        /// either way.
        /// </summary>
        public Effects GetEffects(bool caster)
        {
            Effects retVal = new Effects();
            
            // Tested first: a nano whose entries are all self or all target gives every statistic
            // to both caster and recipient.
            if (IsCastableOnPerson() || IsSelfOnly())
            {
                foreach (OnUse oUse in _NanoData.OnUse.Values)
                {
                    for (int i = 0; i < oUse.Statistics.Count(); i++)
                    {
                        Interface.Data.IEffect effect = oUse.Statistics[i];
                        retVal.Add(effect);
                    }
                }
            }
            else if (SelfAndTarget())
            {
                foreach (OnUse oUse in _NanoData.OnUse.Values)
                {
                    // For a mixed nano the caster gets the self entries and a recipient the target
                    // entries. For example, SelfModify plus TargetCastNano splits into two
                    // separate lists.
                    if ((caster && (oUse.Type == OnUse.eOnUseTypes.SelfCastNano ||
                        oUse.Type == OnUse.eOnUseTypes.SelfModify)) || 
                        (!caster && (oUse.Type == OnUse.eOnUseTypes.TargetModify || oUse.Type == OnUse.eOnUseTypes.TargetCastNano)))
                    {
                        for (int i = 0; i < oUse.Statistics.Count(); i++)
                        {
                            Interface.Data.IEffect effect = oUse.Statistics[i];
                            retVal.Add(effect);
                        }
                    }
                }
            }
            else if (AreaCastAll())
            {
                // AreaCastAll allows only one entry, so this type filter matches that single
                // entry.
                foreach (OnUse oUse in _NanoData.OnUse.Values)
                {
                    if (oUse.Type == OnUse.eOnUseTypes.AreaNanoAll)
                    {
                        for (int i = 0; i < oUse.Statistics.Count(); i++)
                        {
                            Interface.Data.IEffect effect = oUse.Statistics[i];
                            retVal.Add(effect);
                        }
                    }
                }
            }
            else if (TeamCastAll())
            {
                // TeamCastAll means a single TeamNanoAll entry, so adding all entries adds just
                // that one.
                foreach (OnUse oUse in _NanoData.OnUse.Values)
                {
                    for (int i = 0; i < oUse.Statistics.Count(); i++)
                    {
                        Interface.Data.IEffect effect = oUse.Statistics[i];
                        retVal.Add(effect);
                    }
                }
            }

            return retVal;
        }

        /// <summary>
        /// Sums NCU across the same branches as GetEffects. An NCU of 999 counts as 0 wherever it
        /// appears.
        /// </summary>
        public int GetNCU(bool caster)
        {
            int retVal = 0;

            if (IsCastableOnPerson() || IsSelfOnly())
            {
                foreach (OnUse oUse in _NanoData.OnUse.Values)
                {
                    retVal += (oUse.NCU == 999) ? 0 : oUse.NCU;
                }
            }
            else if (SelfAndTarget())
            {
                foreach (OnUse oUse in _NanoData.OnUse.Values)
                {
                    if ((caster && (oUse.Type == OnUse.eOnUseTypes.SelfCastNano ||
                        oUse.Type == OnUse.eOnUseTypes.SelfModify)) || 
                        (!caster && (oUse.Type == OnUse.eOnUseTypes.TargetModify || oUse.Type == OnUse.eOnUseTypes.TargetCastNano)))
                    {
                        retVal += (oUse.NCU == 999) ? 0 : oUse.NCU;
                    }
                }
            }
            else if (AreaCastAll())
            {
                //First get all caster items
                if(caster)         
                    retVal = (_NanoData.NCU == 999) ? 0 : _NanoData.NCU;

                // Entry NCU is added on top of the caster's nano-level NCU set above. With a nano
                // NCU of 20 and an AreaNanoAll entry of 10, the caster gets 30 and a recipient 10;
                // with a nano NCU of 999 the caster gets 10.
                foreach (OnUse oUse in _NanoData.OnUse.Values)
                {
                    if ((oUse.Type == OnUse.eOnUseTypes.AreaNanoAll))
                    {
                        retVal += (oUse.NCU == 999) ? 0 : oUse.NCU;
                    }
                }
            }
            else if (TeamCastAll())
            {
                // As in the area branch, the caster starts from the nano-level NCU and a recipient
                // starts from 0.
                if(caster)         
                    retVal = (_NanoData.NCU == 999) ? 0 : _NanoData.NCU;

                foreach (OnUse oUse in _NanoData.OnUse.Values)
                {
                    if(oUse.Type == OnUse.eOnUseTypes.TeamNanoAll)
                    {
                        retVal += (oUse.NCU == 999) ? 0 : oUse.NCU;
                    }
                }
            }

            // Stays 0 when no branch matched, for example with a lone HostileArea or
            // AreaNanoNotSelf entry.
            return retVal;
        }
    }
}
