/*
 * Models one character's skills and IP. Character builds one calculator per skill item from the
 * emulator, pushes level, profession and breed changes into each, and sums their IP costs into
 * usedIP. Through AbilityMap, a change to an ability recalculates the skill calculators that list
 * it as a base skill. The skill calculators whose ids the HP and NP items name as their first base
 * skill trigger HP and NP recalculation, and changes end in OnDataChanged. IPCalculator turns a
 * level into the total IP budget from title data, and RecalcIP lowers base values step by step
 * while usedIP exceeds that budget.
 */
using System;
using System.Collections;
using Tormeria.EmuTools.Interface.Addin;
using Tormeria.EmuTools.Interface.Skills.Character;
using Tormeria.EmuTools.Skills.Item;
using Tormeria.EmuTools.Skills.Breed;
using Tormeria.EmuTools.Interface.Skills.Title;
using Tormeria.EmuTools.Interface.Skills.Breed;
using Tormeria.EmuTools.Interface.Skills.Profession;
using Tormeria.EmuTools.Addin.Config;


namespace Tormeria.EmuTools.Skills.Character {
	#region Character
	internal class Character : ICharacter, IIPManager {
		public event EventHandler OnProfessionChanged;
		public event EventHandler OnLevelChanged;
		public event EventHandler OnIpChanged;
		public event EventHandler OnDataChanged;

		/// <summary>
		/// LoadSkills matches these against GlobalSettings.Lookup.AttributeName of each skill id to
		/// pick the calculator type. The HP and NP handlers look HP_NAME and NP_NAME back up to
		/// find their calculators.
		/// </summary>
		public const string HP_NAME = "MaxHealth";
		public const string NP_NAME = "MaxNanoEnergy";
		public const string ABILITY_STRENGTH = "Strength";
		public const string ABILITY_STAMINA = "Stamina";
		public const string ABILITY_SENSE = "Sense";
		public const string ABILITY_AGILITY = "Agility";
		public const string ABILITY_INTELLIGENCE = "Intelligence";
		public const string ABILITY_PSYCHIC = "Psychic";

		/// <summary>
		/// Maps a base-skill id to an ArrayList of the SkillCalculators that list it among their
		/// BaseSkills, so abil_OnValueChanged knows which skills to recalculate.
		/// </summary>
		private Hashtable AbilityMap = new Hashtable();

		ISkillEmulator SkillEmulator;

		IPCalculator ipCalculator;

		/// <summary>
		/// RecalcAllIP rebuilds this from zero by summing IPCost over the skills, rather than
		/// adjusting it by differences.
		/// </summary>
		private int usedIP = 0;
		
		/// <summary>
		/// Holds the ids of the calculators LoadSkills created, in skill-item order. The
		/// Profession, Level and Race setters cast each entry to ICharacterDetails.
		/// </summary>
		private ArrayList IDs = new ArrayList();

		private CharacterSkillCollection skills = new CharacterSkillCollection();

		private int profession = 0;
		private int level = 0;
		private int race = 0;

		/// <summary>
		/// LoadSkills runs here, so the emulator's Skills and TitleLevels must already be available
		/// when a Character is constructed.
		/// </summary>
		public Character(ISkillEmulator skillEmulator) {
			this.SkillEmulator = skillEmulator;
			this.ipCalculator = new IPCalculator(skillEmulator.TitleLevels);
			this.LoadSkills();
		}

