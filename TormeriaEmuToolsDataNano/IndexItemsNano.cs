/*
 * Reads pipe-separated index files into a single "All" slot, adding one group per file read. It
 * also keeps an id-to-name table shared across loads. The profession-to-file map must be filled
 * through SetFile before any load. Load reads only the file mapped to the current Profesion.
 * LoadAll resets everything, then reads every mapped file. Name answers lookups from the id table.
 */
using System;
using System.IO;
using System.Collections;
using Tormeria.EmuTools.Interface.Index;

namespace Tormeria.EmuTools.Data.Nano
{
	internal class IndexItemsNano : IIndexItems
	{
		#region constants
		internal const String FILE_KEY_GENERIC = "Generic";
		#endregion
		#region private variables
		private String profession = String.Empty;
		private String workingDirectory = String.Empty;
		private Hashtable IndexFiles =	new Hashtable();
		private IndexItemSlots slots = new IndexItemSlots();
		private Hashtable items = new Hashtable();
		#endregion

		#region create representation
		internal void		SetWorkingDirectory(String directory)
		{
			workingDirectory = directory;
		}
		/// <summary>
		/// Calling again with the same profession replaces the earlier file name instead of
		/// throwing.
		/// </summary>
		internal void		SetFile(String profession, String Filename)
		{
			if(!IndexFiles.ContainsKey(profession))
				IndexFiles.Add(profession, Filename);
			else
				IndexFiles[profession] = Filename;
		}
		#endregion
		#region properties
		public String Profesion
		{
			get { return profession; }
			set
			{
				profession = value;
			}
		}

		public void Clear()
		{
			slots.Clear();
		}
		public IIndexItemSlots	Slots
		{
			get	{
				return slots;
			}
		}
		#endregion
		#region public IIndexItems members

		public void Load(String Slot)
		{
			//there is only one useful slot for these data items
			Slot = "All";
			
			// Only the slots are reset here; the id-to-name table keeps entries from earlier
			// loads, so Name can still answer for ids from other files.
			slots.Clear();
			
			// Profesion starts empty, so Load throws unless it has first been set to a key
			// registered through SetFile.
			if(IndexFiles.ContainsKey(profession))
			{
				string filename = Path.Combine(workingDirectory, IndexFiles[profession].ToString());
				LoadFile(filename, Slot);
			}
			else
				throw new Exception("Profession files not found, " + profession);
		}	

		/// <summary>
		/// Each line is expected as id|name. For example, "1234|Heal" adds IndexItem(1234, 0,
		/// "Heal"). A line without a pipe throws on parts[1], and a non-numeric id throws from
		/// int.Parse.
		/// </summary>
		private void	LoadFile(String filename, String slot)
		{
			StreamReader reader = new StreamReader(filename);
			
			if(!slots.ContainsSlot(slot))
			{
				slots.Add(new IndexItemSlot(slot));
			}

			IndexItemSlot indexSlot = slots[slot] as IndexItemSlot;
			IndexItemGroup group = new IndexItemGroup();

			String line;
			while( (line = reader.ReadLine()) != null)
			{
				String[] parts = line.Split(new char[] {'|'});
				String name = parts[1];
				int aoid = int.Parse(parts[0]);

				int maxQL  = 0;

				group.Add(new IndexItem(aoid, maxQL, name));
				// When an id repeats, the first name read is kept.
				if(!items.ContainsKey(aoid))
					items.Add(aoid, name);
			}
			reader.Close();

			// The group is attached only after the whole file is read, giving one group per file.
			indexSlot.Add(group);
		}		
		public void LoadAll()
		{
			slots.Clear();
			items.Clear();

			foreach(DictionaryEntry entry in IndexFiles)
			{
				// Profesion is left holding whichever key was enumerated last, and Hashtable
				// enumeration order is not defined.
				Profesion = entry.Key.ToString();
				// Each file's group is added beside the others, as Load would clear them first.
				LoadFile(Path.Combine(workingDirectory, entry.Value.ToString()), "All");
			}
		}
		#endregion
		#region public functions
		/// <summary>
		/// Unknown ids give String.Empty rather than null or an exception.
		/// </summary>
		public String Name(int aoid)
		{
			if(items.ContainsKey(aoid))
			{
				return items[aoid].ToString();
			}
			return String.Empty;
		}
		#endregion
	}
}
