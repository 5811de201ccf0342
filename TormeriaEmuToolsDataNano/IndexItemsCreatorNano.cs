/*
 * Builds a nano index object that knows where its files live but has read nothing yet. Each
 * profession name is mapped to its index file name, and the working directory is stored
 * separately. The paths are joined only when Load or LoadAll runs. Callers must therefore set
 * Profesion to one of these exact keys before calling Load, or use LoadAll to read every mapping.
 */
using System;

using Tormeria.EmuTools.Interface.Index;

namespace Tormeria.EmuTools.Data.Nano
{
	internal class IndexItemsCreatorNano
	{
		#region constants
		private const String ALL_INDEX		   = "all_items_idx.xml";
		private const String GENERIC_INDEX     = "generic_items_idx.xml";
		private const String ADVENTURER_INDEX  = "Adventurer_items_idx.xml";
		private const String AGENT_INDEX       = "Agent_items_idx.xml";
		private const String BUREAUCRAT_INDEX  = "Bureaucrat_items_idx.xml";
		private const String DOCTOR_INDEX      = "Doctor_items_idx.xml";
		private const String ENFORCER_INDEX    = "Enforcer_items_idx.xml";
		private const String ENGINEER_INDEX    = "Engineer_items_idx.xml";
		private const String FIXER_INDEX 	   = "Fixer_items_idx.xml";
		private const String KEEPER_INDEX	   = "Keeper_items_idx.xml";
		/// <summary>
		/// The file name contains a space, as does its key "Martial Artist"; a profession string
		/// passed to Load must match the key exactly, spaces and hyphens included.
		/// </summary>
		private const String MARTIAL_INDEX     = "Martial Artist_items_idx.xml";
		private const String META_INDEX	       = "Meta-Physicist_items_idx.xml";
		private const String NANO_INDEX        = "Nano-Technician_items_idx.xml";
		private const String SHADE_INDEX       = "Shade_items_idx.xml";
		private const String SOLDIER_INDEX     = "Soldier_items_idx.xml";
		private const String TRADER_INDEX      = "Trader_items_idx.xml";
		#endregion

		#region static functions
		/// <summary>
		/// Registers fifteen mappings, Generic plus fourteen professions, and returns the object
		/// without loading any file.
		/// </summary>
		public static IIndexItems CreateImplantIndexItems(String WorkingDirectory)
		{	
			IndexItemsNano items = new IndexItemsNano();
			// The directory is only stored here and joined to each file name at load time, so its
			// order relative to the SetFile calls does not matter.
			items.SetWorkingDirectory(WorkingDirectory);
			// The "Generic" key is the same text as FILE_KEY_GENERIC in IndexItemsNano.
			items.SetFile("Generic", GENERIC_INDEX);
			items.SetFile("Adventurer", ADVENTURER_INDEX);
			items.SetFile("Agent", AGENT_INDEX);
			items.SetFile("Bureaucrat", BUREAUCRAT_INDEX);
			items.SetFile("Doctor", DOCTOR_INDEX);
			items.SetFile("Enforcer", ENFORCER_INDEX);
			items.SetFile("Engineer", ENGINEER_INDEX);
			items.SetFile("Fixer", FIXER_INDEX);
			items.SetFile("Keeper", KEEPER_INDEX);
			items.SetFile("Martial Artist", MARTIAL_INDEX);
			items.SetFile("Meta-Physicist", META_INDEX);
			items.SetFile("Nano-Technician", NANO_INDEX);
			items.SetFile("Shade", SHADE_INDEX);
			items.SetFile("Soldier", SOLDIER_INDEX);
			items.SetFile("Trader", TRADER_INDEX);				
			
			return items;
		}

		public static IIndexItems CreateAlternateImplantIndexItems(DataItemLookup itemLookup)
		{
			return null;

		}		
		#endregion
		
	}
}
