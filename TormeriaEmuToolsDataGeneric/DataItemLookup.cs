/*
 * Answers item queries from an XML data file in the working directory, either by streaming the
 * file on each call or, after PreLoadFile, from an in-memory list. Initialise must run first,
 * because it sets the file path and the directory. FindItems keeps items whose effects and
 * requirements cover the requested ones and whose slots pass the filter; FindItem fetches one item
 * by name. Both the streamed and the preloaded paths build items with ParseDataItem.
 */
using System;
using System.IO;
using System.Collections;
using System.Xml;
using AODB.Utilities;
using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Index;
namespace Tormeria.EmuTools.Data.Generic
{
	public class DataItemLookup : IDataItemLookup
	{
		private const string DATA_FILE = "items.xml";
		private static Lookup Lookup = new Lookup();
		private IIndexItems indexItems = null;
		private IIndexItems alternateIndexItems = null;
		private IDataItems _DataItems = new DataItems();
		private bool _PreLoaded = false;
		private string dataFile;
		private string workingDirectory;

		#region IAODBData Members

		public event System.EventHandler OnParseItem;
		public void Initialise(string workingDirectory)
		{
			dataFile = System.IO.Path.Combine(workingDirectory, DATA_FILE);
			this.workingDirectory = workingDirectory;
		}

		public IDataItems FindItems(string name, IEffects effects, IRequirements requirements, string slot)
		{
			// The name filter runs after the full query: it is a case-insensitive substring test,
			// so "blade" keeps "Big Blade", and an empty name returns the unfiltered result.
			IDataItems items = this.FindItems(effects, requirements, slot);
			IDataItems tmpItems = new DataItems();
			if(name != String.Empty)
			{
				foreach(IDataItem item in items.Items)
				{
					if(item.Name.ToLower().IndexOf(name.ToLower()) >= 0)
					{
						tmpItems.Add(item);
					}
				}
			}
			else
			{
				tmpItems = items;
			}
			
			return tmpItems;
			
		}

		public IDataItems FindItems(IEffects effects, IRequirements requirements, string slot)
		{
			DataItems returnItems = new DataItems();
			ArrayList slots;
			if(_PreLoaded)
			{
				foreach(IDataItem item in _DataItems.Items)
				{
					if(ContainsEffects(effects, item) && ContainsRequirements(requirements, item))
					{
						// An empty slot string keeps every matching item. Otherwise the string is
						// split on '|' and the item is kept if it has any of those slots; for
						// example, "A|B" keeps an item with slot B, and the break stops a second
						// add when the item has both slots.
						if(slot.Length == 0)
						{
							returnItems.Add(item);
						}
						else
						{
							slots = new ArrayList(slot.Split(new char[]{'|'}));
							foreach(string tmpSlot in slots)
							{
								if(item.Slots.Contains(tmpSlot))
								{
									returnItems.Add(item);
									break;
								}
							}
						}
					}
				}
			}
			else
			{
				XmlTextReader reader= this.Start();
				IDataItem item;
				ArrayList slotList;
				while((item = NextItem(reader)) != null)
				{
					if(ContainsEffects(effects, item) && ContainsRequirements(requirements, item))
					{
						if(slot.Length == 0)
						{
							returnItems.Add(item);
						}
						else
						{
							slotList = new ArrayList(slot.Split(new char[]{'|'}));
							foreach(string tmpSlot in slotList)
							{
								if(item.Slots.Contains(tmpSlot))
								{
									returnItems.Add(item);
									break;
								}
							}
						}
					}
				}
				reader.Close();
			}
			return returnItems;
		}

