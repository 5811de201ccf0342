/*
 * Builds IndexItems objects with every profession's lookup registered up front. The lookup is
 * either an XML index file name under a working directory or an integer value passed to
 * IndexItemsEx together with a DataItemLookup. Callers get the result through the IIndexItems
 * interface and choose a profession on it before loading slots.
 */
using Tormeria.EmuTools.Interface.Index;

namespace Tormeria.EmuTools.Data.Generic
{
	/// <summary>
	/// Creates IndexItems objects for each profession.
	/// </summary>
	internal class IndexItemsCreator
	{
		/// <summary>
		/// Each name is combined with the working directory by IndexItems.Load, so no directory
		/// part is included here.
		/// </summary>
		private const string ALL_INDEX			= "all_items_idx.xml";
		private const string GENERIC_INDEX		= "generic_items_idx.xml";
		private const string ADVENTURER_INDEX	= "Adventurer_items_idx.xml";
		private const string AGENT_INDEX		= "Agent_items_idx.xml";
		private const string BUREAUCRAT_INDEX	= "Bureaucrat_items_idx.xml";
		private const string DOCTOR_INDEX		= "Doctor_items_idx.xml";
		private const string ENFORCER_INDEX		= "Enforcer_items_idx.xml";
		private const string ENGINEER_INDEX		= "Engineer_items_idx.xml";
		private const string FIXER_INDEX		= "Fixer_items_idx.xml";
		private const string KEEPER_INDEX		= "Keeper_items_idx.xml";
		private const string MARTIAL_INDEX		= "Martial Artist_items_idx.xml";
		private const string META_INDEX			= "Meta-Physicist_items_idx.xml";
		private const string NANO_INDEX			= "Nano-Technician_items_idx.xml";
		private const string SHADE_INDEX		= "Shade_items_idx.xml";
		private const string SOLDIER_INDEX		= "Soldier_items_idx.xml";
		private const string TRADER_INDEX		= "Trader_items_idx.xml";


		/// <summary>
		/// Registers the generic and "All" files plus one file per profession. The generic entry
		/// uses the same key as IndexItems.FILE_KEY_GENERIC, so loading any single profession also
		/// merges the generic file's groups.
		/// </summary>
		public static IIndexItems CreateImplantIndexItems(string WorkingDirectory)
		{
			IndexItems items = new IndexItems();
			items.SetWorkingDirectory(WorkingDirectory);
			items.SetFile("GENERIC", GENERIC_INDEX);
			items.SetFile("All", ALL_INDEX);

			items.SetFile("Adventurer",		ADVENTURER_INDEX);
			items.SetFile("Agent",			AGENT_INDEX);
			items.SetFile("Bureaucrat",		BUREAUCRAT_INDEX);
			items.SetFile("Doctor",			DOCTOR_INDEX);
			items.SetFile("Enforcer",		ENFORCER_INDEX);
			items.SetFile("Engineer",		ENGINEER_INDEX);
			items.SetFile("Fixer",			FIXER_INDEX);
			items.SetFile("Keeper",			KEEPER_INDEX);
			items.SetFile("Martial Artist",	MARTIAL_INDEX);
			items.SetFile("Meta-Physicist", META_INDEX);
			items.SetFile("Nano-Technician",NANO_INDEX);
			items.SetFile("Shade",			SHADE_INDEX);
			items.SetFile("Soldier",		SOLDIER_INDEX);
			items.SetFile("Trader",			TRADER_INDEX);
			
			return items;
		}

		/// <summary>
		/// Maps each of the fourteen professions to an integer instead of a file name and registers
		/// neither a generic nor an "All" entry, so "All" is not among the professions set here.
		/// </summary>
		public static IIndexItems CreateAlternateImplantIndexItems(DataItemLookup itemLookup)
		{
			IndexItemsEx items = new IndexItemsEx(itemLookup);

			items.SetFile("Adventurer",		6);
			items.SetFile("Agent",			5);
			items.SetFile("Bureaucrat",		8);
			items.SetFile("Doctor",			10);
			items.SetFile("Enforcer",		9);
			items.SetFile("Engineer",		3);
			items.SetFile("Fixer",			4);
			items.SetFile("Keeper",			14);
			items.SetFile("Martial Artist",	2);
			items.SetFile("Meta-Physicist",	12);
			items.SetFile("Nano-Technician",11);
			items.SetFile("Shade",			15);
			items.SetFile("Soldier",		1);
			items.SetFile("Trader",			7);

			return items;
		}
	}
}
