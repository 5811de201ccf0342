/*
 * Indexes items per slot, in groups of named entries, each with a QL range. The equipment page
 * sets Profesion to a profession name and then reads Slots by slot name.
 */
namespace Tormeria.EmuTools.Interface.Index
{
	public interface IIndexItems
	{
		string Profesion { get; set; }
		void Clear();
		IIndexItemSlots Slots { get; }
		void Load(string slot);
		void LoadAll();
	}

	public interface IIndexItemSlots
	{
		IIndexItemSlot this[string slot] { get; }
		bool ContainsSlot(string slot);
		void Add(IIndexItemSlot slot);
		void Clear();
	}

	public interface IIndexItemSlot
	{
		string Slot { get; }
		IIndexItemGroup this[int index] { get; }
		int Count { get; }
	}

	public interface IIndexItemGroup
	{
		IIndexItem this[int index] { get; }
		int Count { get; }
	}

	public interface IIndexItem
	{
		int MinQL { get; }
		int MaxQL { get; }
		string Name { get; }
	}
}
