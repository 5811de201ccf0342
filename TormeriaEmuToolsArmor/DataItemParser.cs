/*
 * Builds the multi-line text used in tooltips and info events. Each effect and requirement line
 * starts with a space, and attribute names, values and operator names come from ArmorPage.Lookup.
 */
using System;
using System.Text;
using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Index;

namespace Tormeria.EmuTools.Armor
{
	/// <summary>
	/// Summary description for DataItemParser.
	/// </summary>
	class DataItemParser
	{
		/// <summary>
		/// Starts with two line breaks and lists effects only, without the name, slot or
		/// requirement sections.
		/// </summary>
		public static string ParseDataItem(IEffects effects)
		{
			StringBuilder sb = new StringBuilder();
			sb.Append('\n');
			sb.Append('\n');
			for ( int k = 0 ; k < effects.Count() ; k ++ )
			{
				sb.Append(' ');
				sb.Append(ArmorPage.Lookup.AttributeName(effects[k].ID));
				sb.Append(' ');
				sb.Append(ArmorPage.Lookup.AttributeValue(effects[k].ID, effects[k].Value));
				sb.Append('\n');

			}
			return sb.ToString();
		}
		/// <summary>
		/// Layout is "name,slot", a blank line, the Effects section, a blank line, then the
		/// Requirements section.
		/// </summary>
		public static string ParseDataItem(IDataItem data, IItemQL ql, IIndexItemSlot slot)
		{
			StringBuilder sb = new StringBuilder();
			sb.Append(data.Name);
			sb.Append(',');
			sb.Append(slot.Slot);
			sb.Append('\n');
			sb.Append('\n');
			sb.Append("Effects:");
			sb.Append('\n');
			for ( int i = 0 ; i < ql.Effects.Count() ; i ++ )
			{
				sb.Append(' ');
				sb.Append(ArmorPage.Lookup.AttributeName(ql.Effects[i].ID));
				sb.Append(' ');
				sb.Append(ArmorPage.Lookup.AttributeValue(ql.Effects[i].ID, ql.Effects[i].Value));
				sb.Append('\n');

			}
			sb.Append('\n');
			sb.Append("Requirements:");
			sb.Append('\n');
			sb.Append(ParseRequirements(ql.Requirements));
			return sb.ToString();
		}
		/// <summary>
		/// Each line holds the target if present, then the child operator unless it is "And", then
		/// the attribute unless it is "Flags", then the operator and the value. Operators "2" and
		/// "3" shift the shown value by one: a value of 99 prints "&gt;= 100" or "&lt;= 98".
		/// </summary>
		private static string ParseRequirements(IRequirements requirements)
		{
			StringBuilder sb = new StringBuilder();
			for ( int i = 0 ; i < requirements.Count() ; i ++ )
			{
				IRequirement requirement = requirements[i];
				sb.Append(' ');
				if ( requirement.Target != string.Empty )
				{
					sb.Append(requirement.Target);
					sb.Append(' ');
				}
				sb.Append(requirement.ChildOperator == "And" ? string.Empty : requirement.ChildOperator);
				sb.Append(' ');
				string attribute = ArmorPage.Lookup.AttributeName(requirement.ID);
				if ( attribute != "Flags" )
				{
					sb.Append(attribute);
					sb.Append(' ');
				}

				int value = requirement.Value;
				switch (requirement.Operator) 
				{ 
					case "2":
						sb.Append(">=");
						value ++;
						break; 
					case "3":
						sb.Append("<=");
						value --;
						break; 
					case "0": 
					case "22": 
						sb.Append("=="); 
						break; 
					case "24": 
						sb.Append("!="); 
						break; 
					case "93":
						sb.Append("Perk Alien Technology Expertise");
						break;
					default: 
						// Any other operator code is parsed with long.Parse, so text that is not a
						// number throws FormatException.
						sb.Append(ArmorPage.Lookup.OpName(long.Parse(requirement.Operator))); 
						break;
				}  
				sb.Append(' ');
				if ( attribute == "Expansion" )
				{
					string value2 = string.Empty;
					// Uses the raw Value, not the adjusted one; 3 and any unlisted number leave
					// the text empty.
					switch (requirement.Value)
					{
						case 1: value2 = "Notum Wars"; break;
						case 2: value2 = "Shadowlands"; break;
						case 3: break;
						case 4:
						case 8: value2 =  "Alien Invasion"; break;
					}
					sb.Append(value2);
				}
				else if ( requirement.Operator == "93" )
				{
					// For operator "93" the value is never adjusted, and only 1250 to 1252 append
					// any text.
					switch ( value ) 
					{ 
						case 1250:
							sb.Append("(L1) trained");
							break; 
						case 1251:
							sb.Append("(L2) trained");
							break; 
						case 1252:
							sb.Append("(L3) trained");
							break; 
					} 
				}
				else
				{
					sb.Append(ArmorPage.Lookup.AttributeValue(requirement.ID, value));
				}
				sb.Append('\n');
			}
			return sb.ToString();
		}
	}
}
