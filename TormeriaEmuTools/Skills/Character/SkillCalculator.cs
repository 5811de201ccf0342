/*
 * Computes one skill's value, caps and IP cost for a character. Its buff scheme matches the
 * ability calculator: "Start" holds the skill's default value, "Base" the points bought with IP,
 * "TrickleDown" a bonus derived from linked abilities, and other buffs add on top. The cap on Base
 * is the lowest of three limits: the current title's cap, a limit from the linked abilities'
 * values, and a level-based climb through the title tables. Recalc needs breed, profession, level
 * and ID all set. The Profession and Breed setters store the number without recalculating.
 */
using System;
using Tormeria.EmuTools.Skills;
using Tormeria.EmuTools.Interface.Skills.Title;
using Tormeria.EmuTools.Interface.Skills.Profession;
using Tormeria.EmuTools.Interface.Skills.Item;
using Tormeria.EmuTools.Skills.Item;
using Tormeria.EmuTools.Addin.Config;

namespace Tormeria.EmuTools.Skills.Character
{
    class SkillCalculator : Interface.Skills.Character.ICharacterSkill, ICharacterDetails, IIPCost
    {
        private int level = 0;
        private int profession = 0;
        private int breed = 0;
        /// <summary>
        /// -1 means no skill chosen; an ID of 0 or less also gives a default value of 0.
        /// </summary>
        private int id = -1;
        private int value = 0;
        private int ipCost = 0;
        private int oldIpCost = 0;
        private CharacterSkillBuffCollection buffs = new CharacterSkillBuffCollection();
        private IIPManager IpManager;
        private ITitleLevelCollection TitleLevels;
        private IProfessionSkillCollection Professions;
        /// <summary>
        /// Shared collection, looked up by SkillID to read the values of this skill's base skills
        /// for trickle-down and the ability cap.
        /// </summary>
        private CharacterSkillCollection Skills;
        private ISkillItemCollection SkillItems;

        public event EventHandler OnRecalculateIP;

        

        public int GetAltIP()
        {
            

            // The last argument is the per-level increase of the title reached at the current
            // level, at this skill's cost.
            int basePIPPerLevel = TitleLevels.GetSkillTitleCap(level).GetForCost(GetSkillCost()).IncreasePerLevel;

            return IpManager.CalcIPAlt(GetSkillCost(),
                GetMinValue() + GetBaseValue(),
                GetMinValue() + 1,
                basePIPPerLevel);
        }
        public bool ValidValue(int val)
        {
            // A candidate Base is priced as default plus Base against default plus one, as
            // CalcIPCost does; the check then swaps this skill's current cost for the candidate's
            // in the pool.
            int newIpCost = IpManager.CalcIP(GetSkillCost(), val + GetMinValue(), GetMinValue() + 1);
            return (IpManager.UsedIP - ipCost) + newIpCost <= IpManager.TotalIP;
        }
        public IDataManipulator DataManipulator()
        {
            // Every call adds another subscription to OnValueChanged that lasts as long as this
            // calculator.
            return new Manipulator(this);
        }
        #region "Sub Classes"
        private class Manipulator : IDataManipulator
        {
            private SkillCalculator Calc;
            public Manipulator(SkillCalculator calc)
            {
                this.Calc = calc;
                calc.OnValueChanged += new EventHandler(calc_OnValueChanged);
            }

            #region IDataManipulator Members

