/*
 * Loads cluster definitions from an XML file in the data directory and keeps them in memory for
 * lookup by name. Initialise must run before PreLoadFile, because it only records the directory
 * that the loader later reads. NextElement streams the file one cluster element at a time, and
 * LoadClusters turns each child of a cluster into its own data item keyed "name|type". FindItem
 * then reads from the collection that the load filled, so it finds nothing until PreLoadFile has
 * completed.
 */
using System;
using System.IO;
using System.Xml;
using AODB.Utilities;
using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Index;

namespace Tormeria.EmuTools.Implants
{
	public class ClusterData : IDataItemLookup
	{
		public ClusterData() { }
	
		#region ImplantDB-implementation
		public void Initialise(string dataDirectory) {
			this.dataDirectory = dataDirectory;
		}

		public IDataItems FindItems(string name, IEffects effects, IRequirements requirements, string slot) { return null; }
		public IDataItems FindItems(IEffects effects, IRequirements requirements, string slot) { return null; }
		public event EventHandler OnParseItem;
		public IIndexItems IndexItems { get { return null; } }
		public bool PreLoaded { get { return preLoaded; } }
		public IDataItems DataItems { get { return dataItems; } }
		#endregion

		#region Load function
		/// <summary>
		/// If LoadClusters throws, for example on a missing file or an unparsable number, preLoaded
		/// stays false, so PreLoaded reports true only after a complete load.
		/// </summary>
		public void PreLoadFile() {
			preLoaded = false;

			LoadClusters();

			preLoaded = true;
		}
		#endregion

		#region FindItem
		/// <summary>
		/// Keys have the form "name|type", the cluster name and the child's type attribute joined
		/// by a bar, as built in LoadClusters.
		/// </summary>
		public IDataItem FindItem(string Name) {
			return (DataItems[Name]);
		}
		#endregion

		public IInterpolater GetInterpolater() {
			return(new Interpolater());
		}
	
		#region private loadImplant
		/// <summary>
		/// The cluster's name and buff attributes are shared by all its children, so a cluster with
		/// two children adds two items with the same buff id. Any missing required attribute makes
		/// its InnerText access throw NullReferenceException.
		/// </summary>
		private void LoadClusters() {
			string filename = Path.Combine(dataDirectory, CLUSTER_FILE);
			XmlTextReader reader = new XmlTextReader(filename);
			reader.XmlResolver = null;

			XmlDocument doc;
			while ((doc = NextElement(reader)) != null) {
				string name = doc.DocumentElement.Attributes["name"].InnerText;
				int targetID = int.Parse(doc.DocumentElement.Attributes["buff"].InnerText);

				foreach (XmlNode cluster in doc.DocumentElement.ChildNodes) {
					string slot		= cluster.Attributes["location"].InnerText;
					string clType	= cluster.Attributes["type"].InnerText;

					DataItem dataItem = new DataItem(name + "|" + clType);
					dataItem.Slots.Add(slot);

					foreach (XmlNode level in cluster.ChildNodes) {
						int ql		= int.Parse(level.Attributes["level"].InnerText);
						int value	= int.Parse(level.Attributes["value"].InnerText);
						// The aoid attribute is optional and defaults to 0 when absent.
						int aoid	= 0;
						if (level.Attributes["aoid"] != null) {
							aoid = int.Parse(level.Attributes["aoid"].InnerText);
						}
						ItemQL itemQL = new ItemQL(ql, dataItem, aoid);
						// Each level gets exactly one effect: the cluster's buff id with this
						// level's value.
						itemQL.Effects.Add(new Effect(targetID, value));

						dataItem.QLs.Add(itemQL);
					}
					
					dataItems.Add(dataItem);
				}
			}

			reader.Close();
		}

		/// <summary>
		/// Returns the next cluster element copied into a standalone XmlDocument, or null once the
		/// reader reaches the end of input.
		/// </summary>
		private XmlDocument NextElement(XmlTextReader reader) {
			XmlDocument doc = null;

			// ReadOuterXml leaves the reader on the node after the cluster, which may be the next one.
			while (reader.Name == "cluster" || reader.Read()) {
				if (reader.Name == "cluster") {
					doc = new XmlDocument();
					doc.LoadXml(reader.ReadOuterXml());
					return(doc);
				}
			}

			return(doc);
		}
		#endregion

		#region private variables
		private string dataDirectory = string.Empty;
		private DataItems dataItems = new DataItems();
		private bool preLoaded = false;
		private const string CLUSTER_FILE = "clusters.xml";
		#endregion
	}
}
