using Tormeria.EmuTools.Interface.Data;

namespace Tormeria.EmuTools.Equipment {
	internal delegate void ApplyItemHandler(IDataItem dataItem, int QL, string slot);
}