            public string AllStats
            {
                // Passes the skill's item entry to the text builder along with the calculator.
                get { return SkillStringParser.ParseSkill(Calc, Calc.SkillItems[Calc.id]); }
            }
            public string GetMax()
            {
                // Highest total: every buff but Base, plus the largest Base allowed.
                int i = 0;
                foreach (string key in Calc.Buffs.BuffNames)
                {
                    if (key != "Base")
                        i += Calc.Buffs[key].Value;
                }

                i += Calc.GetMaxValue();

                return i.ToString();
            }
            public string GetMin()
            {
                // Lowest total, reached with Base at 0.
                int i = 0;
                foreach (string key in Calc.Buffs.BuffNames)
                {
                    if (key != "Base")
                        i += Calc.Buffs[key].Value;
                }
                return i.ToString();
            }
            public void Down()
            {
                // Steps Base, not the total, and never below 0.
                int newValue = Calc.GetBaseValue() - 1;
                if (newValue >= 0 && Calc.ValidValue(newValue))
                {
                    Calc.SetValue(newValue);
                    Calc.CalcIPCost();
                }
            }
            public object Value
            {
                get
                {
                    return Calc.Value;
                }
                set
                {
                    // The requested total minus all non-Base buffs becomes Base. Example: 120 with
                    // Start 5 and TrickleDown 15 gives Base 100, clamped later by Recalc; the IP
                    // pool is not checked.
                    int i = int.Parse(value.ToString());
                    foreach (string key in Calc.buffs.BuffNames)
                    {
                        if (key != "Base")
                            i -= Calc.buffs[key].Value;
                    }
                    Calc.SetValue(i);
                    Calc.CalcIPCost();
                }
            }
            public event System.EventHandler OnDataChanged;
            public void SetMax()
            {
                // Searches down from the cap for the largest Base the IP pool can pay for, falling
                // back to 0.
                int val = Calc.GetMaxValue();
                while (!Calc.ValidValue(val) && val > 0)
                {
                    val--;
                }

                Calc.SetValue(val);
                Calc.CalcIPCost();
            }
            public void SetMin()
            {
                Calc.SetValue(0);
                Calc.CalcIPCost();
            }
            public void Up()
            {
                if (Calc.ValidValue(Calc.GetBaseValue() + 1))
                {
                    Calc.SetValue(Calc.GetBaseValue() + 1);
                    Calc.CalcIPCost();
                }
            }

            public string Name
            {
                get
                {
                    return GlobalSettings.Lookup.AttributeName(Calc.ID);
                }
                set
                {
                    return;
                }
            }

            public string ToString()
            {
                return null;
            }

            public void Refresh()
            {
            }
            #endregion

            private void calc_OnValueChanged(object sender, EventArgs e)
            {
                if (OnDataChanged != null)
                    OnDataChanged(this, new EventArgs());
            }
        }
        #endregion
        #region "Constructors"
        public SkillCalculator(ITitleLevelCollection titleLevels, IProfessionSkillCollection professions, CharacterSkillCollection skills, ISkillItemCollection skillItems, IIPManager ipManager)
        {
            IpManager = ipManager;
            TitleLevels = titleLevels;
            Professions = professions;
            this.Skills = skills;
            SkillItems = skillItems;
        }
        #endregion
        /// <summary>
        /// Sums the buffs other than Base and Start, such as TrickleDown and any others in the
        /// collection.
        /// </summary>
        private int GetBuffValues()
        {
            int val = 0;
            foreach (string key in buffs.BuffNames)
            {
                if (key != "Base" && key != "Start")
                    val += Buffs[key].Value;
            }

            return val;
        }
        #region "Properties"
        public Tormeria.EmuTools.Interface.Skills.Character.ICharacterSkillBuffCollection Buffs
        {
            get { return buffs; }
        }
        public int Value
        {
            get { return value; }
            set
            {
                // The assigned number is ignored; assignment only reruns Recalc, which picks up
                // new trickle-down and caps from the current base skill values.
                Recalc();
            }
        }
        public int ID
        {
            get
            {
                return id;
            }
            set
            {
                id = value;
                // Choosing a skill fixes Start at its default value right away; on the first
                // choice the total is also set to that default before any Recalc runs.
                if (Buffs.Contains("Start"))
                {
                    this.Buffs["Start"].Value = GetMinValue();
                }
                else
                {
                    CharacterSkillBuff buff = new CharacterSkillBuff();
                    buff.Name = "Start";
                    buff.Value = GetMinValue();
                    this.Buffs.Add(buff);
                    this.value = buff.Value;
                }
            }
        }
        public event System.EventHandler OnValueChanged;

