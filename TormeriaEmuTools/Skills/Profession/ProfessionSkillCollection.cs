/*
 * Loads professions from an XML file into a list sorted by profession ID. Each profession gets
 * seven title levels, each holding an hp and an np value, plus a list of skill costs. Skills are
 * referenced by numeric ID or by a name resolved through Lookup.
 */
using System;
using System.Collections;

using AODB.Utilities;
using System.Xml;
using System.IO;

using Interface = Tormeria.EmuTools.Interface;
using Config = Tormeria.EmuTools.Addin.Config;

namespace Tormeria.EmuTools.Skills.Profession
{
	
	internal class ProfessionSkillCollection : Interface.Skills.Profession.IProfessionSkillCollection
	{
		
		
		private string ProfessionFile;
		private SortedList Professions = new SortedList();
		
		
		
		public ProfessionSkillCollection(string fileName)
		{
			ProfessionFile = fileName;
		}
		
		
		public void Load()
		{
			// A missing file leaves the collection empty.
			if(File.Exists(ProfessionFile))
			{
				LoadXmlFile();
			}
		}
		
		private void LoadXmlFile()
		{
			Lookup lookup = new Lookup();
			XmlDocument xmldoc = new XmlDocument();
			xmldoc.Load(ProfessionFile);
			
			foreach(XmlNode node in xmldoc.DocumentElement.ChildNodes)
			{
				ProfessionSkill profSkill = new ProfessionSkill();
				
				profSkill.id = int.Parse(node.Attributes["value"].InnerText);
				profSkill.name = node.Attributes["name"].InnerText;
				
				
				// These are declared outside the loop, so a level without its tlNhp or tlNnp
				// attribute inherits the previous level's value. For example, tl1hp=5 with no
				// tl2hp gives level 2 an hp of 5. Levels before the first given value get 0.
				int hp = 0;
				int np = 0;
				
				for(int i = 1; i <= 7; i++)
				{
					string hpattrib = "tl{0}hp".Replace("{0}", i.ToString());
					string npattrib = "tl{0}np".Replace("{0}", i.ToString());
					
					if(node.Attributes[hpattrib] != null)
					{
						hp = int.Parse(node.Attributes[hpattrib].InnerText);
					}
					if(node.Attributes[npattrib] != null)
					{
						np = int.Parse(node.Attributes[npattrib].InnerText);
					}
					
					profSkill.titleLevels.Add(i, hp, np);
				}
				
				foreach(XmlNode skillnode in node.ChildNodes)
				{
					int skillid;
					string skillname = string.Empty;

					if(skillnode.Attributes["name"] != null)
					{
						skillname = skillnode.Attributes["name"].InnerText;
					}
					
					// The id attribute takes precedence, but the name is still kept for the error
					// message below.
					if(skillnode.Attributes["id"] != null)
					{
						skillid = int.Parse(skillnode.Attributes["id"].InnerText);
					}
					else if(skillname != string.Empty)
					{
						skillid = lookup.AttributeNum(skillname);
					}
					else
					{
						continue;
					}

					// A non-positive ID, whether given directly or returned by the lookup, shows a
					// message box and drops that skill. The rest of the profession still loads.
					if(skillid <= 0)
					{
						System.Windows.Forms.MessageBox.Show("Error loading skill " + skillname + " for prof " + profSkill.name);
					}
					else
					{
						// A missing cost attribute throws here.
						double skillcost = double.Parse(skillnode.Attributes["cost"].InnerText, Config.GlobalSettings.ni);

						SkillCost sk = new SkillCost();
						sk.skillID = skillid;
						sk.cost = skillcost;
						profSkill.skillCosts.add(sk);
					}
				}
				
				// A duplicate profession ID throws from SortedList.Add.
				Professions.Add(profSkill.ID, profSkill);
			}
		}
		

        
        public Interface.Skills.Profession.IProfessionSkill this[int ID]
		{
			get {
				return (Interface.Skills.Profession.IProfessionSkill)Professions[ID];
			}
		}
		
		
		public int Count
		{
			get {
				return Professions.Count;
			}
		}
		
		public int[] GetIDs()
		{
			int[] ids = new int[this.Count];
			Professions.Keys.CopyTo(ids, 0);
			return ids;
		}
	
	}
	
}