		/// <summary>
		/// The first pass recalculates abilities with their change handler detached, so a dependent
		/// skill is not recalculated once per ability. The second pass recalculates every skill, HP
		/// and NP once, using the new ability values.
		/// </summary>
		public void RefreshSkills() {
			foreach (int id in this.skills.GetSkillIDs()) {
				ICharacterSkill skill = this.skills[id];
				if (skill is AbilityCalculator) {
					AbilityCalculator abil = (AbilityCalculator)skill;
					abil.OnValueChanged -= new EventHandler(abil_OnValueChanged);
					abil.Recalc();
					abil.OnValueChanged += new EventHandler(abil_OnValueChanged);
				}
			}

			foreach (int id in this.skills.GetSkillIDs()) {
				ICharacterSkill skill = this.skills[id];
				if (skill is SkillCalculator) {
					SkillCalculator calc = (SkillCalculator)skill;
					calc.Recalc();
				} else if (skill is HpCalculator) {
					HpCalculator hp = (HpCalculator)skill;
					hp.RecalcHP();
				} else if (skill is NpCalculator) {
					NpCalculator np = (NpCalculator)skill;
					np.RecalcNP();
				}
			}
		}

		private void LoadSkills() {
			SkillItemCollection skillItems = (SkillItemCollection)this.SkillEmulator.Skills;
			this.IDs.Clear();
			int hpID = 0;
			int npID = 0;
			// Each id gets exactly one calculator, and its ID is set before Add because
			// CharacterSkillCollection keys on it.
			foreach (int ID in skillItems.GetIds()) {
				switch (GlobalSettings.Lookup.AttributeName(ID)) {
					case Character.HP_NAME:
						// HP uses only the first base skill. HpCalculator multiplies that skill's
						// value by the breed's HpPerBodyDevelopment.
						hpID = skillItems[ID].BaseSkills[0].SkillID;
						HpCalculator hp = new HpCalculator(this.SkillEmulator.TitleLevels,this.SkillEmulator.Professions,this.SkillEmulator.Breeds,skills,hpID);
						hp.ID = ID;
						this.skills.Add(hp);
						this.IDs.Add(ID);
						break;
					case Character.NP_NAME:
						npID = skillItems[ID].BaseSkills[0].SkillID;
						NpCalculator np = new NpCalculator(this.SkillEmulator.TitleLevels,this.SkillEmulator.Professions,this.SkillEmulator.Breeds,skills,npID);
						np.ID = ID;
						this.skills.Add(np);
						this.IDs.Add(ID);
						break;
					case Character.ABILITY_AGILITY:
					case Character.ABILITY_INTELLIGENCE:
					case Character.ABILITY_PSYCHIC: 
					case Character.ABILITY_SENSE: 
					case Character.ABILITY_STAMINA: 
					case Character.ABILITY_STRENGTH:
						AbilityCalculator abil = new AbilityCalculator(this.SkillEmulator.Breeds,this);
						abil.ID = ID;
						abil.OnRecalculateIP += new EventHandler(abil_OnRecalculateIP);
						this.skills.Add(abil);
						this.IDs.Add(ID);
						abil.OnValueChanged += new EventHandler(abil_OnValueChanged);
						break;
					default:
						SkillCalculator skilCalc = new SkillCalculator(this.SkillEmulator.TitleLevels,this.SkillEmulator.Professions,skills,skillItems,this);
						skilCalc.ID = ID;
						skilCalc.OnValueChanged += new EventHandler(skill_OnValueChanged);
						skilCalc.OnRecalculateIP += new EventHandler(skill_OnRecalculateIP);
						this.skills.Add(skilCalc);
						// Registers this skill under each of its base-skill ids, creating the list
						// on first use, so a change to any of those abilities recalculates it.
						for (int i = 0; i < skillItems[ID].BaseSkills.Count;i++) {
							SkillBase cost = (SkillBase)skillItems[ID].BaseSkills[i];
							if (!this.AbilityMap.ContainsKey(cost.SkillID)) {
								this.AbilityMap.Add(cost.SkillID,new ArrayList());
							}
							ArrayList list = (ArrayList)this.AbilityMap[cost.SkillID];
							list.Add(skilCalc);
						}
						this.IDs.Add(ID);
						break;
				}
			}
			// This runs after the loop so that every calculator exists, whatever order the ids
			// came in. The cast expects the base skill to have been built by the default branch.
			if (this.skills.Contains(hpID)) {
				SkillCalculator hpSkill = (SkillCalculator)this.skills[hpID];
				hpSkill.OnValueChanged += new EventHandler(hpSkill_OnValueChanged);
			}
			if (this.skills.Contains(npID)) {
				SkillCalculator npSkill = (SkillCalculator)this.skills[npID];
				npSkill.OnValueChanged += new EventHandler(npSkill_OnValueChanged);
			}
		}

