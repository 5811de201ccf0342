/*
 * Answers item searches over an XML item file, either by streaming the file element by element or
 * from an in-memory list built once by PreLoadFile. Initialise must run first, because every read
 * opens the path it sets. Each item element is copied into its own XmlDocument and turned by
 * ParseDataItem into a DataItem with slots and a list of QLs, each carrying effects and
 * requirements. FindItems keeps items that pass the effect, requirement and slot tests, and
 * FindItem returns one item by name. The _PreLoaded flag picks the source both searches use.
 */
using System;
using System.Collections;
using System.Xml;
using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Index;
using AODB.Utilities;

namespace Tormeria.EmuTools.Data.Generic
{
	/// <summary>
	/// This class loads from the items.xml data file.
	/// </summary>
	public class DataItemLookup : IDataItemLookup
	{
		private const string DATA_FILE = "items.xml";

		string dataFile = "";
		string workingDirectory = "";
		/// <summary>
		/// Static, so one attribute lookup serves every instance; it turns names such as Profession
		/// into the numeric IDs that requirements carry.
		/// </summary>
		static Lookup Lookup = new Lookup();

		IIndexItems indexItems = null;
		IIndexItems alternateIndexItems = null;
		IDataItems _DataItems = new DataItems();

		/// <summary>
		/// Set only at the end of PreLoadFile; while false, searches reread the file and DataItems
		/// returns null.
		/// </summary>
		bool _PreLoaded = false;

		public event EventHandler OnParseItem;

		public void Initialise(string workingDirectory)
		{
			dataFile = System.IO.Path.Combine(workingDirectory, DATA_FILE);
			this.workingDirectory = workingDirectory;
		}

		#region Generic Find
		/// <summary>
		/// Runs the effect, requirement and slot search first; if name is not empty, only items
		/// whose name contains it as a case-sensitive substring are kept, otherwise the full result
		/// is returned.
		/// </summary>
		public IDataItems FindItems(string name, IEffects effects, IRequirements requirements, string slot)
		{
			IDataItems items = FindItems(effects, requirements, slot);
			IDataItems subitems = new DataItems();
			if (name != string.Empty)
			{
				foreach(IDataItem item in items.Items)
					if (item.Name.IndexOf(name) >= 0)
						subitems.Add(item);
			}
			else
				subitems = items;
			return subitems;
		}

		/// <summary>
		/// Has Effects and Requirements have those associated with subitems.
		/// </summary>
		public IDataItems FindItems(IEffects effects, IRequirements requirements, string slot)
		{
			// Both branches apply the same tests in the same order, effects then requirements then
			// slots; only the item source differs.
			DataItems items = new DataItems();

			if (_PreLoaded)
			{
				foreach(IDataItem item in _DataItems.Items)
					if (ContainsEffects(effects, item))
						if (ContainsRequirements(requirements, item))
							if (slot.Length == 0)
								items.Add(item);
							else
							{
								// An empty slot string means no slot test; otherwise it is split
								// on '|' and any one matching part passes, so "Head|Neck" admits
								// an item in either slot. The break keeps an item with both slots
								// from being added twice.
								ArrayList list = new ArrayList(slot.Split('|'));
								foreach(string slt in list)
									if (item.Slots.Contains(slt))
									{
										items.Add(item);
										break;
									}
							}
			}
			else
			{
				IDataItem item;
				// Without preloading, each call opens the file anew, parses every item, raising
				// OnParseItem for each, and closes the reader once NextItem returns null.
				XmlTextReader reader = Start();
				while((item = NextItem(reader)) != null)
					if (ContainsEffects(effects, item))
						if (ContainsRequirements(requirements, item))
							if (slot.Length == 0)
								items.Add(item);
							else
							{
								ArrayList list = new ArrayList(slot.Split('|'));
								foreach(string slt in list)
									if (item.Slots.Contains(slt))
									{
										items.Add(item);
										break;
									}
							}
				reader.Close();
			}

			return items;
		}

		/// <summary>
		/// Profession or VisualProfession, Breed and Side requirements are checked against the
		/// first QL's requirements by the Supports helpers; every other requirement goes to
		/// SupportsReq, which reads the last QL, and its first failure ends the loop. With no
		/// requirements all four flags stay true and the item passes.
		/// </summary>
		private bool ContainsRequirements(IRequirements requirements, IDataItem item)
		{
			bool Prof = true;
			bool Breed = true;
			bool Side = true;
			bool Items = true;
			for(int i = 0; i < requirements.Count(); i++)
			{
				IRequirement req = requirements[i];
				if (req.ID == Lookup.AttributeNum("Profession") || req.ID == Lookup.AttributeNum("VisualProfession"))
					Prof = SupportsProfession(req.Value, item.QLs[0].Requirements);
				else if (req.ID == Lookup.AttributeNum("Breed"))
					Breed = SupportsBreed(req.Value, item.QLs[0].Requirements);
				else if (req.ID == Lookup.AttributeNum("Side"))
					Side = SupportsSide(req.Value, item.QLs[0].Requirements);
				else
				{
					Items = SupportsReq(req, item);
					if (!Items)
						break; // Damn a fail
				}
			}
			return (Prof && Breed && Side && Items);
		}

