/*
 * Formats effect and requirement lists as plain text, one entry per line with a leading space,
 * resolving attribute names and values through the static lookup on ImplantPage. One overload
 * lists a bare effect collection; the other adds a slot heading, the item name and a requirements
 * block, and reads only the item's first QL entry.
 */
using System;
using Tormeria.EmuTools.Implants;
using Tormeria.EmuTools.Interface.Data;

namespace Tormeria.EmuTools.Implants
{
	internal class DataItemParser
	{
		public DataItemParser()
		{
		}
		public static string ParseDataItem(IEffects effects)
		{
			System.Text.StringBuilder sb = new System.Text.StringBuilder();
			sb.Append("Effects:");
			sb.Append('\n');
			for(int i =0; i<effects.Count(); i++)
			{
				sb.Append(' ');
				sb.Append(ImplantPage.Lookup.AttributeName(effects[i].ID));
				sb.Append(' ');
				sb.Append(ImplantPage.Lookup.AttributeValue(effects[i].ID,effects[i].Value));
				sb.Append('\n');
			}
			return sb.ToString();
		}

		/// <summary>
		/// Output is the slot, a blank line, the name, a blank line, the effects block, a blank
		/// line, then the requirements block; data.QLs must hold at least one entry.
		/// </summary>
		public static string ParseDataItem(IDataItem data, string slot)
		{
			System.Text.StringBuilder sb = new System.Text.StringBuilder();
			sb.Append(slot);
			sb.Append('\n');
			sb.Append('\n');
			sb.Append(data.Name);
			sb.Append('\n');
			sb.Append('\n');
			sb.Append("Effects:");
			sb.Append('\n');
			for(int i =0; i<data.QLs[0].Effects.Count(); i++)
			{
				sb.Append(' ');
				sb.Append(ImplantPage.Lookup.AttributeName(data.QLs[0].Effects[i].ID));
				sb.Append(' ');
				sb.Append(ImplantPage.Lookup.AttributeValue(data.QLs[0].Effects[i].ID,data.QLs[0].Effects[i].Value));
				sb.Append('\n');
			}

			sb.Append('\n');
			sb.Append("Requirements:");
			sb.Append('\n');
			for(int i =0; i<data.QLs[0].Requirements.Count(); i++)
			{
				IRequirement r = data.QLs[0].Requirements[i];
				sb.Append(' ');
				sb.Append(ImplantPage.Lookup.AttributeName(r.ID));
				sb.Append(' ');		
				
				// Only these few operator codes are written as symbols; any other code is parsed
				// as a number and named through the lookup, so a non-numeric code makes long.Parse
				// throw.
				switch(r.Operator)
				{
					case "2":
						sb.Append(">=");		
						break;
					case "3":
						sb.Append("<=");		
						break;
					case "0":
					case "22":
						sb.Append("==");		
						break;
					case "24":
						sb.Append("!=");		
						break;
					default:
						sb.Append(ImplantPage.Lookup.OpName(long.Parse(r.Operator)));		
						break;
				}

				sb.Append(' ');
				sb.Append(ImplantPage.Lookup.AttributeValue(r.ID,r.Value));
				sb.Append('\n');
			}
			return sb.ToString();
		}
	}
}