		public int Profession {
			get {
				return this.profession;
			}
			set {
				// Setting the same value returns early and raises no event. Otherwise the new
				// profession reaches every calculator, and RecalcIP checks costs against the
				// budget before OnProfessionChanged fires.
				if (this.profession == value) {
					return;
				}
				this.profession = value;
				foreach (int id in this.IDs) {
					((ICharacterDetails)this.skills[id]).Profession = value;
				}
				this.RecalcIP();
				if (this.OnProfessionChanged != null) {
					this.OnProfessionChanged(this,new EventArgs());
				}
			}
		}

		/// <summary>
		/// Recomputes every ability's and skill's IP cost first, so the budget check below works
		/// from current costs.
		/// </summary>
		private void RecalcIP() {
			foreach (int id in this.IDs) {
				ICharacterSkill skill = this.skills[id];
				if (skill is AbilityCalculator) {
					AbilityCalculator abil = (AbilityCalculator)skill;
					abil.CalcIPCost();
				}
				if (skill is SkillCalculator) {
					SkillCalculator calc = (SkillCalculator)skill;
					calc.CalcIPCost();
				}
			}
			// Each pass lowers every nonzero Base buff by one, across all abilities and skills,
			// and passes repeat until usedIP, which RecalcAllIP rebuilds, is at or below TotalIP.
			while (this.usedIP > this.TotalIP) {
				foreach (int id in this.IDs) {
					ICharacterSkill skill = this.skills[id];
					if (skill is AbilityCalculator) {
						AbilityCalculator abil = (AbilityCalculator)skill;
						if (abil.Buffs["Base"].Value > 0) {
							abil.SetValue(abil.Buffs["Base"].Value - 1);
							abil.CalcIPCost();
						}
					}
					if (skill is SkillCalculator) {
						SkillCalculator calc = (SkillCalculator)skill;
						if (calc.Buffs["Base"].Value > 0) {
							calc.SetValue(calc.Buffs["Base"].Value - 1);
							calc.CalcIPCost();
						}
					}
				}
			}
			// Reassigning the same level makes IPCalculator recompute TotalIP from the title data.
			this.ipCalculator.Level = this.level;
		}
	
		private void DataChanged() {
			if (this.OnDataChanged != null) {
				this.OnDataChanged(this, new EventArgs());
			}
		}

		public int Level {
			get {
				return this.level;
			}
			set {
				if (this.level == value) {
					return;
				}
				this.level = value;
				// IPCalculator gets the new level before the skills do, so RecalcIP compares
				// usedIP against the new level's budget.
				this.ipCalculator.Level = value;
				foreach (int id in this.IDs) {
					((ICharacterDetails)this.skills[id]).Level = value;
				}
				this.RecalcIP();
				if (this.OnLevelChanged != null) {
					this.OnLevelChanged(this,new EventArgs());
				}
			}
		}

		public int IPUsed {
			get {
				return this.usedIP;
			}
		}

		public ICharacterSkillCollection Skills {
			get {
				return this.skills;
			}
		}

		public int Race {
			get {
				return this.race;
			}
			// Race reaches the calculators as their Breed id. Unlike Profession and Level, this
			// setter raises no event of its own.
			set {
				if (this.race == value) {
					return;
				}
				this.race = value;
				foreach (int id in this.IDs) {
					((ICharacterDetails)this.skills[id]).Breed = value;
				}
				this.RecalcIP();
			}
		}

		public int IPAvailable {
			get {
				return this.ipCalculator.TotalIP;
			}
		}

