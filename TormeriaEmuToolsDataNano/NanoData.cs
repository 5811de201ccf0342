/*
 * Holds a nano's id and NCU value, fixed at construction, and passes the name to the DataItem
 * base. Its on-use table and use requirements are public mutable fields that callers fill in
 * afterwards.
 */
using System;
using System.Collections;

namespace Tormeria.EmuTools.Data.Nano
{
	/// <summary>
	/// Class stores information about a nano crystal.
	/// </summary>
	public class NanoData : DataItem
	{
		#region public constants
		public readonly int AOID;
		public readonly int NCU;
		#endregion
		#region public variables
		public Hashtable OnUse = new Hashtable();
		public Requirements ToUse = new Requirements();
		#endregion

		#region constructors
		public NanoData(int aoid, int ncu, String name) : base(name)
		{
			AOID = aoid;
			NCU = ncu;
		}

		#endregion
	}
}
