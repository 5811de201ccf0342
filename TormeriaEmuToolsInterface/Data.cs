/*
 * Models items and their quality levels. A lookup yields IDataItem entries, each holding IItemQLs.
 * Each IItemQL carries effects and requirements keyed by integer ID. An interpolater derives
 * quality levels between stored ones, and slot filtering runs through IndexItems.
 */
using System;
using System.Collections;
using Tormeria.EmuTools.Interface.Index;

namespace Tormeria.EmuTools.Interface.Data
{
	public interface IDataItemLookup
	{
		void Initialise(string dataDirectory);
		IDataItems FindItems(string name, IEffects effects, IRequirements requirements, string slot);
		IDataItems FindItems(IEffects effects, IRequirements requirements, string slot);
		event EventHandler OnParseItem;
		/// <summary>
		/// The equipment page sets Profesion on its concrete lookup's alternate index rather than
		/// on this one.
		/// </summary>
		IIndexItems IndexItems { get; }
		bool PreLoaded { get; }
		IDataItems DataItems { get; }
		/// <summary>
		/// The equipment page calls this on both of its lookups in Initialise before binding them
		/// to slot controls.
		/// </summary>
		void PreLoadFile();
		IDataItem FindItem(string name);
		IInterpolater GetInterpolater();
	}

	public interface IDataItems
	{
		IDataItem this[string name] { get; }
		IDataItem this[int index] { get; }
		int Count();
		ICollection Items { get; }
		void ParseLinkIDs();
		void Add(IDataItem dataItem);
	}

	public interface IDataItem
	{
		IItemQLs QLs { get; }
		string Name { get; }
		ArrayList Slots { get; }
		IItemQL Interopolate(int ql);
		int MinQL { get; }
		int MaxQL { get; }
		IDataItem InteropolateItem(int ql);
		IDataItem Previous { get; set; }
		IDataItem Next { get; set; }
		IItemQL InterpolatedQL { get; }
		/// <summary>
		/// The equipment page appends "&amp;QL=" and the selected QL to this to form CurrentItemID.
		/// An empty value yields an empty ID.
		/// </summary>
		string JaydeAOID { get; }
	}

	public interface IItemQLs
	{
		IItemQL this[int index] { get; }
		IItemQL GetByQL(int ql);
		int Count();
		void Clear();
		int Add(IItemQL itemQL);
		void Remove(int index);
	}

	public interface IItemQL
	{
		int AOID { get; set; }
		bool Link { get; set; }
		IRequirements Requirements { get; }
		IEffects Effects { get; }
		int QL { get; set; }
		object Parent { get; }
	}

	public interface IEffects
	{
		IEffect this[int index] { get; }
		IEffect GetByID(int ID);
		/// <summary>
		/// To sum buffs, the equipment page walks IDs and calls GetByID for each. It reads a null
		/// from GetByID as an absent effect. For example, ID 5 at 10 plus ID 5 at 3 gives 13.
		/// </summary>
		int[] IDs { get; }
		int Count();
		void Clear();
		int Add(IEffect effect);
	}

	public interface IEffect
	{
		int ID { get; }
		/// <summary>
		/// Settable so that a summed total can be raised in place while combining slots.
		/// </summary>
		int Value { get; set; }
	}

	public interface IRequirements
	{
		IRequirement this[int index] { get; }
		IRequirement GetByID(int ID);
		int[] IDs { get; }
		int Count();
		void Clear();
		int Add(IRequirement requirement);
	}

	public interface IRequirement
	{
		int ID { get; }
		int Value { get; }
		string Operator { get; }
		string ChildOperator { get; }
		string Target { get; }
	}

	public interface IInterpolater
	{
		IItemQL Interpolate(int ql);
		IItemQL Interpolate(IItemQL minQL, IItemQL maxQL, int ql);
		int Interpolate(int minQL, int minValue, int maxQL, int maxValue, int ql);
		IItemQL Value { get; }
		IItemQLs QLRange { set; }
	}
}