		/// <summary>
		/// Sums cost times each level from startFrom to level inclusive, then rounds up once. For
		/// example, cost 1.5, startFrom 1 and level 3 give 1.5+3+4.5 = 9. If startFrom exceeds
		/// level, the result is 0.
		/// </summary>
		public int CalcIP(double cost, int  level, int startFrom) {
			double val = 0;
			for (int i = startFrom; i <= level; i++) {
				val += cost * i;
			}
			return (int)Math.Ceiling(val);
		}

		/// <summary>
		/// Walks levels in blocks of lvlInc and rounds up each level's cost, then each block, then
		/// the total. With cost 1.5, startFrom 1, level 3 and lvlInc 2, the first block is 2+3 = 5
		/// and the second is 5, giving 10. lvlInc must be positive or index never advances.
		/// </summary>
		public int CalcIPAlt(double cost, int level, int startFrom, int lvlInc) {
			double total = 0;
			double index = (double)startFrom;
			while (index <= (double)level) {
				double subTotal = 0;
				for (double i = 0; i < (double)lvlInc; i++) {
					if (index > (double)level) {
						break;
					}
					subTotal += this.RoundUp(cost * index);
					index++;
				}
				total += this.RoundUp(subTotal);
			}
			return (int)this.RoundUp(total);
		}

		/// <summary>
		/// Acts like Math.Ceiling: 4.5 becomes 5, 4.0 stays 4 and -4.5 becomes -4.
		/// </summary>
		private double RoundUp(double val) {
			double nextVal = Math.Floor(val);
			if (nextVal != val) {
				val = nextVal + 1;
			}
			return val;
		}

		private void abil_OnRecalculateIP(object sender, EventArgs e) {
			this.RecalcAllIP();
		}

		#region IIPManager implementation

		/// <summary>
		/// Gives the IIPManager view of the same budget as IPAvailable.
		/// </summary>
		public int TotalIP {
			get {
				return this.IPAvailable;
			}
		}


		public int UsedIP {
			get {
				return this.usedIP;
			}
		}

		/// <summary>
		/// Rebuilds usedIP by summing IPCost over every skill that implements IIPCost, then raises
		/// OnIpChanged even if the sum is unchanged.
		/// </summary>
		public void RecalcAllIP() {
			this.usedIP = 0;
			foreach (int id in this.skills.GetSkillIDs()) {
				if (this.skills[id] is IIPCost) {
					IIPCost w = (IIPCost)this.skills[id];
					this.usedIP += w.IPCost;
				}
				
			}
			if (this.OnIpChanged != null) {
				this.OnIpChanged(this,new EventArgs());
			}
		}
		#endregion
		private void skill_OnRecalculateIP(object sender, EventArgs e) {
			this.RecalcAllIP();
		}
		/// <summary>
		/// Recalculates the skills that AbilityMap lists under this ability's id, then raises
		/// OnDataChanged.
		/// </summary>
		private void abil_OnValueChanged(object sender, EventArgs e) {
			AbilityCalculator abil = (AbilityCalculator)sender;
			ArrayList skillsUsing = (ArrayList)this.AbilityMap[abil.ID];
			foreach (SkillCalculator skill in skillsUsing) {
					skill.Recalc();
			}
			this.DataChanged();
		}

		private void hpSkill_OnValueChanged(object sender, EventArgs e) {
			// The HP calculator's id is looked up again from HP_NAME, so this works whatever order
			// LoadSkills met the items in.
			int hpVal = GlobalSettings.Lookup.AttributeNum(Tormeria.EmuTools.Skills.Character.Character.HP_NAME);
			if (this.skills.Contains(hpVal)) {
				((HpCalculator)this.skills[hpVal]).RecalcHP();
			}
			this.DataChanged();
		}

		private void npSkill_OnValueChanged(object sender, EventArgs e) {
			int npVal = GlobalSettings.Lookup.AttributeNum(Tormeria.EmuTools.Skills.Character.Character.NP_NAME);
			if (this.skills.Contains(npVal)) {
				((NpCalculator)this.skills[npVal]).RecalcNP();
			}
			this.DataChanged();
		}

