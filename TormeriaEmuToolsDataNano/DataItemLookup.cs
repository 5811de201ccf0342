using System;
using System.Xml;
using System.IO;
using System.Runtime.CompilerServices;

using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Index;
using AODB.Utilities;

namespace Tormeria.EmuTools.Data.Nano
{
	public class DataItemLookup : IDataItemLookup
	{
		#region constants
		private const string DATA_FILE = "items.xml";
		#endregion

		#region private variables
		private static Lookup Lookup = new Lookup();
		private string dataFile;
		private string workingDirectory;
		private IIndexItems indexItems = null;
		private EventHandler parseItemHandler;
		private IDataItems _DataItems = new DataItems();
		private bool _PreLoaded = false;
		#endregion

		#region events
		public event EventHandler OnParseItem
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add	{
				parseItemHandler += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove	{
				parseItemHandler -= value;
			}
		}
		#endregion

		#region functions
		/// <summary>
		/// Initialises the DataItemLookup class and IndexItems class
		/// </summary>
		/// <param name="workingDirectory">root directory containing data and index directories</param>
		public void Initialise(String workingDirectory)
		{
			this.dataFile = Path.Combine(workingDirectory, DataItemLookup.DATA_FILE);
			this.workingDirectory = workingDirectory;
		}

		/// <summary>
		/// Returns an IDataItems objects for all data items matching the given criteria.
		/// </summary>
		/// <param name="name">case insensitive string to search names for.</param>
		/// <param name="effects">Effects collection</param>
		/// <param name="requirements">Requirements collection</param>
		/// <returns>IDataItems</returns>
		public IDataItems FindItems(String name, IEffects effects, IRequirements requirements, String slot)
		{
			return null;//not implemented
		}

		/// <summary>
		/// Returns an IDataItems objects for all data items matching the given criteria.
		/// </summary>
		/// <param name="effects">Effects collectino.</param>
		/// <param name="requirements">Requirements collection</param>
		/// <returns>IDataItems</returns>
		public IDataItems FindItems(IEffects effects, IRequirements requirements, String slot)
		{
			return null;
		}
		#endregion

		#region private methods
		/// <summary>
		/// Creates an XmlTextReader for a new reading session
		/// </summary>
		/// <returns>XmlTextReader</returns>
		private XmlTextReader	Start()
		{
			XmlTextReader reader = new XmlTextReader(dataFile);
			reader.XmlResolver = null;

			return reader;
		}

		/// <summary>
		/// Process a single item from an XmlTextReader
		/// </summary>
		/// <param name="reader">current reader</param>
		/// <returns>IDataItem object</returns>
		private IDataItem	NextItem(XmlTextReader reader)
		{
			while(reader.Name == "i" || reader.Read())
			{
				if(reader.Name == "i")
				{					
					reader.MoveToContent();
					reader.MoveToFirstAttribute();
					reader.ReadAttributeValue();
					String itemName = reader.Value;
					reader.MoveToElement();

					XmlDocument doc = new XmlDocument();
					doc.LoadXml(reader.ReadOuterXml());

					if(parseItemHandler != null) {
						parseItemHandler(this, new EventArgs());
					}
					return ParseDataItem(doc, itemName);
				}
			}
			return	null;
		}

		/// <summary>
		/// Reutrns a Nano data object from the cached list.
		/// </summary>
		/// <param name="name"></param>
		/// <returns></returns>
		private IDataItem FindItemFromList(String name)
		{
			//in preloaded there should only be one nano being returned, under the name the index gives its aoid.
			return _DataItems[((IndexItemsNano)IndexItems).Name(int.Parse(name))];
		}

		/// <summary>
		/// Returns an IDataItem object for the item with the specified name.
		/// </summary>
		/// <param name="Name">Name of item to retrieve</param>
		/// <returns>IDataItem</returns>
		public IDataItem FindItem(String Name)
		{
			//return the cached value
			if(_PreLoaded)
				return FindItemFromList(Name);
			
			XmlDocument doc = FindItemElement(Name);
			if(doc != null)
			{								
				return ParseDataItem(doc, Name);
			}

			return null;
		}
		