		/// <summary>
		/// Tests against the item's last QL. An empty operator only needs the attribute to be
		/// present; "2" needs the item's value to be at least the requested one and "3" at most it,
		/// so a request of 200 with "2" passes 250 and fails 150. A missing attribute fails both;
		/// any other operator passes.
		/// </summary>
		private bool SupportsReq(IRequirement req, IDataItem item)
		{
			IItemQL ql = item.QLs[item.QLs.Count()-1];
			if (req.Operator == string.Empty)
			{
				if (ql.Requirements.GetByID(req.ID) == null)
					return false;
				else
					return true;
			}
			else if(req.Operator == "2")
			{
				IRequirement qlReq = ql.Requirements.GetByID(req.ID);
				if(qlReq == null)
					return false;
				else if (qlReq.Value >= req.Value)
					return true;
				else
					return false;
			}
			else if(req.Operator == "3")
			{
				IRequirement qlReq = ql.Requirements.GetByID(req.ID);
				if(qlReq == null)
					return false;
				else if (qlReq.Value <= req.Value)
					return true;
				else
					return false;
			}
			else
				return true;
		}


		/// <summary>
		/// Scans only the item's Side requirements. A value match with operator 24 rejects at once,
		/// a match with any other operator accepts at once, a non-match with 24 is skipped, and any
		/// other non-match marks failure but keeps scanning. With requirements 1 and 2 (operator
		/// 0), side 3 fails and side 2 passes; an item with no Side requirement accepts every side.
		/// </summary>
		private bool SupportsSide(int sideID, IRequirements requirements)
		{
			bool Sides = true;
			for(int i = 0; i < requirements.Count(); i++) // OK, this just looks dirty.
			{
				IRequirement req = requirements[i];
				if (req.ID == Lookup.AttributeNum("Side"))
				{
					if (req.Value == sideID && long.Parse(req.Operator) == 24)
						return false;
					else if (req.Value == sideID)
						return true;
					else if (long.Parse(req.Operator) == 24)
						continue;
					else
						Sides = false;
				}
			}
			return Sides;
		}

		private bool SupportsBreed(int breedID, IRequirements requirements)
		{
			bool Breeds = true;
			for(int i = 0; i < requirements.Count(); i++) // OK, this just looks dirty.
			{
				IRequirement req = requirements[i];
				if (req.ID == Lookup.AttributeNum("Breed"))
				{
					if (req.Value == breedID && long.Parse(req.Operator) == 24)
						return false;
					else if (req.Value == breedID)
						return true;
					else if (long.Parse(req.Operator) == 24)
						continue;
					else
						Breeds = false;
				}
			}
			return Breeds;
		}

		/// <summary>
		/// Same rules as SupportsSide, with Profession and VisualProfession requirements both
		/// scanned.
		/// </summary>
		private bool SupportsProfession(int profID, IRequirements requirements)
		{
			bool Profs = true;
			for(int i = 0; i < requirements.Count(); i++) // OK, this just looks dirty.
			{
				IRequirement req = requirements[i];
				if (req.ID == Lookup.AttributeNum("Profession") || req.ID == Lookup.AttributeNum("VisualProfession"))
				{
					if (req.Value == profID && long.Parse(req.Operator) == 24)
						return false;
					else if (req.Value == profID)
						return true;
					else if (long.Parse(req.Operator) == 24)
						continue;
					else
						Profs = false;
				}
			}
			return Profs;
		}

		/// <summary>
		/// Every requested effect must exist on the first QL. When the requested value is above
		/// zero, the last QL's value must also reach it, so asking for 10 rejects an item whose
		/// last QL gives 8; zero or less checks presence only. An empty effects list passes.
		/// </summary>
		private bool ContainsEffects(IEffects effects, IDataItem item)
		{
			for(int i = 0; i < effects.Count(); i++)
			{
				bool Found = false;
				IEffect eff = effects[i];
				if (item.QLs[0].Effects.GetByID(eff.ID) != null)
				{
					if (eff.Value > 0)
					{
						if (item.QLs[item.QLs.Count()-1].Effects.GetByID(eff.ID).Value < eff.Value)
							return false;
					}
					Found = true;
				}
				if (!Found)
					return false;
			}
			return true;
		}
		#endregion

		#region XML Item Reader Iterators
		private XmlTextReader Start()
		{
			XmlTextReader reader = new XmlTextReader(dataFile);
			reader.XmlResolver = null;
			return reader;
		}
		
		private IDataItem NextItem(XmlTextReader reader)
		{
			// ReadOuterXml leaves the reader on the node after the element, which may already be
			// the next item; testing Name before Read keeps that item from being skipped. The name
			// is taken from the element's first attribute.
			while(reader.Name == "item" || reader.Read())
			{
				if (reader.Name == "item")
				{
					reader.MoveToContent();
					reader.MoveToFirstAttribute();
					reader.ReadAttributeValue();
					string Name = reader.Value;

					reader.MoveToElement();
					XmlDocument doc = new XmlDocument();
					doc.LoadXml(reader.ReadOuterXml());
					if (OnParseItem != null)
						OnParseItem(this, new EventArgs());

					return ParseDataItem(doc, Name);
				}
			}
			return null;
		}
		#endregion