		private void skill_OnValueChanged(object sender, EventArgs e) {
			this.DataChanged();
		}
	}
	#endregion

	#region IPCalculator
	/// <summary>
	/// The total for a level is StartIP plus the IPPerLevel of the IP title for each level from 2
	/// up, so level 1 yields StartIP alone. For example, StartIP 100 and 50 per level give 200 at
	/// level 3. TotalIP stays 0 until Level is first set.
	/// </summary>
	internal class IPCalculator {
		
		private ITitleLevelCollection TitleLevels;
		private int totalIP = 0;
		private int level = 1;

		public IPCalculator(ITitleLevelCollection titleLevels) {
			this.TitleLevels = titleLevels;
		}

		public int Level {
			set {
				this.level = value;
				this.CalculateIP();
			}
		}

		
		private void CalculateIP() {
			int total = this.TitleLevels.StartIP;
			for (int i = 2; i <= this.level; i++) {
				total += this.TitleLevels.GetIPTitle(i).IPPerLevel;
			}
			this.totalIP = total;
		}

		public int TotalIP {
			get {
				return this.totalIP;
			}
		}
	}
	#endregion

	#region CharacterSkillBuff
	internal class CharacterSkillBuff : ICharacterSkillBuff {
		private int value = 0;
		private string name = string.Empty;

		public int Value {
			get { 
				return this.value;
			}
			set {
				this.value = value;
			}
		}

		public string Name {
			get {
				return this.name;
			}
			set {
				this.name = value;
			}
		}
	}
	#endregion
	#region CharacterSkillBuffCollection

	/// <summary>
	/// Keeps buffs keyed and sorted by name. Adding under an existing name replaces the entry
	/// instead of throwing, so calculators can rewrite the same buffs on every recalculation.
	/// </summary>
	internal class CharacterSkillBuffCollection : ICharacterSkillBuffCollection {
		private SortedList Buffs = new SortedList();

		/// <summary>
		/// The stored object is replaced, so a reference to the old buff no longer reflects the
		/// collection.
		/// </summary>
		public void Add(ICharacterSkillBuff buff) {
			if (this.Buffs.ContainsKey(buff.Name)) {
				this.Buffs[buff.Name]  = buff;
			} else {
				this.Buffs.Add(buff.Name,buff);
			}
		}

		/// <summary>
		/// The existing buff's value is changed in place, and the cast expects it to be a
		/// CharacterSkillBuff.
		/// </summary>
		public void Add(int value, string name) {
			if (this.Buffs.ContainsKey(name)) {
				((CharacterSkillBuff)this.Buffs[name]).Value = value;
			} else {
				CharacterSkillBuff buff = new CharacterSkillBuff();
				buff.Name = name;
				buff.Value = value;
				this.Buffs.Add(buff.Name,buff);
			}
		}

		public void Remove(string name) {
			this.Buffs.Remove(name);
		}

		public ICharacterSkillBuff this [string name] {
			get {
				// An unknown name returns null, because the SortedList indexer does.
				return (ICharacterSkillBuff)this.Buffs[name];
			}
		}

		public int Count {
			get {
				return this.Buffs.Count;
			}
		}

		public bool Contains(string name) {
			return this.Buffs.ContainsKey(name);
		}

		public string[] BuffNames {
			get {
				string[] names = new string[this.Count];
				this.Buffs.Keys.CopyTo(names,0);
				return names;
			}
		}
	}
	#endregion
	#region HpCalculator
	/// <summary>
	/// Max health is the sum of its buffs: Profession HP per title level, Breed base plus per-level
	/// HP, and the body development skill value times the breed's factor. HP stays 0 until level,
	/// breed and profession are all nonzero.
	/// </summary>
	internal class HpCalculator : ICharacterSkill, ICharacterDetails {
		public event EventHandler OnValueChanged;
		private int id = 0;
		private int BodyDevID = -1;
		ITitleLevelCollection TitleLevels;
		IProfessionSkillCollection Professions;
		IBreedCollection Breeds;
		CharacterSkillCollection Skills;

