/*
 * Reads an XML title file into title levels keyed by title number, each carrying its skill cap
 * rows. Load must be called before lookups, and a missing file leaves the collection empty with
 * StartIP at 0. The lookups walk the levels in ascending title order and keep the last one whose
 * threshold the character level reaches, returning null if none does.
 */
using System.Collections;
using System.IO;
using System.Xml;
using Tormeria.EmuTools.Interface.Skills.Title;
using Tormeria.EmuTools.Addin.Config;

namespace Tormeria.EmuTools.Skills.Title
{
	/// <summary>
	/// Represents titles in Dalnovo
	/// </summary>
	internal class TitleLevelCollection : ITitleLevelCollection
	{
		string TitleFile;
		int startIP = 0;

		/// <summary>
		/// Keyed by title level, so Values enumerate in ascending title order, which the lookups
		/// below depend on.
		/// </summary>
		SortedList TitleLevels = new SortedList();


		public TitleLevelCollection(string titleFile)
		{
			TitleFile = titleFile;
		}

		public void Load()
		{
			if ( File.Exists(TitleFile)  ) 
				LoadFile();
		}

		private void LoadFile()
		{
			XmlDocument doc = new XmlDocument();
			// With no resolver, external DTDs and entities referenced by the file are not fetched.
			doc.XmlResolver = null;
			
			doc.Load( TitleFile );

			// The root element must carry startip, and each child element below must carry lvl,
			// from and ip; a missing one ends the load with an exception.
			startIP = int.Parse( doc.DocumentElement.Attributes["startip"].InnerText );

			// first just load the basic titlelevel collection
			foreach (XmlNode lvl in doc.DocumentElement.ChildNodes ) {
				int	level = int.Parse( lvl.Attributes["lvl"].InnerText );
				int	startlvl = int.Parse( lvl.Attributes["from"].InnerText );
				int	ipPerLvl = int.Parse( lvl.Attributes["ip"].InnerText );
				int	skillCapFromLvl;

				// If capfrom is absent, the skill cap threshold is the same as the IP start level.
				if ( lvl.Attributes["capfrom"] != null )
					skillCapFromLvl = int.Parse( lvl.Attributes["capfrom"].InnerText );
				else
					skillCapFromLvl = startlvl;

				TitleLevelClass tlc = new TitleLevelClass();
				tlc.titleLevel = level;
				tlc.startLevel = startlvl;
				tlc.ipPerLevel = ipPerLvl;
				tlc.skillCapFromLevel = skillCapFromLvl;

				Add( tlc );

				// then for each title level, load every skill maxcap
				foreach (XmlNode max in lvl.ChildNodes ) {
					// Only the cost is parsed with the GlobalSettings.ni format provider; the
					// integer attributes use the current culture.
					double	maxCost = double.Parse( max.Attributes["cost"].InnerText, GlobalSettings.ni );
					int		maxValue = int.Parse( max.Attributes["max"].InnerText );
					int		increase = int.Parse( max.Attributes["lvlinc"].InnerText );
					
					SkillTitleMap stm = new SkillTitleMap();
					stm.maxCost = maxCost;
					stm.maxValue = maxValue;
					stm.increasePerLevel = increase;

					tlc.Add( stm );
				}

			}
		}

		private void Add(TitleLevelClass titleLevel)
		{
			// SortedList.Add throws on a title level that was already added, so every lvl value in
			// the file must be distinct.
			TitleLevels.Add( titleLevel.TitleLevel, titleLevel);
		}

		public ITitleLevel this[int titleLevel] {
			// Looks up by title number, not position; a number with no entry gives null.
			get {return ((ITitleLevel)TitleLevels[titleLevel]); }
		}

		public int Count {
			get { return TitleLevels.Count; }
		}

		/// <summary>
		/// Calculates character IP titles
		/// </summary>
		/// <param name="characterLevel"></param>
		/// <returns></returns>
		public ITitleLevel GetIPTitle(int characterLevel)
		{
			ITitleLevel tl = null;

			// There is no early exit: with start levels 1, 15 and 50, character level 20 passes 1
			// and 15 and gets the level starting at 15.
			foreach (TitleLevelClass tlc in TitleLevels.Values ) {
				if ( characterLevel >= tlc.StartLevel )
					tl = tlc;
			}

			return tl;
		}

		public ITitleLevel GetSkillTitleCap(int characterLevel)
		{
			ITitleLevel tl = null;

			// Same walk as GetIPTitle, but against the capfrom threshold, so the skill cap title
			// can lag behind the IP title.
			foreach (TitleLevelClass tlc in TitleLevels.Values ) {
				if ( characterLevel >= tlc.SkillCapFromLevel )
					tl = tlc;
			}

			return tl;
		}

		public int StartIP {
			get { return startIP; }
		}

	} // End Class

} // End Namespace
