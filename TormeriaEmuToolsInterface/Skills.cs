/*
 * Declares read-only views of the character model. These cover breeds and their abilities, the
 * character with its skills and named buffs, skill items grouped into categories, professions with
 * skill costs and per-title-level increases, and title levels. Most collections are read by ID or
 * name and expose GetIDs or GetNames arrays to enumerate them. ICharacter raises change events.
 * The equipment page listens to OnProfessionChanged to move its profession filter when a config
 * setting allows.
 */
using System;

namespace Tormeria.EmuTools.Interface.Skills.Breed
{
	public interface IBreed
	{
		int ID { get; }
		int BaseHp { get; }
		int BaseNp { get; }
		int HpPerLevel { get; }
		int NpPerLevel { get; }
		int HpPerBodyDevelopment { get; }
		int NpPerNanoPool { get; }
		string Name { get; }
		IBreedAbilityCollection Abilities { get; }
	}

	public interface IBreedAbility
	{
		int ID { get; }
		int StartValue { get; }
		int IPCostPerLevel { get; }
		int Pre200Increment { get; }
		int Post200Increment { get; }
		int Pre200cap { get; }
		int Post200cap { get; }
		string Name { get; }
	}

	public interface IBreedAbilityCollection
	{
		/// <summary>
		/// Abilities can be reached by name or by ID, and GetNames and GetIDs supply the keys for
		/// each form.
		/// </summary>
		IBreedAbility this[string Name] { get; }
		IBreedAbility this[int ID] { get; }
		int Count { get; }
		string[] GetNames();
		int[] GetIDs();
	}

	public interface IBreedCollection
	{
		IBreed this[string Name] { get; }
		IBreed this[int ID] { get; }
		int Count { get; }
		string[] GetNames();
		int[] GetIDs();
	}
}

namespace Tormeria.EmuTools.Interface.Skills.Character
{
	public interface ICharacter
	{
		/// <summary>
		/// The equipment page subscribes to this in its SkillEmulator setter. It then reads
		/// Profession and selects the filter entry whose text equals that profession's Name.
		/// </summary>
		event EventHandler OnProfessionChanged;
		event EventHandler OnLevelChanged;
		event EventHandler OnIpChanged;
		event EventHandler OnDataChanged;
		void RefreshSkills();
		/// <summary>
		/// This is an ID, not a name. The equipment page uses it as the key into
		/// IProfessionSkillCollection to get the Name.
		/// </summary>
		int Profession { get; }
		int Level { get; }
		int Race { get; }
		int IPUsed { get; }
		int IPAvailable { get; }
		ICharacterSkillCollection Skills { get; }
	}

	public interface ICharacterSkill
	{
		ICharacterSkillBuffCollection Buffs { get; }
		int Value { get; }
		int ID { get; }
		event EventHandler OnValueChanged;
	}

	public interface ICharacterSkillCollection
	{
		ICharacterSkill this[int ID] { get; }
		bool Contains(int ID);
		int Count { get; }
		int[] GetSkillIDs();
	}

	public interface ICharacterSkillBuff
	{
		int Value { get; set; }
		string Name { get; }
	}

	public interface ICharacterSkillBuffCollection
	{
		/// <summary>
		/// Buffs are identified by name, since Remove, Contains and the indexer all take the name
		/// passed here.
		/// </summary>
		void Add(int value, string name);
		void Add(ICharacterSkillBuff buff);
		void Remove(string name);
		ICharacterSkillBuff this[string name] { get; }
		int Count { get; }
		bool Contains(string name);
		string[] BuffNames { get; }
	}
}

namespace Tormeria.EmuTools.Interface.Skills.Item
{
	public interface IBase
	{
		int Percentage { get; set; }
		int SkillID { get; set; }
	}

	public interface IBaseCollection
	{
		IBase this[int index] { get; }
		int Count { get; }
	}

	public interface ISkillItem
	{
		int ID { get; }
		IBaseCollection BaseSkills { get; }
	}

	public interface ISkillCategory
	{
		ISkillItem this[int index] { get; }
		int Count { get; }
		int ID { get; }
		string Name { get; }
	}

	public interface ISkillCategoryCollection
	{
		ISkillCategory this[string name] { get; }
		ISkillCategory this[int ID] { get; }
		int Count { get; }
		int[] GetIDs();
	}

	public interface ISkillItemCollection
	{
		ISkillItem this[int ID] { get; }
		ISkillItem GetByIndex(int index);
		bool ContainsID(int ID);
		ISkillCategoryCollection Categories { get; }
		int Count { get; }
	}
}

namespace Tormeria.EmuTools.Interface.Skills.Profession
{
	public interface ISkillCost
	{
		double Cost { get; }
		int SkillID { get; }
	}

	public interface ISkillCostCollection
	{
		ISkillCost this[int skillID] { get; }
		int Count { get; }
	}

	public interface ITitleLevelIncrease
	{
		int hp { get; }
		int np { get; }
	}

	public interface ITitleLevelIncreaseCollection
	{
		int Count { get; }
		ITitleLevelIncrease this[int titleLevel] { get; }
	}

	public interface IProfessionSkill
	{
		ISkillCostCollection SkillCosts { get; }
		ITitleLevelIncreaseCollection TitleLevels { get; }
		int ID { get; }
		string Name { get; }
	}

	public interface IProfessionSkillCollection
	{
		/// <summary>
		/// Keys come from GetIDs. The equipment page adds one filter entry per ID, in GetIDs order,
		/// after its "All" entry.
		/// </summary>
		IProfessionSkill this[int ID] { get; }
		int Count { get; }
		int[] GetIDs();
	}
}

namespace Tormeria.EmuTools.Interface.Skills.Title
{
	public interface ISkillTitleMap
	{
		int MaxValue { get; }
		double MaxCost { get; }
		int IncreasePerLevel { get; }
	}

	public interface ITitleLevel
	{
		int IPPerLevel { get; }
		ISkillTitleMap this[int index] { get; }
		int Count { get; }
		int TitleLevel { get; }
		ISkillTitleMap GetForCost(double skillCost);
		int SkillCapFromLevel { get; }
		int StartLevel { get; }
	}

	public interface ITitleLevelCollection
	{
		/// <summary>
		/// Indexed by title level, separately from the character-level lookups GetIPTitle and
		/// GetSkillTitleCap.
		/// </summary>
		ITitleLevel this[int titleLevel] { get; }
		int Count { get; }
		ITitleLevel GetIPTitle(int characterLevel);
		ITitleLevel GetSkillTitleCap(int characterLevel);
		int StartIP { get; }
	}
}
