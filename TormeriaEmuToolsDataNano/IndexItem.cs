/*
 * Immutable record of two quality bounds and a name, set once in the constructor and only read
 * afterwards; the nano loader in this document fills the first bound with each line's parsed
 * leading number and the second with zero.
 */
using System;
using Tormeria.EmuTools.Interface.Index;

namespace Tormeria.EmuTools.Data.Nano
{
	/// <summary>
	/// Index item for nanos.
	/// </summary>
	internal class IndexItem : IIndexItem
	{
		#region variables
		private int minQL;
		private int maxQL;
		private String name;
		#endregion

		#region Constructors
		public IndexItem(int minql, int maxql, String name)
		{
			minQL = minql;
			maxQL = maxql;
			this.name = name;
		}
		#endregion

		#region properties

		public int MinQL
		{
			get {
				return minQL;
			}
		}
		public String Name
		{
			get	{
				return name;
			}
		}
		public int MaxQL
		{
			get {
				return maxQL;
			}
		}
		#endregion
	}
}
