using System.Text;
using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Index;

namespace Tormeria.EmuTools.Equipment
{
	/// <summary>
	/// Formats data items, effects and requirements as readable text.
	/// </summary>
	internal class DataItemParser
	{
		public static string ParseDataItem (IEffects effects)
		{
			StringBuilder sb = new StringBuilder ();

			sb.Append ('\n');
			sb.Append ('\n');

			for (int i = 0; i < effects.Count (); i++)
			{

				sb.Append (' ');
				sb.Append (EquipmentPage.Lookup.AttributeName (effects [i].ID));
				sb.Append (' ');
				sb.Append (EquipmentPage.Lookup.AttributeValue (effects [i].ID, effects [i].Value));
				sb.Append ('\n');
			}
			return sb.ToString ();
		}

		/// <summary>
		/// Take a dataitem and an itemql and returns the formatted parsed string.
		/// </summary>
		/// <param name="data">IDataItem including all QL (normally only going to have 1).</param>
		/// <param name="ql">The specific QLData</param>
		public static string ParseDataItem (IDataItem data, IItemQL ql, IIndexItemSlot slot)
		{
			StringBuilder sb = new StringBuilder ();
			// header
			sb.Append (data.Name);
			sb.Append (',');
			sb.Append (slot.Slot);
			sb.Append ('\n');
			sb.Append ('\n');

			// effects
			sb.Append ("Effects:");
			sb.Append ('\n');
			for (int i = 0; i < ql.Effects.Count(); i++)
			{

				sb.Append (' ');
				sb.Append (EquipmentPage.Lookup.AttributeName (ql.Effects [i].ID));
				sb.Append (' ');
				sb.Append (EquipmentPage.Lookup.AttributeValue (ql.Effects [i].ID, ql.Effects [i].Value));
				sb.Append ('\n');
			}

			// requirements
			sb.Append ('\n');
			sb.Append ("Requirements:");
			sb.Append ('\n');
			sb.Append (ParseRequirements (ql.Requirements));

			return sb.ToString ();
		}

		private static string ParseRequirements (IRequirements requirements)
		{
			StringBuilder sb = new StringBuilder ();

			// for each requirement tag
			for(int i=0; i < requirements.Count (); i++)
			{
				IRequirement req = requirements[i];

				// space
				sb.Append (' ');
				// requirement target
				if (req.Target != string.Empty)
				{
					sb.Append (req.Target);
					sb.Append (' ');
				}

				// equal
				sb.Append (req.ChildOperator == "And" ? string.Empty : req.ChildOperator);
				sb.Append (' ');

				// skillname
				string name = EquipmentPage.Lookup.AttributeName (req.ID);
				if (name != "Flags")
				{
					sb.Append (name);
					sb.Append (' ');
				}

				int val = req.Value;

				switch(req.Operator)
				{
					case "2"://">=";
						sb.Append (">=");
						val++;
						break;
					 case "3"://"<=";
						sb.Append ("<=");
						val--;
						break;
					case "0":case "22"://"==";
						sb.Append ("==");
						break;
					case "24"://"!=";
						sb.Append ("!=");
						break;
					case "93":
						sb.Append ("Perk Alien Technology Expertise");
						break;
					default:
						sb.Append (EquipmentPage.Lookup.OpName (long.Parse (req.Operator)));
						break;
				}

				// value formatted
				sb.Append (' ');

				if (name == "Expansion")
				{ // expansion
					string add = string.Empty;
					switch (req.Value)
					{
						case 1:
							add = "Notum Wars";
							break;
						case 2:
							add = "Shadowlands";
							break;
							// apparently invasion is 4 or 8
						case 4:
						case 8:
							add = "Alien Invasion";
							break;
							// 3 is apparently ALL expansions (but you don't get it over 127 QL), so no point in listing this.
						case 3:
							break;
					}
					sb.Append (add);
				}
				else
				{
					// now normal priority skill ??
					if (req.Operator == "93")
					{
						//(perk) Alien Technology Expertise 
						switch (val)
						{
							case 1250:
								sb.Append ("(L1) trained");
								break;
							case 1251:
								sb.Append ("(L2) trained");
								break;
							case 1252:
								sb.Append ("(L3) trained");
								break;
						}
					}
					else
						sb.Append (EquipmentPage.Lookup.AttributeValue (req.ID, val));
				}


				// newline
				sb.Append ('\n');
			}

			return sb.ToString ();
		}
	}
} // DataItemParser.cs
