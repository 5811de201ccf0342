/*
 * Builds the emulator's data objects on demand from files named in a configuration and hands them
 * out through interface-typed properties. Each property calls a private getter that creates its
 * object on first use, loads it, caches it in a field and returns that same instance afterwards.
 * Every file-backed getter goes through GetSettingsObject first, so the configuration is read
 * before any data file, and each configured path is joined to the working directory. The character
 * object reads no file here and is built around this emulator instance.
 */
using Config = Tormeria.EmuTools.Addin.Config;
using Breed = Tormeria.EmuTools.Skills.Breed;
using Profession = Tormeria.EmuTools.Skills.Profession;
using SkillItem = Tormeria.EmuTools.Skills.Item;
using Title = Tormeria.EmuTools.Skills.Title;
using Character = Tormeria.EmuTools.Skills.Character;

using System.IO;

using Addin = Tormeria.EmuTools.Addin;
using Interface = Tormeria.EmuTools.Interface;
using Tormeria.EmuTools.Interface.Skills.Character;
using Tormeria.EmuTools.Interface.Skills.Item;
using Tormeria.EmuTools.Interface.Skills.Title;
using Tormeria.EmuTools.Interface.Skills.Profession;
using Tormeria.EmuTools.Interface.Skills.Breed;


namespace Tormeria.EmuTools
{
	public class SkillEmulator : Interface.Addin.ISkillEmulator
	{


		/// <summary>
		/// The base for the configuration and for every configured relative path. It is set once,
		/// in the constructor.
		/// </summary>
		string WorkingDirectory;
		Config.ConfigSettings configSettings = null;
		Breed.Breeds breeds = null;
		Profession.ProfessionSkillCollection professions = null;
		SkillItem.SkillItemCollection skills = null;
		Title.TitleLevelCollection titles = null;
		Character.Character character = null;
		Addin.DataLoader dataLoader = null;


		public SkillEmulator(string workingDirectory)
		{
			this.WorkingDirectory = workingDirectory;
		}

		/// <summary>
		/// Constructs and loads the settings only on the first call. Every other file-backed getter
		/// depends on it to look up its file key.
		/// </summary>
		private Config.ConfigSettings GetSettingsObject()
		{
			if(configSettings == null)
			{
				this.configSettings  = new Config.ConfigSettings(WorkingDirectory);
				this.configSettings.Load();
			}
			return configSettings;
		}
		
		private Profession.ProfessionSkillCollection GetProfessionsObject()
		{
			if(this.professions == null)
			{
				// Path.Combine returns the second argument unchanged when it is rooted, so an
				// absolute path in the settings overrides the working directory.
				string filepath = this.GetSettingsObject()["professionfile"].Value;
				filepath = Path.Combine(this.WorkingDirectory, filepath);
				
				this.professions = new Profession.ProfessionSkillCollection(filepath);
				this.professions.Load();
			}
			return this.professions;
		}
		
		private SkillItem.SkillItemCollection GetSkillsObject()
		{
			if(this.skills == null)
			{
				string filepath = this.GetSettingsObject()["skillsfile"].Value;
				filepath = Path.Combine(this.WorkingDirectory, filepath);
				
				this.skills = new SkillItem.SkillItemCollection(filepath);
				this.skills.Load();
			}
			return this.skills;
		}
		
		private Breed.Breeds GetBreedsObject()
		{
			if(this.breeds == null)
			{
				string filepath = this.GetSettingsObject()["racefile"].Value;
				filepath = Path.Combine(this.WorkingDirectory, filepath);
				
				this.breeds = new Breed.Breeds(filepath);
				this.breeds.Load();
			}
			return this.breeds;
		}
		
		private Title.TitleLevelCollection GetTitlesObject()
		{
			if(this.titles == null)
			{
				string filepath = this.GetSettingsObject()["titlefile"].Value;
				filepath = Path.Combine(this.WorkingDirectory, filepath);
								
				this.titles = new Title.TitleLevelCollection(filepath);
				this.titles.Load();
			}
			return this.titles;
		}
		
		private Character.Character GetCharacterObject()
		{
			if(this.character == null)
			{
				// Takes this emulator rather than a file path, so it is created lazily like the
				// others but loads no file here.
				this.character = new Character.Character(this);
			}
			return this.character;
		}
		
		
		/// <summary>
		/// Needs two settings, the loader file and a data directory, and resolves both against the
		/// working directory before Load runs.
		/// </summary>
		private Interface.Addin.IDataLoader GetDataLoaderObject()
		{
			if(this.dataLoader == null)
			{
				string filepath = this.GetSettingsObject()["dataloaderfile"].Value;
				filepath = Path.Combine(this.WorkingDirectory, filepath);

				string directory = this.GetSettingsObject()["datadirectory"].Value;
				directory = Path.Combine(this.WorkingDirectory, directory);
				
				this.dataLoader = new Addin.DataLoader(filepath, directory);
				this.dataLoader.Load();
			}
			return dataLoader;
		}
		
		/// <summary>
		/// Reading any of these properties for the first time can trigger file loading.
		/// </summary>
		public Interface.Skills.Item.ISkillItemCollection Skills
		{
			get {
				return GetSkillsObject();
			}
		}
		
		public Interface.Skills.Breed.IBreedCollection Breeds
		{
			get {
				return GetBreedsObject();
			}
		}
		
		public Interface.Skills.Character.ICharacter Character
		{
			get {
				return GetCharacterObject();
			}
		}
		
		public Interface.Skills.Title.ITitleLevelCollection TitleLevels
		{
			get {
				return GetTitlesObject();
			}
		}
		
		public Interface.Skills.Profession.IProfessionSkillCollection Professions
		{
			get {
				return GetProfessionsObject();
			}
		}
		
		public Interface.Addin.IConfigSettings ConfigSettings
		{
			get {
				return GetSettingsObject();
			}
		}
		
		public Interface.Addin.IDataLoader DataLoader
		{
			get {
				return GetDataLoaderObject();
			}
		}
	}




}