		protected IDataItem ParseDataItem(XmlDocument docElement, String Name)
		{
			NanoData nano = null;			

			XmlNode item = docElement.DocumentElement;
           	
			int aoid = 0;
			int ncu = 0;
			//get cncu and id from the attributes
			if(item.Attributes["id"] != null)
			{
				aoid = int.Parse(item.Attributes["id"].InnerText);
			}

			if(item.Attributes["cncu"] != null && item.Attributes["cncu"].InnerText != String.Empty)
			{
				ncu = int.Parse(item.Attributes["cncu"].InnerText);
			}
			string nanoName = ((IndexItemsNano)IndexItems).Name(int.Parse(Name));
			nano = new NanoData(aoid, ncu, nanoName);

			if(item.SelectSingleNode("u") != null)
			{
				foreach(XmlNode node in item.SelectSingleNode("u").ChildNodes)
				{
					String target = node.Attributes["t"].InnerText;
					int onUseNCU = int.Parse(node.Attributes["ncu"].InnerText);
					int onUseType = int.Parse(node.Attributes["ty"].InnerText);

					OnUse onUse = new OnUse(target, onUseNCU, (OnUse.eOnUseTypes)(onUseType));
					nano.OnUse.Add(onUse.Type, onUse);

					foreach(XmlNode statNode in node.ChildNodes)
					{
						int stat    = int.Parse(statNode.Attributes["st"].InnerText);
						int	value   = int.Parse(statNode.Attributes["sv"].InnerText);
						Effect effect = new Effect(stat, value);
						onUse.Statistics.Add(effect);
					}
				}
			}

			if(item.SelectSingleNode("t") != null)
			{
				foreach(XmlNode node in item.SelectSingleNode("t").ChildNodes)
				{
					String target = node.Attributes["tg"].InnerText;
					int stat = int.Parse(node.Attributes["st"].InnerText);
					int val  = int.Parse(node.Attributes["sv"].InnerText);
					String op = node.Attributes["op"].InnerText;
					String copOp = node.Attributes["cop"].InnerText;

					Requirement req = new Requirement(stat, val, op, copOp, target);
					nano.ToUse.Add(req);
				}
			}
            
			return	nano; 
		}

		/// <summary>
		/// Returns a provided DataItem's XML element from
		/// the database.
		/// </summary>
		/// <param name="itemName">Item's name as provided in the lookup.</param>
		/// <returns>XML element.</returns>
		private	XmlDocument	FindItemElement(String itemName)
		{
			XmlDocument result = null;
			XmlTextReader reader = new XmlTextReader(dataFile);
			reader.XmlResolver = null;

			//iterates through items until it finds the indicated item
			while(reader.Read())
			{
				if(reader.Name == "i")
				{
					//locates the element
					reader.MoveToContent();

					//steps through elements until the item's aoid is found
					reader.MoveToFirstAttribute();
					reader.ReadAttributeValue();

					if(reader.Value == itemName)
					{
						//moves through the outer levels of the doc until the item end tag is found
						//fills the xput document with the data
						//ends processing
						
						reader.MoveToElement();
						result = new XmlDocument();
						result.LoadXml(reader.ReadOuterXml());
						break;
					}
					else	//drop back to the element
						reader.MoveToElement();

				}
			}
			reader.Close();

			return result;
		}
		#endregion

		#region properties
		/// <summary>
		/// Gets the default IndexIems representation
		/// </summary>
		public IIndexItems IndexItems
		{
			get {	
				if(indexItems == null)
					indexItems = IndexItemsCreatorNano.CreateImplantIndexItems(workingDirectory);
									
				return indexItems;
			}
		}

		/// <summary>
		/// Returns null. Nanos do not have an alternate listing by type.
		/// </summary>
		public IIndexItems AlternateIndexItems
		{
			get {
				return null;
			}
		}

		/// <summary>
		/// Gets the loaded DataItems collection. Returns null if preloading is disabled.
		/// </summary>
		public IDataItems DataItems
		{
			get {

				if(PreLoaded == false)
					return null;
				else
					return _DataItems;
			}
		}

		/// <summary>
		/// Preloads the xml item file.
		/// </summary>
		public void PreLoadFile()
		{
			XmlTextReader reader = Start();
			IDataItem item;

			while((item = NextItem(reader)) != null) {
				_DataItems.Add(item);
			}

			reader.Close();
			_PreLoaded = true;
		}
		public bool PreLoaded
		{
			get {
				return _PreLoaded;
			}
		}

		#endregion
		
		public IInterpolater GetInterpolater()
		{
			return null;
		}
		
		
	}
}
