/*
 * Builds newline-separated text reports for four calculator kinds: nano, life, a skill with its
 * dependencies, and an ability. Each overload writes a "name = value" line and a blank line, then
 * a "Buffs:" list. Fixed entries come first, and the remaining names from item.Buffs.BuffNames
 * follow in enumeration order, skipping the fixed ones so no buff is printed twice. The skill and
 * ability overloads also add "Min Value" and "Max Value" lines and end with the IP cost. Skill and
 * ability names come from DefaultPage.Lookup.AttributeName.
 */
using System;
using Tormeria.EmuTools.Skills.Character;
using Tormeria.EmuTools.Interface.Skills.Item;

namespace Tormeria.EmuTools
{
	/// <summary>
	/// Summary description for SkillStringParser.
	/// </summary>
	internal class SkillStringParser
	{
		public static string ParseSkill(NpCalculator item)
		{
			System.Text.StringBuilder builder = new System.Text.StringBuilder();
			builder.Append("Nano");
			builder.Append(" = ");
			builder.Append(item.Value);
			builder.Append('\n');
			builder.Append('\n');
			builder.Append("Buffs:");
			builder.Append('\n');
			builder.Append(' ');
			builder.Append("Profession ");
			// These three buffs are read directly by key, without the Contains check used in the
			// skill and ability overloads.
			builder.Append(item.Buffs["Profession"].Value);
			builder.Append('\n');
			builder.Append(' ');
			builder.Append("Breed ");
			builder.Append(item.Buffs["Breed"].Value);
			builder.Append('\n');
			builder.Append(' ');
			builder.Append("NanoPool ");
			builder.Append(item.Buffs["NanoPool"].Value);
			builder.Append('\n');

			// Extra buffs print their Name property rather than the key used to find them.
			foreach (string name in item.Buffs.BuffNames)
			{
				if (name != "Profession" && name != "Breed" && name != "NanoPool")
				{
					builder.Append(' ');
					builder.Append(item.Buffs[name].Name);
					builder.Append(' ');
					builder.Append(item.Buffs[name].Value);
					builder.Append('\n');
				}
			}
           
			return builder.ToString();
		}

		public static string ParseSkill(HpCalculator item)
		{
			System.Text.StringBuilder builder = new System.Text.StringBuilder();
			builder.Append("Life");
			builder.Append(" = ");
			builder.Append(item.Value);
			builder.Append('\n');
			builder.Append('\n');
			builder.Append("Buffs:");
			builder.Append('\n');
			builder.Append(' ');
			builder.Append("Profession ");
			builder.Append(item.Buffs["Profession"].Value);
			builder.Append('\n');
			builder.Append(' ');
			builder.Append("Breed ");
			builder.Append(item.Buffs["Breed"].Value);
			builder.Append('\n');
			builder.Append(' ');
			builder.Append("BodyDevelopment ");
			builder.Append(item.Buffs["BodyDevelopment"].Value);
			builder.Append('\n');

			// Skips the three buffs already written above, so each appears once.
			foreach (string name in item.Buffs.BuffNames)
			{
				if (name != "Profession" && name != "Breed" && name != "BodyDevelopment")
				{
					builder.Append(' ');
					builder.Append(item.Buffs[name].Name);
					builder.Append(' ');
					builder.Append(item.Buffs[name].Value);
					builder.Append('\n');
				}
			}
           
			return builder.ToString();
		}