		private bool ContainsRequirements(IRequirements requirements, IDataItem item)
		{
			bool prof = true;
			bool breed = true;
			bool side = true;
			bool retVal = true;
			// A later profession, breed or side requirement overwrites the result of an earlier
			// one of the same kind, so only the last counts; any other requirement that fails ends
			// the loop at once.
			for(int i = 0; i < requirements.Count(); i++)
			{
				IRequirement requirement = requirements[i];

				if( (requirement.ID == Lookup.AttributeNum("Profession")) || 
					(requirement.ID == Lookup.AttributeNum("VisualProfession")) )
				{
					// Profession, breed and side are checked against the first QL's requirements,
					// while other requirements are checked against the last QL in SupportsReq.
					prof = SupportsProfession(requirement.Value, item.QLs[0].Requirements);
				}
				else if (requirement.ID == Lookup.AttributeNum("Breed"))
				{
					breed = SupportsBreed(requirement.Value, item.QLs[0].Requirements);
				}
				else if (requirement.ID == Lookup.AttributeNum("Side"))
				{
					side = SupportsSide(requirement.Value, item.QLs[0].Requirements);
				}
				else
				{
					retVal = SupportsReq(requirement, item);
					if(retVal == false)
					{
						break;
					}
				}
			}

			if(prof == true && breed == true && side == true)
			{
				return retVal;
			}
			else
			{
				return false;
			}
		}
		private bool SupportsReq(IRequirement req, IDataItem item)
		{
			IItemQL ql = item.QLs[item.QLs.Count()-1];
			// Any operator other than empty, "2" or "3" passes without a check; "2" also accepts
			// equal values, so an item value of 100 passes a request of 100.
			if(req.Operator == String. Empty)
			{
				//Normal comparison, just check if it exists
				if(ql.Requirements.GetByID(req.ID) != null)
				{
					return true;
				}
				else
				{
					return false;
				}
			}
			else if(req.Operator == "2")
			{
				//Comparison operator (raw)>raw
				IRequirement itemReq = ql.Requirements.GetByID(req.ID);
				if(itemReq == null)
				{
					return false;
				}
				if(itemReq.Value >= req.Value)
				{
					return true;
				}
				else
				{
					return false;
				}
				
			}
			else if(req.Operator == "3")
			{
				//Comparison operator (raw)<raw
				IRequirement itemReq = ql.Requirements.GetByID(req.ID);
				if(itemReq == null)
				{
					return false;
				}
				if(itemReq.Value <= req.Value)
				{
					return true;
				}
				else
				{
					return false;
				}
			}
			else
			{
				return true;
			}
		}

		private bool SupportsSide(int sideID, IRequirements requirements)
		{
			// Starts true, so an item with no side requirement suits every side. A requirement
			// with a matching value decides at once: false when its operator parses to 24, true
			// otherwise. A non-matching value whose operator is not 24 sets false, but the scan
			// goes on, so a later match can still return true. The operator must parse as a
			// number, or long.Parse throws.
			bool retVal = true;
			for(int i = 0; i < requirements.Count(); i++)
			{
				IRequirement requirement = requirements[i];

				if (requirement.ID == Lookup.AttributeNum("Side"))
				{
					if((requirement.Value == sideID) && (long.Parse(requirement.Operator) == 24))
					{
						return false;
					}
					else if(requirement.Value == sideID)
					{
						return true;
					}
					else if(long.Parse(requirement.Operator) != 24)
					{
						retVal = false;
					}
				}
			}
			return retVal;
		}

		private bool SupportsBreed(int breedID, IRequirements requirements)
		{
			// Same rules as SupportsSide, applied to breed requirements.
			bool retVal = true;
			for(int i = 0; i < requirements.Count(); i++)
			{
				IRequirement requirement = requirements[i];

				if (requirement.ID == Lookup.AttributeNum("Breed"))
				{
					if((requirement.Value == breedID) && (long.Parse(requirement.Operator) == 24))
					{
						return false;
					}
					else if(requirement.Value == breedID)
					{
						return true;
					}
					else if(long.Parse(requirement.Operator) != 24)
					{
						retVal = false;
					}
				}
			}
			return retVal;
		}