		private int level = 0;
		private int breed = 0;
		private int profession = 0;
		private int HP = 0;
		

		private CharacterSkillBuffCollection buffs = new CharacterSkillBuffCollection();

		public HpCalculator(ITitleLevelCollection titleLevels, IProfessionSkillCollection professions, IBreedCollection breeds,CharacterSkillCollection skills, int bodyDevID) {
			this.TitleLevels = titleLevels;
			this.Professions = professions;
			this.Breeds = breeds;
			this.Skills = skills;
			this.BodyDevID = bodyDevID;
		}

		public int Level {
			set {
				this.level = value;
				this.CalcHP();
			}
		}

		public int Profession {
			set {
				this.profession = value;
				this.CalcHP();
			}
		}

		public int Breed {
			set {
				this.breed = value;
				this.CalcHP();
			}
		}

		private void CalcHP() {
			if (this.breed == 0 || this.profession == 0 || this.level == 0) {
				return;
			}
			int mhp = 0;
			IBreed breed = this.Breeds[this.breed];
			IProfessionSkill profession = this.Professions[this.profession];
			int profHp = 0;
			int breedHp = breed.BaseHp;
			// The loop includes level 1. For example, level 3 with BaseHp 50 and HpPerLevel 10
			// gives a Breed buff of 80.
			for (int i = 1; i <= this.level; i++) {
				// Each character level maps to a title level through GetSkillTitleCap, and the
				// profession's HP for that title level is added.
				int level = this.TitleLevels.GetSkillTitleCap(i).TitleLevel;
				profHp += profession.TitleLevels[level].hp;
				breedHp += breed.HpPerLevel;
			}
			CharacterSkillBuff buff = new CharacterSkillBuff();
			buff.Name = "Profession";
			buff.Value = profHp;
			this.buffs.Add(buff);

			buff = new CharacterSkillBuff();
			buff.Name = "Breed";
			buff.Value = breedHp;
			this.buffs.Add(buff);

			int bd = 0;
			// Body development adds HP only when its id was found and a calculator for it exists;
			// otherwise this buff is 0.
			if (this.BodyDevID != -1 && this.Skills.Contains(this.BodyDevID)) {
				bd = breed.HpPerBodyDevelopment * this.Skills[this.BodyDevID].Value;
			}
			buff = new CharacterSkillBuff();
			buff.Name = "BodyDevelopment";
			buff.Value = bd;
			this.buffs.Add(buff);
			// Sums every buff in the collection, not only the three set above.
			foreach (string s in this.buffs.BuffNames) {
				mhp += this.buffs[s].Value;
			}
			// OnValueChanged fires only when the total actually changes.
			if (mhp != this.HP) {
				this.HP = mhp;
				this.OnChange();
			}
		}

		public void RecalcHP() {
			this.CalcHP();
		}

		private void OnChange() {
			if (this.OnValueChanged != null) {
				this.OnValueChanged(this,new EventArgs());
			}
		}

		public ICharacterSkillBuffCollection Buffs {
			get {
				return this.buffs;
			}
		}

		public int Value {
			get {
				return this.HP;
			}
		}

		public int ID {
			get {
				return this.id;
			}
			set {
				this.id = value;
			}
		}
	}
	#endregion

	#region NpCalculator
	/// <summary>
	/// Works like HpCalculator for max nano energy, using Profession, Breed and NanoPool buffs, but
	/// the per-level loop starts at level 2.
	/// </summary>
	internal class NpCalculator : ICharacterSkill, ICharacterDetails {
		public event EventHandler OnValueChanged;
		private int id = 0;
		private int NanoPoolID = -1;
		ITitleLevelCollection TitleLevels;
		IProfessionSkillCollection Professions;
		IBreedCollection Breeds;
		CharacterSkillCollection Skills;

