using System.Windows.Forms;

using Tormeria.EmuTools.Data;
using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Item;

namespace Tormeria.EmuTools.Implants
{
	internal class Implant
	{
		public Implant()
		{
		}
	}
}