		private bool SupportsProfession(int profID, IRequirements requirements)
		{
			// Same rules as SupportsSide; Profession and VisualProfession requirements are both
			// compared against profID.
			bool retVal = true;
			for(int i = 0; i < requirements.Count(); i++)
			{
				IRequirement requirement = requirements[i];

				if( (requirement.ID == Lookup.AttributeNum("Profession")) || 
					(requirement.ID == Lookup.AttributeNum("VisualProfession")) )
				{
					if((requirement.Value == profID) && (long.Parse(requirement.Operator) == 24))
					{
						return false;
					}
					else if(requirement.Value == profID)
					{
						return true;
					}
					else if(long.Parse(requirement.Operator) != 24)
					{
						retVal = false;
					}
				}
			}
			return retVal;
		}

		private bool ContainsEffects(IEffects effects, IDataItem item)
		{
			// Every requested effect must exist on the first QL, and a positive requested value
			// must also be reached by that effect on the last QL; a request of 50 fails when the
			// last QL gives 40. Zero or negative requests test presence only, and an empty request
			// matches any item.
			for(int i = 0; i < effects.Count(); i++)
			{
				bool found = false;
				IEffect requestedEffect = effects[i];
				if(item.QLs[0].Effects.GetByID(requestedEffect.ID) != null)
				{
					//Pattern must support minimum value requirement
					if(requestedEffect.Value > 0)
					{
						if(item.QLs[item.QLs.Count()-1].Effects.GetByID(requestedEffect.ID).Value < requestedEffect.Value)
						{
							return false;
						}
					}
					found = true;
				}

				if(found == false)
				{
					return false;
				}
			}
			return true;
		}
		private XmlTextReader Start()
		{
			XmlTextReader reader = new XmlTextReader(dataFile);
			// A null resolver stops the reader from fetching any external resources the file
			// refers to.
			reader.XmlResolver = null;
			return reader;
			
		}

		private IDataItem NextItem(XmlTextReader reader)
		{
			// ReadOuterXml leaves the reader on the node after the element, which may already be
			// the next "i"; checking Name before calling Read keeps that item from being skipped.
			while(reader.Name == "i" || reader.Read())
			{
				if(reader.Name == "i")
				{
					reader.MoveToContent();
					reader.MoveToFirstAttribute();
					// The item name is taken from the element's first attribute, whatever that
					// attribute is named.
					reader.ReadAttributeValue();
					string name = reader.Value;
					reader.MoveToElement();
					XmlDocument doc = new XmlDocument();
					doc.LoadXml(reader.ReadOuterXml());
					if(OnParseItem != null)
					{
						OnParseItem(this, new EventArgs());
					}
					return ParseDataItem(doc, name);
				}
			}
			return null;
		}
		private IDataItem FindItemFromList(string name)
		{
			return _DataItems[name];
		}
		public IDataItem FindItem (string Name)
		{
			// Preloaded lookups go to the list indexer. Otherwise the file is scanned until the
			// first "i" whose first attribute equals Name, and null is returned when none does.
			if(_PreLoaded)
			{
				return this.FindItemFromList(Name);
			}
			else
			{
				XmlDocument tmpDoc = FindItemElement(Name);
				if(tmpDoc != null)
				{
					return ParseDataItem(tmpDoc, Name);
				}
				else
				{
					return null;
				}
			}
		}
		

