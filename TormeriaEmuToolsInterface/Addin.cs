/*
 * Declares the contracts between the skill emulator host and its add-in pages. A page supplies a
 * display, summed buffs and lifecycle calls, and can save and load its state as XML through
 * ISaveData. It reaches host data through ISkillEmulator. The equipment page implements both page
 * interfaces and reads DataLoader entries in Initialise, so SkillEmulator must be set before
 * Initialise runs.
 */
using System;
using System.Windows.Forms;
using System.Xml;
using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Skills.Breed;
using Tormeria.EmuTools.Interface.Skills.Character;
using Tormeria.EmuTools.Interface.Skills.Item;
using Tormeria.EmuTools.Interface.Skills.Profession;
using Tormeria.EmuTools.Interface.Skills.Title;

namespace Tormeria.EmuTools.Interface.Addin
{
	public delegate void InfoEventHandler(string text);

	/// <summary>
	/// EquipmentPage's SaveData returns null until Initialise has run, and its LoadData expects the
	/// "utilities" element that SaveData writes.
	/// </summary>
	public interface ISaveData
	{
		XmlDocument SaveData();
		void LoadData(XmlDocument doc);
		void Clear();
		string CurrentItemID { get; }
		string FileExtension { get; }
	}

	public interface IAddinPage
	{
		string Title { get; }
		string Name { get; }
		UserControl Display { get; }
		MainMenu SubMenu { get; }
		void Initialise(string workingDirectory);
		void UnInitialise();
		void Activate();
		void Leave();
		event InfoEventHandler OnInfo;
		/// <summary>
		/// This is write-only. The equipment page subscribes to value.Character in this setter, so
		/// a null value throws there.
		/// </summary>
		ISkillEmulator SkillEmulator { set; }
		IEffects Buffs { get; }
		bool Initialised { get; }
		event EventHandler OnDataChanged;
	}

	public interface ISkillEmulator
	{
		ISkillItemCollection Skills { get; }
		IBreedCollection Breeds { get; }
		ICharacter Character { get; }
		ITitleLevelCollection TitleLevels { get; }
		IProfessionSkillCollection Professions { get; }
		IConfigSettings ConfigSettings { get; }
		IDataLoader DataLoader { get; }
	}

	public interface IConfigSetting
	{
		string Value { get; set; }
		string Name { get; }
	}

	public interface IConfigSettings
	{
		void Load();
		/// <summary>
		/// The equipment page looks settings up by name, as with "filtercharsettings", and compares
		/// Value to "1".
		/// </summary>
		IConfigSetting this[string name] { get; }
		bool Contains(string name);
		void Add(string name, string value);
		void Save();
	}

	public interface IDataLoader
	{
		void Load();
		/// <summary>
		/// Lookups are fetched by name, such as "Equipment" and "Weapons" in the equipment page.
		/// </summary>
		IDataItemLookup this[string name] { get; }
		bool Contains(string name);
		string GetDataItemNames();
	}
}

namespace Tormeria.EmuTools.Interface.Addin.Default
{
	public interface IAddinDefaultPage
	{
		string Title { get; }
		string Name { get; }
		UserControl Display { get; }
		MainMenu SubMenu { get; }
		void Initialise(string workingDirectory);
		void UnInitialise();
		void Activate();
		void Leave();
		event InfoEventHandler OnInfo;
		/// <summary>
		/// Unlike IAddinPage, the default page exposes the emulator for reading.
		/// </summary>
		ISkillEmulator SkillEmulator { get; }
		void UpdateBuffs(IEffects buffs, string sourceName);
	}
}
