/*
 * Defines a void callback type receiving a data item, an integer QL and a slot string.
 */
using Tormeria.EmuTools.Interface.Data;

namespace Tormeria.EmuTools.Equipment {
	public delegate void ApplyItemHandler(IDataItem dataItem, int QL, string slot);
}