		private int level = 0;
		private int breed = 0;
		private int profession = 0;
		private int NP = 0;
		

		private CharacterSkillBuffCollection buffs = new CharacterSkillBuffCollection();

		public NpCalculator(ITitleLevelCollection titleLevels, IProfessionSkillCollection professions, IBreedCollection breeds,CharacterSkillCollection skills,int nanoPoolID) {
			this.TitleLevels = titleLevels;
			this.Professions = professions;
			this.Breeds = breeds;
			this.Skills = skills;
			this.NanoPoolID = nanoPoolID;
		}

		public int Level {
			set {
				this.level = value;
				this.CalcNP();
			}
		}

		public int Profession {
			set {
				this.profession = value;
				this.CalcNP();
			}
		}

		public int Breed {
			set {
				this.breed = value;
				this.CalcNP();
			}
		}

		private void CalcNP() {
			if (this.breed == 0 || this.profession == 0 || this.level == 0) {
				return;
			}
			int mnp = 0;
			IBreed breed = this.Breeds[this.breed];
			IProfessionSkill profession = this.Professions[this.profession];
			int profNp = 0;
			int breedNp = breed.BaseNp;
			// Level 1 contributes only BaseNp. For example, level 3 with BaseNp 50 and NpPerLevel
			// 10 gives a Breed buff of 70.
			for (int i = 2; i <= this.level; i++) {
				int level = this.TitleLevels.GetSkillTitleCap(i).TitleLevel;
				profNp += profession.TitleLevels[level].np;
				breedNp += breed.NpPerLevel;
			}
			CharacterSkillBuff buff = new CharacterSkillBuff();
			buff.Name = "Profession";
			buff.Value = profNp;
			this.buffs.Add(buff);

			buff = new CharacterSkillBuff();
			buff.Name = "Breed";
			buff.Value = breedNp;
			this.buffs.Add(buff);

			int np = 0;
			// The nano pool skill adds NP only when its id was found and a calculator for it
			// exists.
			if (this.NanoPoolID != -1 && this.Skills.Contains(this.NanoPoolID)) {
				np = breed.NpPerNanoPool * this.Skills[this.NanoPoolID].Value;
			}
			buff = new CharacterSkillBuff();
			buff.Name = "NanoPool";
			buff.Value = np;
			this.buffs.Add(buff);
			foreach (string s in this.buffs.BuffNames) {
				mnp += this.buffs[s].Value;
			}
			if (mnp != this.NP) {
				this.NP = mnp;
				this.OnChange();
			}
		}

		public void RecalcNP() {
			this.CalcNP();
		}

		private void OnChange() {
			if (this.OnValueChanged != null) {
				this.OnValueChanged(this,new EventArgs());
			}
		}

		public ICharacterSkillBuffCollection Buffs {
			get {
				return this.buffs;
			}
		}

		public int Value {
			get {
				return this.NP;
			}
		}

		public int ID {
			get {
				return this.id;
			}
			set {
				this.id = value;
			}
		}
	}
	#endregion

	#region CharacterSkillCollection
	/// <summary>
	/// Skills are keyed by each skill's ID at the time of Add. A duplicate ID makes Hashtable.Add
	/// throw, and GetSkillIDs returns ids in no defined order.
	/// </summary>
	internal class CharacterSkillCollection : ICharacterSkillCollection {
		private Hashtable Skills = new Hashtable();

		public void Add(ICharacterSkill skill) {
			this.Skills.Add(skill.ID,skill);
		}

		public bool Contains(int ID) {
			return this.Skills.ContainsKey(ID);
		}

		public ICharacterSkill this [int ID] {
			get {
				return (ICharacterSkill)this.Skills[ID];
			}
		}

		public int Count {
			get {
				return this.Skills.Count;
			}
		}

		public int[] GetSkillIDs() {
			int[] ids = new int[this.Count];
			this.Skills.Keys.CopyTo(ids,0);
			return ids;
		}
	}
	#endregion
}