        public int Level
        {
            set
            {
                level = value;
                Recalc();
            }
        }
        public int Profession
        {
            set
            {
                profession = value;
            }
        }
        public int Breed
        {
            set
            {
                breed = value;
            }
        }
        public int IPCost
        {
            get { return ipCost; }
        }
        public int OldIPCost
        {
            get { return oldIpCost; }
        }
        #endregion
        #region "Functions"
        public void SetValue(int val)
        {
            // Checks level, profession and ID but not breed: with breed 0 the Base is stored, but
            // Recalc returns, so the total updates only when Recalc runs again after breed is set.
            if (level == 0 ||
                profession == 0 ||
                id == -1)
                return;

            if (Buffs.Contains("Base"))
            {
                int oldValue = this.Buffs["Base"].Value;
                this.Buffs["Base"].Value = val;
            }
            else
            {
                CharacterSkillBuff buff = new CharacterSkillBuff();
                buff.Name = "Base";
                buff.Value = val;
                this.Buffs.Add(buff);
            }

            Recalc();
        }
        private int GetBaseValue()
        {
            if (Buffs.Contains("Base"))
                return Buffs["Base"].Value;
            return 0;
        }
        private int GetMinValue()
        {
            // Casts the lookup result to SkillItem to read defaultValue; an ID of 0 or less gives
            // 0.
            if (id > 0)
            {
                SkillItem skillItem = (SkillItem)SkillItems[id];
                return skillItem.defaultValue;
            }

            return 0;
        }
        private int CalcTricklDown()
        {
            double minBaseSkills = 0;


            // Weighted sum of the base skills' current totals by their percentages; base skills
            // missing from the shared collection add nothing.
            for (int i = 0; i < SkillItems[id].BaseSkills.Count; i++)
            {
                if (Skills.Contains(SkillItems[id].BaseSkills[i].SkillID))
                {
                    Interface.Skills.Character.ICharacterSkill skill = Skills[SkillItems[id].BaseSkills[i].SkillID];
                    minBaseSkills += (skill.Value) * SkillItems[id].BaseSkills[i].Percentage;
                }

            }

            // Example: two base skills at 100 and 200, 50 percent each, give 150 after dividing by
            // 100; (150 - 0.1) / 4 is 37.475, rounded up to 38. A result of 0 or less gives no
            // bonus.
            minBaseSkills /= 100.0;
            if (minBaseSkills <= 0)
                return 0;

            minBaseSkills = (minBaseSkills - 0.1) / 4.0;
            return (int)Math.Ceiling(minBaseSkills);
        }
        private int MaxAbilityValue
        {
            get
            {
                double minBaseSkills = 0;


                for (int i = 0; i < SkillItems[id].BaseSkills.Count; i++)
                {
                    if (Skills.Contains(SkillItems[id].BaseSkills[i].SkillID))
                    {
                        Interface.Skills.Character.ICharacterSkill skill = Skills[SkillItems[id].BaseSkills[i].SkillID];
                        minBaseSkills += (skill.Value) * SkillItems[id].BaseSkills[i].Percentage;
                    }

                }

                minBaseSkills /= 100.0;
                if (minBaseSkills <= 0)
                    return 0;

                // Uses the same weighted figure as trickle-down, doubled, less 6 and rounded up.
                // Example: 150 allows 294; with no base skills present the limit is 0.
                minBaseSkills = (minBaseSkills * 2) - 6;
                return (int)Math.Ceiling(minBaseSkills);
            }
        }
        private int MaxLevelValue
        {
            get
            {
                // Above 200 it starts from title level 6's maximum and adds title level 7's
                // per-level increase for each level past 200. Example: maximum 1000 and increase
                // 10 at level 215 give 1150.
                if (level > 200)
                {
                    int baseVal = this.TitleLevels[6].GetForCost(GetSkillCost()).MaxValue;
                    int val = this.TitleLevels[7].GetForCost(GetSkillCost()).IncreasePerLevel;

                    return baseVal + (val * (level - 200));
                }

                // find which level
                Interface.Skills.Title.ITitleLevel cap = this.TitleLevels.GetSkillTitleCap(level);
                int max = 0;
                int levelCalc = level;
                // Within a title after the first, counting restarts at the previous title's
                // maximum for the levels since this title began. Example: title 2 starting at
                // level 15, level 20, previous maximum 60 and increase 5 give 60 + 6 × 5 = 90. In
                // title 1, level 10 with increase 5 gives 50.
                if (cap.TitleLevel > 1)
                {
                    ITitleLevel lowerCap = this.TitleLevels[cap.TitleLevel - 1];
                    max = lowerCap.GetForCost(GetSkillCost()).MaxValue;
                    levelCalc -= (cap.StartLevel - 1);
                }

                int inc = cap.GetForCost(GetSkillCost()).IncreasePerLevel;
                return max + (levelCalc * inc);
            }
        }
        private int MaxTitleCap
        {
            get
            {
                // check title
                return TitleLevels.GetSkillTitleCap(level).GetForCost(GetSkillCost()).MaxValue;
            }
        }
        public int GetMaxValue()
        {
            int titleVal = MaxTitleCap;
            int abilityVal = MaxAbilityValue;
            int levelVal = MaxLevelValue;

            // Takes the smallest of the three limits. Example: title cap 100, ability limit 294
            // and level climb 90 give 90.
            int val = titleVal <= abilityVal ? titleVal : abilityVal;
            val = levelVal < val ? levelVal : val;
            return val;
        }
        public void Recalc()
        {
            if (breed == 0 ||
                id == -1 ||
                profession == 0 ||
                level == 0)
                return;

            // The cap is taken before Base is clamped, from the base skills' values as they stand
            // now.
            int max = GetMaxValue();
            int min = GetMinValue();

            // Starter skill pts
            if (Buffs.Contains("Start"))
            {
                this.Buffs["Start"].Value = min;
            }
            else
            {
                CharacterSkillBuff buff = new CharacterSkillBuff();
                buff.Name = "Start";
                buff.Value = min;
                this.Buffs.Add(buff);
            }

            int baseValue = 0;
            if (this.Buffs.Contains("Base"))
                baseValue = this.Buffs["Base"].Value;

            // Clamps Base into the range 0 to the cap, however it got its value.
            if (baseValue > max)
            {
                baseValue = max;
            }
            if (baseValue < 0)
                baseValue = 0;

            // Check Base
            if (this.Buffs.Contains("Base"))
            {
                this.Buffs["Base"].Value = baseValue;
            }
            else
            {
                CharacterSkillBuff buff = new CharacterSkillBuff();
                buff.Name = "Base";
                buff.Value = baseValue;
                this.Buffs.Add(buff);
            }

            // TrickleDown
            if (this.Buffs.Contains("TrickleDown"))
            {
                // TrickleDown is recomputed on every pass and is not limited by the cap.
                this.Buffs["TrickleDown"].Value = CalcTricklDown();
            }
            else
            {
                CharacterSkillBuff buff = new CharacterSkillBuff();
                buff.Name = "TrickleDown";
                buff.Value = CalcTricklDown();
                this.Buffs.Add(buff);
            }

            int val = 0;
            // The total adds all buffs: Start, Base, TrickleDown and any others.
            foreach (string key in this.Buffs.BuffNames)
            {
                val += Buffs[key].Value;
            }

            // Change events fire only when the total moves; the IP cost is recomputed in either
            // case.
            if (val != value)
            {
                value = val;
                OnChanged();
            }
            CalcIPCost();
        }
        private void OnChanged()
        {
            // global
            if (OnValueChanged != null)
                OnValueChanged(this, new EventArgs());

            if (OnRecalculateIP != null)
                OnRecalculateIP(this, new EventArgs());
        }
        public void CalcIPCost()
        {
            // oldIpCost takes the current cost before the guard, so with a field unset both
            // figures end up equal while ipCost stays put.
            oldIpCost = ipCost;
            if (breed == 0 ||
                id == -1 ||
                profession == 0 ||
                level == 0)
                return;



            // Example: default 5 and Base 10 pass 15 and 6 together with the skill's cost.
            ipCost = IpManager.CalcIP(GetSkillCost(), GetMinValue() + GetBaseValue() , GetMinValue() + 1);

            if (OnRecalculateIP != null)
                OnRecalculateIP(this, new EventArgs());
        }
        private double GetSkillCost()
        {
            // The cost is the chosen profession's price for this skill; a missing entry gives 0.
            Interface.Skills.Profession.ISkillCost cost = Professions[profession].SkillCosts[id];

            if (cost != null)
                return cost.Cost;
            return 0;
        }
        #endregion
    }
}
