/*
 * Formats effects and requirements as plain text with one entry per line, using
 * CustomBuffPage.Lookup for attribute names, values and operator names. The named overload writes
 * a title, an "Effects:" section and a "Requirements:" section built by ParseRequirements.
 * ParseRequirements rewrites comparison operators as symbols and shifts the value to match.
 * Expansion, perk and Specialization values also get their own printed forms.
 */
using System;
using System.Text;

using Tormeria.EmuTools.Interface.Data;


namespace Tormeria.EmuTools.CustomBuffs
{
	class DataItemParser
	{
		public static string ParseDataItem(IEffects effects)
		{
			StringBuilder output = new StringBuilder();
			int index;

			// The two leading newlines leave the caller room to put a title above the effects
			// list.
			output.Append('\n');
			output.Append('\n');

			for (index = 0; index < effects.Count(); index++)
			{
				output.Append(' ');
				output.Append(CustomBuffPage.Lookup.AttributeName(effects[index].ID));
				output.Append(' ');
				output.Append(CustomBuffPage.Lookup.AttributeValue(effects[index].ID, effects[index].Value));
				output.Append('\n');
			}

			return output.ToString();
		}

		public static string ParseDataItem(string name, IEffects effects, IRequirements requirements)
		{
			StringBuilder output = new StringBuilder();
			int index;

			output.Append(name);
			output.Append('\n');
			output.Append('\n');

			output.Append("Effects:");
			output.Append('\n');						

			for (index = 0; index < effects.Count(); index++)
			{
				output.Append(' ');
				output.Append(CustomBuffPage.Lookup.AttributeName(effects[index].ID));
				output.Append(' ');
				output.Append(CustomBuffPage.Lookup.AttributeValue(effects[index].ID, effects[index].Value));
				output.Append('\n');
			}

			output.Append('\n');
			output.Append("Requirements:");
			output.Append('\n');
			output.Append(ParseRequirements(requirements));
			

			return output.ToString();
		}

		private static string ParseRequirements(IRequirements requirements)
		{
			StringBuilder output = new StringBuilder();
			int index;
			string rStr;

			// Each line reads: optional target, child operator, attribute name, operator, then the
			// value.
			for (index = 0; index < requirements.Count(); index++)
			{
				IRequirement thisRequirement = requirements[index];

				output.Append(' ');

				if (thisRequirement.Target != string.Empty)
				{
					output.Append(thisRequirement.Target);
					output.Append(' ');
				}

				// An "And" child operator prints nothing, so only the following space is written.
				if (thisRequirement.ChildOperator == "And")
					output.Append(string.Empty);
				else
					output.Append(thisRequirement.ChildOperator);
				
				output.Append(' ');

				string name = CustomBuffPage.Lookup.AttributeName(thisRequirement.ID);
				output.Append(name);

				output.Append(' ');

				// Operators "2" and "3" store the bound one step off. Value 3 with "2" prints ">=
				// 4", and value 5 with "3" prints "<= 4".
				int value = thisRequirement.Value; //particularly used for cap expressions - where 4 is a perk (but meaning >3, so easy lookup - but value of 5 = <= 4
				switch (thisRequirement.Operator)
				{
					case "2": //>= 
						output.Append(">=");
						value++;
						break;
					case "3": //<=
						output.Append("<=");
						value--;
						break;
					case "0": 
					case "22": //==
						output.Append("==");
						break;
					case "24": //!=
						output.Append("!=");
						break;
					case "93":
						output.Append("Perk Alien Technology Expertise ");
						break;
					default:
						// Any operator without its own case is passed to long.Parse, so a
						// non-numeric operator string throws.
						output.Append(CustomBuffPage.Lookup.OpName(long.Parse(thisRequirement.Operator)));
						break;
				}

				output.Append(' ');

				if (name == "Expansion")
				{
					rStr = string.Empty;
					// Reads the raw Value, not the shifted one; any value other than 1, 2 or 4
					// prints nothing.
					switch (thisRequirement.Value)
					{
						case 1:
							rStr = "Notum Wars";
							break;
						case 2:
							rStr = "Shadowlands";
							break;
						case 4:
							rStr = "Alien Invasion";
							break;
					}

					output.Append(rStr);
				}
				else if (thisRequirement.Operator == "93")
				{
					// Only the values 1250 to 1252 print a level; any other value prints nothing
					// after the perk text.
					switch (value)
					{
						case 1250:
							output.Append("(L1) trained");
							break;
						case 1251:
							output.Append("(L2) trained");
							break;
						case 1252:
							output.Append("(L3) trained");
							break;
					}
				}
				else if (name == "Specialization")
				{
					// 4 is found to be Controller
					// and 8 is found to be Breaker
					if (value == 4)
					{
						// This remap runs on the already shifted value. Value 3 with ">=" becomes
						// 4 and then prints as 3.
						value = 3;
					}
					else if (value == 8)
					{
						value = 4;
					}

					output.Append(value.ToString());
				}
				else
				{
					// All other attributes print the shifted value through the lookup.
					output.Append(CustomBuffPage.Lookup.AttributeValue(thisRequirement.ID, value));
				}

				output.Append('\n');
			}

			return output.ToString();
		}
	}
}