        public static string ParseSkill(SkillCalculator item, ISkillItem depends)
		{
			System.Text.StringBuilder builder = new System.Text.StringBuilder();
			builder.Append(DefaultPage.Lookup.AttributeName(item.ID));
			builder.Append(" = ");
			builder.Append(item.Value);
			builder.Append('\n');
			builder.Append('\n');
			
			builder.Append("Min Value = ");
			// The minimum is the sum of every buff except "Base", so the allocated points are left
			// out. For example, Start 5, Base 20 and an item buff of 10 give a minimum of 15.
			int sum =0;
			foreach (string name in item.Buffs.BuffNames)
			{ 
				if (name != "Base")
				{  
					sum =sum + item.Buffs[name].Value; 
				}
			}
			builder.Append(sum);
			builder.Append('\n');

			builder.Append("Max Value = ");
			sum =0;
			foreach (string name in item.Buffs.BuffNames)
			{ 
				if (name != "Base")
				{  
					sum =sum + item.Buffs[name].Value; 
				}
			}
			// The maximum takes the same non-Base sum and adds GetMaxValue(). With the example
			// above and a GetMaxValue of 100, it is 115.
			sum = sum + item.GetMaxValue(); 
			builder.Append(sum);
			builder.Append('\n');
			builder.Append('\n');

			builder.Append("Buffs:");
			builder.Append('\n');

			// "Start" is shown as "Default" and "Base" as "Points", each only if present. The loop
			// below excludes both.
			if(item.Buffs.Contains("Start"))
			{
				builder.Append(' ');
				builder.Append("Default ");
				builder.Append(item.Buffs["Start"].Value);
				builder.Append('\n');
			}

			if(item.Buffs.Contains("Base"))
			{
				builder.Append(' ');
				builder.Append("Points ");
				builder.Append(item.Buffs["Base"].Value);
				builder.Append('\n');
			}

			foreach (string name in item.Buffs.BuffNames)
			{
				if (name != "Base" && name != "Start")
				{
					builder.Append(' ');
					builder.Append(item.Buffs[name].Name);
					builder.Append(' ');
					builder.Append(item.Buffs[name].Value);
					builder.Append('\n');
				}
			}
			builder.Append('\n');
			builder.Append("Dependencies:");
			builder.Append('\n');
			// Lists each base skill by its looked-up name and percentage, for example " Agility
			// 50%".
			for(int i=0; i<depends.BaseSkills.Count; i++)
			{
				builder.Append(' ');
				builder.Append(DefaultPage.Lookup.AttributeName(depends.BaseSkills[i].SkillID));
				builder.Append(' ');
                builder.Append(depends.BaseSkills[i].Percentage);
				builder.Append('%');
				builder.Append('\n');
			}
			builder.Append('\n');
			// The text ends with no space after the colon and no trailing newline.
			builder.Append("IP Cost:");
			builder.Append(item.IPCost);
			return builder.ToString();
		}

		/// <summary>
		/// Same layout as the skill overload, minus the dependencies section.
		/// </summary>
		public static string ParseSkill(AbilityCalculator item)
		{
			System.Text.StringBuilder builder = new System.Text.StringBuilder();
			builder.Append(DefaultPage.Lookup.AttributeName(item.ID));
			builder.Append(" = ");
			builder.Append(item.Value);
			builder.Append('\n');
			builder.Append('\n');
			builder.Append("Min Value = ");
			int sum =0;
			foreach (string name in item.Buffs.BuffNames)
			{ 
				if (name != "Base")
				{  
					sum =sum + item.Buffs[name].Value; 
				}
			}
			builder.Append(sum);
			builder.Append('\n');

			builder.Append("Max Value = ");
			sum =0;
			foreach (string name in item.Buffs.BuffNames)
			{ 
				if (name != "Base")
				{  
					sum =sum + item.Buffs[name].Value; 
				}
			}
			sum = sum + item.GetMaxValue(); 
			builder.Append(sum);
			builder.Append('\n');
			builder.Append('\n');

			builder.Append("Buffs:");
			builder.Append('\n');

			if(item.Buffs.Contains("Start"))
			{
				builder.Append(' ');
				builder.Append("Default ");
				builder.Append(item.Buffs["Start"].Value);
				builder.Append('\n');
			}

			if(item.Buffs.Contains("Base"))
			{
				builder.Append(' ');
				builder.Append("Points ");
				builder.Append(item.Buffs["Base"].Value);
				builder.Append('\n');
			}

			foreach (string name in item.Buffs.BuffNames)
			{
				if (name != "Base" && name != "Start")
				{
					builder.Append(' ');
					builder.Append(item.Buffs[name].Name);
					builder.Append(' ');
					builder.Append(item.Buffs[name].Value);
					builder.Append('\n');
				}
			}
			builder.Append('\n');
			builder.Append("IP Cost:");
			builder.Append(item.IPCost);
			return builder.ToString();
		}
	}
}
