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
		private const String MARTIAL_INDEX     = "Martial Artist_items_idx.xml";
		private const String META_INDEX	       = "Meta-Physicist_items_idx.xml";
		private const String NANO_INDEX        = "Nano-Technician_items_idx.xml";
		private const String SHADE_INDEX       = "Shade_items_idx.xml";
		private const String SOLDIER_INDEX     = "Soldier_items_idx.xml";
		private const String TRADER_INDEX      = "Trader_items_idx.xml";
		#endregion

		#region static functions
		public static IIndexItems CreateImplantIndexItems(String WorkingDirectory)
		{	
			IndexItemsNano IIIContainer = new IndexItemsNano();
			IIIContainer.SetWorkingDirectory(WorkingDirectory);
			IIIContainer.SetFile("Generic", GENERIC_INDEX);
			IIIContainer.SetFile("Adventurer", ADVENTURER_INDEX);
			IIIContainer.SetFile("Agent", AGENT_INDEX);
			IIIContainer.SetFile("Bureaucrat", BUREAUCRAT_INDEX);
			IIIContainer.SetFile("Doctor", DOCTOR_INDEX);
			IIIContainer.SetFile("Enforcer", ENFORCER_INDEX);
			IIIContainer.SetFile("Engineer", ENGINEER_INDEX);
			IIIContainer.SetFile("Fixer", FIXER_INDEX);
			IIIContainer.SetFile("Keeper", KEEPER_INDEX);
			IIIContainer.SetFile("Martial Artist", MARTIAL_INDEX);
			IIIContainer.SetFile("Meta-Physicist", META_INDEX);
			IIIContainer.SetFile("Nano-Technician", NANO_INDEX);
			IIIContainer.SetFile("Shade", SHADE_INDEX);
			IIIContainer.SetFile("Soldier", SOLDIER_INDEX);
			IIIContainer.SetFile("Trader", TRADER_INDEX);				
			
			return IIIContainer;
		}

		public static IIndexItems CreateAlternateImplantIndexItems(DataItemLookup itemLookup)
		{
			return null;

		}		
		#endregion
		
	}
}
