/*
 * Holds process-wide shared state: a number format whose currency decimal separator is a period,
 * and one Lookup instance that the calculators use to name attributes by ID.
 */
using System.Windows.Forms;
using Tormeria.EmuTools.Interface.Skills.Breed;
using Tormeria.EmuTools.Interface.Skills.Profession;
using Tormeria.EmuTools.Interface.Skills.Title;
using Tormeria.EmuTools.Interface.Skills.Item;
using System.Globalization;
using AODB.Utilities;
using Tormeria.EmuTools.Interface.Data;

namespace Tormeria.EmuTools.Addin.Config
{
    public abstract class GlobalSettings
    {
        public static NumberFormatInfo ni;
        public static Lookup Lookup = new Lookup();
        static GlobalSettings()
        {
            ni = new NumberFormatInfo();
            ni.CurrencyDecimalSeparator = ".";
        }
    }
}
