/*
 * Describes one on-use effect: a target string, an NCU value and an effect type, all fixed at
 * construction, plus a statistics collection.
 */
using System;

namespace Tormeria.EmuTools.Data.Nano
{
	/// <summary>
	/// Stores OnUse information for a NanoData object.
	/// </summary>
	public class OnUse
	{
		#region constants
		/// <summary>
		/// Each member is a distinct power of two from 1 to 256, so no value overlaps another.
		/// </summary>
		public enum eOnUseTypes
		{
			SelfModify = 1,
			SelfCastNano =2,
			TargetModify = 4,
			TargetCastNano = 8,
			AreaNanoAll = (1 << 4),
			TeamNanoAll = (1 << 5),
			AreaNanoNotSelf = (1 << 6),
			TeamNanoNotSelf = (1 << 7),
			HostileArea = (1 << 8)
		};
		#endregion
		#region public constants
		public readonly String Target;
		public readonly int NCU;
		public readonly eOnUseTypes Type;
		/// <summary>
		/// Only the reference is readonly; the Effects object is created here and its contents are
		/// populated after construction.
		/// </summary>
		public readonly Effects Statistics = new Effects();
		#endregion

		public OnUse(String target, int ncu, eOnUseTypes type)
		{
			Target = target;
			NCU = ncu;
			Type = type;
		}
	}
}
