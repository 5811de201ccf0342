/*
 * Computes one breed ability's value and its IP cost for a character, and exposes it to the UI
 * through a nested manipulator. The value is the sum of named buffs: "Start" holds the breed's
 * start value, "Base" holds the points bought with IP, and any other buff adds on top. Setting
 * level, profession or breed, or calling SetValue, ends in Recalc. Recalc clamps Base between 0
 * and GetMaxValue, refreshes Start and re-sums the buffs. When the total moves it raises both
 * events, and it recomputes the IP cost. Breed and ID must be set before anything is calculated;
 * IP cost also needs profession and level.
 */
using System;
using Tormeria.EmuTools.Interface.Skills.Item;
using Tormeria.EmuTools.Interface.Skills.Profession;
using Tormeria.EmuTools.Interface.Skills.Title;
using Tormeria.EmuTools.Interface.Skills.Breed;
using System.Windows.Forms;
using Tormeria.EmuTools.Addin.Config;

namespace Tormeria.EmuTools.Skills.Character
{
    class AbilityCalculator : Interface.Skills.Character.ICharacterSkill, ICharacterDetails, IIPCost
    {
        private int level = 0;
        private int profession = 0;
        private int breed = 0;
        /// <summary>
        /// -1 means no ability chosen; with it, or with breed 0, SetValue and Recalc return without
        /// doing anything.
        /// </summary>
        private int id = -1;
        private int value = 0;
        /// <summary>
        /// IP spent on this ability's Base; oldIpCost keeps the figure from before the latest
        /// CalcIPCost.
        /// </summary>
        private int ipCost = 0;
        private int oldIpCost = 0;
        private CharacterSkillBuffCollection buffs = new CharacterSkillBuffCollection();
        private IIPManager IpManager;
        private IBreedCollection Breeds;

        public event EventHandler OnRecalculateIP;
        public int GetAltIP()
        {
            // Breed and ID must both index existing entries here; GetMinValue, GetMaxValue and
            // GetAbilityCost make the same lookup.
            Interface.Skills.Breed.IBreedAbility breedAbility = Breeds[breed].Abilities[id];

            // The second argument is Base plus Start minus one, the same figure CalcIPCost passes.
            return IpManager.CalcIPAlt(GetAbilityCost(),
                GetBaseValue() + GetMinValue() - 1,
                GetMinValue(),
                breedAbility.Pre200Increment);
        }
        public bool ValidValue(int val)
        {
            // Prices a candidate Base the way CalcIPCost does, then swaps this ability's current
            // cost for it in the pool. Example: UsedIP 1000, current cost 200, candidate cost 250
            // and TotalIP 1100 give 1050, which fits.
            int newIpCost = IpManager.CalcIP(GetAbilityCost(), val + GetMinValue() - 1, GetMinValue());
            return (IpManager.UsedIP - ipCost) + newIpCost <= IpManager.TotalIP;
        }
        public IDataManipulator DataManipulator()
        {
            // Each call builds a new Manipulator that subscribes to OnValueChanged and stays
            // subscribed for the calculator's lifetime.
            return new Manipulator(this);
        }

        #region "Sub Classes"
        private class Manipulator : IDataManipulator
        {
            private AbilityCalculator Calc;
            public Manipulator(AbilityCalculator calc)
            {
                this.Calc = calc;
                calc.OnValueChanged += new EventHandler(calc_OnValueChanged);
            }

            #region IDataManipulator Members

            public string AllStats
            {
                get { return SkillStringParser.ParseSkill(Calc); }
            }
            public void Down()
            {
                // Steps Base, not the displayed total, and stops at 0; the candidate must still
                // fit the IP pool.
                int newValue = Calc.GetBaseValue() - 1;
                if (newValue >= 0 && Calc.ValidValue(newValue))
                {
                    Calc.SetValue(newValue);
                    Calc.CalcIPCost();
                }
            }
            public string GetMax()
            {
                int buffValue = 0;
                // Adds every buff except Base, so Start and the others, to the largest Base the
                // level allows, giving the highest reachable total.
                foreach (string key in Calc.Buffs.BuffNames)
                {
                    if (key != "Base")
                        buffValue += Calc.Buffs[key].Value;
                }

                buffValue += Calc.GetMaxValue();

                return buffValue.ToString();
            }
            /// <summary>
            /// The lowest total is reached with Base at 0, so only the other buffs count.
            /// </summary>
            public string GetMin()
            {
                int buffValue = 0;
                foreach (string key in Calc.Buffs.BuffNames)
                {
                    if (key != "Base")
                        buffValue += Calc.Buffs[key].Value;
                }
                return buffValue.ToString();
            }
            public object Value
            {
                get
                {
                    return Calc.Value;
                }
                set
                {
                    // Turns the requested total into a Base by taking off every other buff.
                    // Example: a total of 50 with Start 6 and another buff of 4 gives Base 40,
                    // which Recalc then clamps into range. No IP check is made here.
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
                // Walks down from the level cap one point at a time until the IP pool can pay; if
                // nothing above 0 fits, Base ends at 0. Example: cap 94 with only 90 affordable
                // sets Base 90.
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
                // At the cap, Recalc inside SetValue clamps Base back, so Up leaves the value
                // where it is.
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
                    // The name comes from the shared lookup by ability ID; assignments are
                    // ignored.
                    return GlobalSettings.Lookup.AttributeName(Calc.ID);
                }
                set
                {
                    return;
                }
            }

