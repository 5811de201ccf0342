/*
 * Enum of edit modes for named buffs: none, edit or add.
 */
namespace Tormeria.EmuTools.CustomBuffs.NamedBuffs
{
    enum EnumEditBuffType
    {
        None=0,
        Edit=1,
        Add=2
    }
}