		public IDataItem FindItem(string Name)
		{
			if (_PreLoaded)
			{
				return FindItemFromList(Name);
			}
			else
			{
				XmlDocument doc = FindItemElement(Name);
				if (doc != null)
					return ParseDataItem(doc, Name);
				else
					return null;
			}
		}
		private IDataItem FindItemFromList(string name)
		{
			return _DataItems[name];
		}
		
		/// <summary>
		/// The slots attribute is a comma list, trimmed per entry. Children of the root hold QL
		/// elements, added in file order, so index 0 is the first QL and the last index the final
		/// one the searches read. An absent aoid gives 0, link is true only for "yes", and a
		/// missing value, name, operator or childoperator attribute makes the parse throw.
		/// </summary>
		protected IDataItem ParseDataItem(XmlDocument docElement, string Name)
		{
			DataItem newItem = new DataItem(Name);
			string slots = docElement.DocumentElement.Attributes["slots"].InnerText;
			newItem.Slots.AddRange(slots.Split(','));
			for (int i = 0; i < newItem.Slots.Count; i++)
				newItem.Slots[i] = newItem.Slots[i].ToString().Trim();

			foreach(XmlNode qls in docElement.DocumentElement.ChildNodes)
			{
				foreach(XmlNode ql in qls.ChildNodes)
				{
					int qlFrom = int.Parse(ql.Attributes["value"].InnerText);
					int qlAOID = 0;
					if (ql.Attributes["aoid"] != null)
						qlAOID = int.Parse(ql.Attributes["aoid"].InnerText);
					ItemQL itemQL = new ItemQL(qlFrom, newItem, qlAOID);
					newItem.QLs.Add(itemQL);
					if (ql.Attributes["link"] != null)
						itemQL.Link =  (ql.Attributes["link"].InnerText == "yes");

					if (ql.SelectSingleNode("attributes") != null)
					{
						foreach(XmlNode atts in ql.SelectSingleNode("attributes").ChildNodes)
						{
							int attName = int.Parse(atts.Attributes["name"].InnerText);
							int attValue = int.Parse(atts.Attributes["value"].InnerText);
							Effect attEffect = new Effect(attName, attValue);
							itemQL.Effects.Add(attEffect);
						}
					}
					
					if (ql.SelectSingleNode("requirements") != null)
					{
						foreach(XmlNode reqs in ql.SelectSingleNode("requirements").ChildNodes)
						{
							int attName = int.Parse(reqs.Attributes["name"].InnerText);
							int attValue = int.Parse(reqs.Attributes["value"].InnerText);
							string Operator = reqs.Attributes["operator"].InnerText;
							string childOperator = reqs.Attributes["childoperator"].InnerText;
							Requirement attRequire = new Requirement(attName, attValue, Operator, childOperator);
							itemQL.Requirements.Add(attRequire);
						}
					}
				}
			}
			return newItem;
		}

		/// <summary>
		/// Reads from the start of the file on every call and stops at the first item whose first
		/// attribute equals itemName; reaching the end gives null.
		/// </summary>
		private XmlDocument FindItemElement(string itemName)
		{
			XmlDocument Doc = null;
			XmlTextReader reader = new XmlTextReader(dataFile);
			reader.XmlResolver = null;
			while(reader.Read())
			{
				if (reader.Name == "item")
				{
					reader.MoveToContent();
					reader.MoveToFirstAttribute();
					reader.ReadAttributeValue();
					if (reader.Value == itemName)
					{
						reader.MoveToElement();
						Doc = new XmlDocument();
						Doc.LoadXml(reader.ReadOuterXml());
						break;
					}
					else
						reader.MoveToElement();
				}
			}
			reader.Close();
			return Doc;
		}

		#region IDataItemLookup Members

		public IIndexItems IndexItems
		{
			get
			{
				if (indexItems == null)
					indexItems = IndexItemsCreator.CreateImplantIndexItems(workingDirectory);
				return indexItems;
			}
		}

		public IIndexItems AlternateIndexItems
		{
			get
			{
				if (alternateIndexItems == null)
					alternateIndexItems = IndexItemsCreator.CreateAlternateImplantIndexItems(this);
				return alternateIndexItems;
			}
		}

		public IDataItems DataItems
		{
			get
			{
				if (PreLoaded)
					return _DataItems;
				else
					return null;
			}
		}

		/// <summary>
		/// Reads every item into _DataItems, runs ParseLinkIDs on the complete list, and only then
		/// sets _PreLoaded, so searches keep using the file until the list is whole.
		/// </summary>
		public void PreLoadFile()
		{
			XmlTextReader reader = Start();

			IDataItem item;
			while((item = NextItem(reader)) != null)
				_DataItems.Add(item);
			reader.Close();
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

		#endregion

		#region IDataItemLookup Members


		public IInterpolater GetInterpolater()
		{
			return new Interpolater();
		}

		#endregion

	}
}