		protected IDataItem ParseDataItem(XmlDocument docElement, string Name)
		{
			DataItem item = new DataItem(Name);
			
			//Parse and insert slots
			if(docElement.DocumentElement.Attributes["s"] != null)
			{
				string slots = docElement.DocumentElement.Attributes["s"].InnerText;
				// Slots come from the comma-separated "s" attribute and are trimmed below, so "A,
				// B" gives "A" and "B".
				item.Slots.AddRange(slots.Split(new char[]{','}));
			}
			for(int i = 0; i < item.Slots.Count; i++)
			{
				item.Slots[i] = item.Slots[i].ToString().Trim();
			}


			
			foreach(XmlNode dataItemQL in docElement.DocumentElement.ChildNodes)
			{
				// Each child element is one QL: "ql" is required, "id" defaults to 0, and Link is
				// true only when "l" is exactly "yes".
				int ql = int.Parse(dataItemQL.Attributes["ql"].InnerText);
				int id = 0;
				if(dataItemQL.Attributes["id"] != null)
				{
					id = int.Parse(dataItemQL.Attributes["id"].InnerText);
				}
				ItemQL newQL = new ItemQL(ql, item, id);
				item.QLs.Add(newQL);
				
				if(dataItemQL.Attributes["l"] != null)
				{
					newQL.Link = dataItemQL.Attributes["l"].InnerText == "yes";
				}
				if(dataItemQL.SelectSingleNode("u") != null)
				{
					foreach(XmlNode u in dataItemQL.SelectSingleNode("u").ChildNodes)
					{
						// Children of "u" become effects from "st" and "sv"; children of "t" below
						// become requirements and must also carry "op" and "cop". int.Parse throws
						// on any non-numeric value.
						int type = int.Parse(u.Attributes["st"].InnerText);
						int value = int.Parse(u.Attributes["sv"].InnerText);
						Effect effect = new Effect(type, value);
						newQL.Effects.Add(effect);
					}
				}
				if(dataItemQL.SelectSingleNode("t") != null)
				{
					foreach(XmlNode u in dataItemQL.SelectSingleNode("t").ChildNodes)
					{
						int type = int.Parse(u.Attributes["st"].InnerText);
						int value = int.Parse(u.Attributes["sv"].InnerText);
						string op = u.Attributes["op"].InnerText;
						string cop = u.Attributes["cop"].InnerText;
						Requirement req = new Requirement(type, value, op, cop);
						newQL.Requirements.Add(req);
					}
				}
			}
			return item;

		}
		private XmlDocument FindItemElement (string itemName)
		{
			XmlDocument tmpDoc = null;
			XmlTextReader reader = new XmlTextReader(dataFile);
			reader.XmlResolver = null;
			while(reader.Read())
			{
				if(reader.Name == "i")
				{
					reader.MoveToContent();
					reader.MoveToFirstAttribute();
					reader.ReadAttributeValue();
					if(reader.Value == itemName)
					{
						reader.MoveToElement();
						tmpDoc = new XmlDocument();
						tmpDoc.LoadXml(reader.ReadOuterXml());
						break;
					}
					reader.MoveToElement();
				}
			}
			reader.Close();
			return tmpDoc;
		}
		
		public IIndexItems IndexItems
		{
			get
			{
				if(indexItems == null)
				{
					indexItems = IndexItemsCreator.CreateImplantIndexItems(workingDirectory);
				}
				return indexItems;
			}
		}

		public IIndexItems AlternateIndexItems
		{
			get
			{
				if(alternateIndexItems == null)
				{
					alternateIndexItems = IndexItemsCreator.CreateAlternateImplantIndexItems(this);
				}
				return alternateIndexItems;
			}
		}

		
		public IDataItems DataItems
		{
			get
			{
				// Returns null until PreLoadFile has finished, including while it is still adding
				// items.
				if(this.PreLoaded == false)
				{
					return null;
				}
				return _DataItems;
			}
		}
		public void PreLoadFile()
		{
			XmlTextReader reader= this.Start();
			IDataItem item;
			while((item = NextItem(reader)) != null)
			{
				_DataItems.Add(item);
			}
			reader.Close();
			// Link IDs are resolved only after every item has been added, and _PreLoaded is set
			// last, so queries switch to the list only once it is complete.
			_DataItems.ParseLinkIDs();
			_PreLoaded = true;

		}
		public bool PreLoaded
		{
			get
			{
				return _PreLoaded;
			}
		}

		public IInterpolater GetInterpolater()
		{
			return new Interpolater();
		}

		#endregion
	}
}
