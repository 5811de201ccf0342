/*
 * Empty type that holds only a parameterless constructor, with no state.
 */
using System.Windows.Forms;

using Tormeria.EmuTools.Interface.Data;

namespace Tormeria.EmuTools.Implants
{
	internal class Implant
	{
		public Implant()
		{
		}
	}
}
