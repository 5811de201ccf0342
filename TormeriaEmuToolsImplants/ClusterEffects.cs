/*
 * Groups single-slot data items into per-slot lists of cluster effects. LoadClusters asks the
 * lookup to preload its file, and only when that succeeds does SplitClusters walk every data item.
 * Each new slot name gets a ClusterSlot whose three lists start with a blank placeholder entry.
 * Each item gets its own interpolater over its QL range and is filed into the Shiny, Bright or
 * Faded list by its type. Setting ClusterSlot.Level later re-interpolates every item in that slot.
 */
using System;
using System.Collections;
using System.Windows.Forms;

using Tormeria.EmuTools.Interface.Data;

namespace Tormeria.EmuTools.Implants
{
	internal class ClusterEffects
	{		
		private IDataItemLookup DataManager;
		public Hashtable Slots = new Hashtable();
		
		public ClusterEffects(IDataItemLookup dataManager)
		{			
			DataManager = dataManager;	
		}
		
		public void LoadClusters()
		{			
			DataManager.PreLoadFile();
			
			if(DataManager.PreLoaded)
			{
				SplitClusters();
			}
		}
		
		private void SplitClusters()
		{
			string slotName;
			ClusterSlot slot;
			IInterpolater interpolater;
			ClusterItem item;
						
			foreach(IDataItem dataItem in DataManager.DataItems.Items)
			{			
				
				// Don't load "half-bright" clusters, they require mods.
				if(dataItem.Slots.Count == 1)
				{
					slotName = dataItem.Slots[0].ToString();
					
					if(!Slots.ContainsKey(slotName))
					{
						slot = new ClusterSlot();
						slot.Slot = slotName;		
						
						Slots.Add(slotName, slot);
						
						// Placeholders hold no data item, so they show as empty text, report Buff
						// -1 and an interpolated value of 0, and sort first under the empty key.
						slot.Shiny.Add(string.Empty, new ClusterItem(null, null));
						slot.Bright.Add(string.Empty, new ClusterItem(null, null));
						slot.Faded.Add(string.Empty, new ClusterItem(null, null));
						
					
					}
					
					slot = (ClusterSlot)Slots[slotName];					
					// A fresh interpolater per item lets each item be re-interpolated on its own
					// when a slot's Level changes.
					interpolater = DataManager.GetInterpolater();
					interpolater.QLRange = dataItem.QLs;					
					// Items start interpolated at level 1 until a Level is set.
					interpolater.Interpolate(1);								
					item = new ClusterItem(dataItem, interpolater);
					slot.Add(item);										
				}
			}
		}
	}		
	
	internal class ClusterItem
	{
		private IDataItem DataItem;
		private IInterpolater Interpolater;
		
		private string name;
		private string type;
		
		public ClusterItem(IDataItem dataItem, IInterpolater interpolater)
		{
			DataItem = dataItem;
			Interpolater = interpolater;		
			
			if(DataItem == null)
			{
				return;
			}
			
			// The data name must hold at least one '|': "Strength|Shiny" gives name "Strength" and
			// type "Shiny", while a name without '|' throws IndexOutOfRangeException on the next
			// line.
			name		= DataItem.Name.Split(new char[] {'|'})[0];
			type 		= DataItem.Name.Split(new char[] {'|'})[1];						
		}
		
		public override string ToString()
		{			
			if(DataItem == null)
			{
				return string.Empty;
			}
			
			return name + " " + InterpolatedValue;
		}
		
		public string Name
		{
			get
			{
				if(DataItem == null)
				{
					return string.Empty;
				}
				
				return name;
			}
		}
		
		public int Level
		{
			set
			{
				if(Interpolater != null)
				{
					Interpolater.Interpolate(value);
				}
			}
		}
		
		public string SlotType
		{
			get
			{
				return type;
			}
		}
		
		public int Buff
		{
			get
			{
				if(Interpolater == null)
				{
					return -1;
				}
				
				// Only the first effect's ID is reported.
				return Interpolater.Value.Effects[0].ID;
			}
		}
		
		public int InterpolatedValue
		{
			get
			{
				try
				{
					// Any failure, such as the placeholder's null interpolater, yields 0.
					return Interpolater.Value.Effects[0].Value;
				}
				catch(Exception)
				{
				}
				
				return 0;
			}
		}				
	}
	
	internal class ClusterSlot
	{
		private string slot = string.Empty;
		private SortedList shiny = new SortedList();
		private SortedList bright = new SortedList();
		private SortedList faded = new SortedList();
		public Hashtable Interpolators = new Hashtable();
		
		
		/// <summary>
		/// Placeholders ignore the new level because their interpolater is null.
		/// </summary>
		public int Level
		{
			set
			{
				foreach(ClusterItem item in this.shiny.Values)
				{
					item.Level = value;
				}
				
				foreach(ClusterItem item in bright.Values)
				{
					item.Level = value;
				}
				
				foreach(ClusterItem item in faded.Values)
				{
					item.Level = value;
				}
			}
		}
		
		public ClusterSlot()
		{
			
		}
		
		/// <summary>
		/// Types other than the three are dropped silently, and a repeated name in one list makes
		/// SortedList.Add throw ArgumentException.
		/// </summary>
		public void Add(ClusterItem item)
		{
			switch(item.SlotType)
			{
				case "Shiny":
					this.shiny.Add(item.Name, item);
					break;
					
				case "Bright":
					this.bright.Add(item.Name, item);
					break;
					
				case "Faded":
					this.faded.Add(item.Name, item);
					break;
			}
		}
		
		public string Slot
		{
			get
			{
				return slot;
			}
			set
			{
				slot = value;
			}
		}
		
		public SortedList Shiny
		{
			get
			{
				return shiny;
			}
		}
		
		public SortedList Bright
		{
			get
			{
				return bright;
			}
		}
		
		public SortedList Faded
		{
			get
			{
				return faded;
			}
		}						
	}	
}