            public override string ToString()
            {
                return null;
            }

            public void Refresh()
            {
            }
            #endregion

            /// <summary>
            /// Relays the calculator's change as this manipulator's OnDataChanged, with the
            /// manipulator as sender.
            /// </summary>
            private void calc_OnValueChanged(object sender, EventArgs e)
            {
                if (OnDataChanged != null)
                    OnDataChanged(this, new EventArgs());
            }
        }
        #endregion
        #region "Constructors"
        public AbilityCalculator(IBreedCollection breeds, IIPManager ipManager)
        {
            IpManager = ipManager;
            Breeds = breeds;
        }
        #endregion
        #region "Properties"
        public Tormeria.EmuTools.Interface.Skills.Character.ICharacterSkillBuffCollection Buffs
        {
            get { return buffs; }
        }
        public int Value
        {
            get { return value; }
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
            }
        }
        public event System.EventHandler OnValueChanged;

        public int Level
        {
            set
            {
                // Reapplying the current Base runs Recalc, so the cap for the new level takes
                // effect at once.
                level = value;
                // X calcs will fire just by setting one property
                SetValue(GetBaseValue());
            }
        }
        public int Profession
        {
            set
            {
                profession = value;
                // X calcs will fire just by setting one property
                SetValue(GetBaseValue());
            }
        }
        public int Breed
        {
            set
            {
                breed = value;
                // X calcs will fire just by setting one property
                SetValue(GetBaseValue());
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
        /// <summary>
        /// Stores val as the Base buff, creating it on first use, then lets Recalc clamp it and
        /// update the total and IP cost.
        /// </summary>
        public void SetValue(int val)
        {
            if (breed == 0 ||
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
            Interface.Skills.Breed.IBreedAbility breedAbility = Breeds[breed].Abilities[id];

            return breedAbility.StartValue;
        }
        public int GetMaxValue()
        {
            Interface.Skills.Breed.IBreedAbility breedAbility = Breeds[breed].Abilities[id];
            int buffValue = 0;
            // At level 200 or below, the room for Base is level times Pre200Increment, capped at
            // Pre200cap minus StartValue. Example: level 10, increment 3, cap 100 and start 6 give
            // 30, since 30 is under 94.
            if (level <= 200)
            {
                // Increment upto level 200 
                buffValue += level * breedAbility.Pre200Increment;
                if (buffValue >= breedAbility.Pre200cap - breedAbility.StartValue)
                    buffValue = breedAbility.Pre200cap - breedAbility.StartValue;
            }
            else if (level > 200)
            {
                // Base upto 200
                buffValue = breedAbility.Pre200cap;

                // Increment after level 200
                buffValue += (level - 200) * breedAbility.Post200Increment;
                // Above 200 the count restarts from Pre200cap and adds Post200Increment per level
                // past 200, then StartValue comes off, with Post200cap as the ceiling. Example:
                // level 210, Pre200cap 100, increment 5, Post200cap 200 and start 6 give 150,
                // under the ceiling, so 144.
                if (buffValue >= breedAbility.Post200cap)
                    buffValue = breedAbility.Post200cap - breedAbility.StartValue;
                else
                    buffValue -= breedAbility.StartValue;
            }

            return buffValue;
        }
        public void Recalc()
        {
            if (breed == 0 ||
                id == -1)
                return;

            int max = GetMaxValue();
            int min = GetMinValue();

            // Starter skill pts
            if (Buffs.Contains("Start"))
            {
                // Start is rewritten on every pass, so a breed or ability change shows up in the
                // total.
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

            // This clamp keeps Base between 0 and the level cap, however it was set.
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

            int val = 0;
            // The total includes every buff: Start and Base as well as any others.
            foreach (string key in this.Buffs.BuffNames)
            {
                val += Buffs[key].Value;
            }

            // Events fire only when the total moves; the IP cost is recomputed either way.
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
            // Returns before oldIpCost is touched when breed, profession or level is unset, so
            // both cost figures stay as they were.
            if (breed == 0 ||
                profession == 0 ||
                level == 0)
                return;

            oldIpCost = ipCost;
            // Uses the same arguments ValidValue builds for a candidate, here with the stored
            // Base.
            ipCost = IpManager.CalcIP(GetAbilityCost(), GetBaseValue() + GetMinValue() - 1, GetMinValue());

            if (OnRecalculateIP != null)
                OnRecalculateIP(this, new EventArgs());
        }
        private int GetAbilityCost()
        {
            Interface.Skills.Breed.IBreedAbility breedAbility = Breeds[breed].Abilities[id];
            // The IP per point comes from the breed's ability table, not from the profession.
            return breedAbility.IPCostPerLevel;
        }
        #endregion
    }
}
