/*
 * Loads skill categories and their skills from an XML file and keeps every loaded skill reachable
 * by ID. Categories are stored in a SkillCategoryCollection, whose OnAdd event reports each skill
 * as it joins a category. The handler here copies that skill into skillsByID. Skill and ability
 * references may be given as numeric IDs or as names resolved through Lookup.
 */
using System;
using System.IO;

using System.Collections;
using System.Xml;

using AODB.Utilities;
using Addin = Tormeria.EmuTools.Addin;
using Config = Tormeria.EmuTools.Addin.Config;

using Interface = Tormeria.EmuTools.Interface;

namespace Tormeria.EmuTools.Skills.Item
{
	
	internal class SkillItemCollection : Interface.Skills.Item.ISkillItemCollection
	{
		
		private string SkillFile;
		
		public int[] GetIds()
		{
			int[] ids = new int[this.skillsByID.Count];
			this.skillsByID.Keys.CopyTo(ids, 0);
			
			return ids;
		}
		
		/// <summary>
		/// Positions follow ascending ID order. An index at or above Count gives null.
		/// </summary>
		public Interface.Skills.Item.ISkillItem GetByIndex(int index)
		{
			if(index < this.skillsByID.Count)
			{
				return (Interface.Skills.Item.ISkillItem)this.skillsByID.GetByIndex(index);
			}
			else
				return null;
		}
		
		
		private SortedList skillsByID = new SortedList();
		private SkillCategoryCollection categories = new SkillCategoryCollection();
		
		public SkillItemCollection(string skillFile)
		{
			// These subscriptions must be in place before Load runs, or skills reaching the
			// categories would never enter the ID index.
			this.categories.OnAdd += new EventHandler(categories_OnAdd);
			this.categories.OnRemove += new EventHandler(categories_OnRemove);
			this.SkillFile = skillFile;
		}
		
		public void Load()
		{
			// A missing file leaves the collection empty instead of failing.
			if(File.Exists(this.SkillFile))
			{
				LoadSkillsFile();
			}
		}
		
		private void LoadSkillsFile()
		{
			Lookup lookup = new Lookup();
			XmlDocument xmldoc = new XmlDocument();
			xmldoc.Load(this.SkillFile);
			
			foreach(XmlNode node in xmldoc.DocumentElement.ChildNodes)
			{
				SkillCategory group = new SkillCategory();
				
				group.name = node.Attributes["name"].InnerText;
				group.id = int.Parse(node.Attributes["value"].InnerText);

				if(node.Attributes["editable"] != null)
				{
					group.Editable = node.Attributes["editable"].InnerText == "true";
				}

				// The category is registered before its skills are added, so each group.Add below
				// is relayed into skillsByID.
				this.categories.Add(group);
				
				foreach(XmlNode skillnode in node.ChildNodes)
				{
					SkillItem skill = new SkillItem();
					
					string name = string.Empty;
					int id = -1;
					
					// A numeric id attribute wins over a name. With neither, id stays -1 and the
					// skill is skipped.
					if(skillnode.Attributes["id"] != null)
					{
						id = int.Parse(skillnode.Attributes["id"].InnerText);
					}
					else if(skillnode.Attributes["name"] != null)
					{
						name = skillnode.Attributes["name"].InnerText;
						id = lookup.AttributeNum(name);
					}
					
					// Skills without a default attribute get 4.
					int defaultValue = 4;
					if(skillnode.Attributes["default"] != null)
					{
						defaultValue = int.Parse(skillnode.Attributes["default"].InnerText);
					}
					skill.defaultValue = defaultValue;
					
					if(id != -1)
					{
						skill.id = id;

						if(skillnode.Attributes["editable"] != null)
						{
							skill.Editable = skillnode.Attributes["editable"].InnerText == "true";
						}
						if(skillnode.Attributes["show"] != null)
						{
							skill.Show = skillnode.Attributes["show"].InnerText == "true";
						}

						group.Add(skill);
						
						foreach(XmlNode abilitynode in skillnode.ChildNodes)
						{
							SkillBase skillBase = new SkillBase();
							// Reset so that an ability with neither abilityid nor ability is
							// skipped instead of reusing the skill's ID.
							id = -1;
							if(abilitynode.Attributes["abilityid"] != null)
							{
								id = int.Parse(abilitynode.Attributes["abilityid"].InnerText);
							}
							else if(abilitynode.Attributes["ability"] != null)
							{
								name = abilitynode.Attributes["ability"].InnerText;
								id = lookup.AttributeNum(name);
							}
							if(id != -1)
							{
								skillBase.skillID = id;										
								// Every recognised ability must have an amount attribute.
								skillBase.percentage = int.Parse(abilitynode.Attributes["amount"].InnerText);
								skill.skillBase.Add(skillBase);
							}
						}
					}
				}
			}
		}
		
		public Interface.Skills.Item.ISkillItem this[int ID]
		{
			get {
				return (Interface.Skills.Item.ISkillItem)this.skillsByID[ID];
			}
		}
		
		public bool ContainsID(int ID)
		{
			return this.skillsByID.ContainsKey(ID);
		}
		
		public Interface.Skills.Item.ISkillCategoryCollection Categories
		{
			get {
				return this.categories;
			}
		}
		
		public int Count
		{
			get {
				return this.skillsByID.Count;
			}
		}

		
		private void categories_OnAdd(object sender, EventArgs e)
		{
			SkillItem skillItem = (SkillItem)sender;
			// If a skill ID already appeared in an earlier category, the first entry stays here,
			// while the later skill still sits in its own category.
			if(!this.skillsByID.ContainsKey(skillItem.ID))
			{
				this.skillsByID.Add(skillItem.ID, skillItem);
			}
				
		}
		
		private void categories_OnRemove(object sender, EventArgs e)
		{
			SkillItem skillItem = (SkillItem)sender;
			if(this.skillsByID.ContainsKey(skillItem.ID))
			{
				this.skillsByID.Remove(skillItem.ID);
			}
				
		}		
		

	}

}
