/*
 * Contract for each listed value: stepping it, jumping to its limits, reporting those limits as
 * text, refreshing, and signalling changes.
 */
using System;

namespace Tormeria.EmuTools
{
	public delegate void GetStringValue(ref string Value);

	public interface IDataManipulator
	{
		void Up();
		void Down();
		void SetMax();
		void SetMin();

		string Name{get;set;}
		string ToString();
		string AllStats {get;}
		string GetMax();
		string GetMin();
		void Refresh();

		event EventHandler OnDataChanged;

		object Value{get;set;}
	}
}
