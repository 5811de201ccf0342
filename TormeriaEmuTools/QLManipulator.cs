/*
 * Holds one bounded integer for the editor control and notifies listeners when it changes. Up,
 * Down, SetMin, SetMax and the Value setter all go through SetValue, which is the only place the
 * value changes and the only place OnDataChanged is raised.
 */
using System;

namespace Tormeria.EmuTools
{
	public class QLManipulator : IDataManipulator
	{
		public int max = 0;										
		public int min = 0;											
		private int value = 0;										
		private string name = string.Empty;					
		public int StepIncrement = 1;

		public event GetStringValue OnAllStats;	

		public QLManipulator(){}

		public string AllStats
		{
			get
			{
				// With no handler attached this returns null, not an empty string.
				if(OnAllStats != null)
				{
					string qlStats = string.Empty;
					OnAllStats(ref qlStats);
					return qlStats;
				}
				return null;
			}
		}

		public string GetMax()
		{
			return max.ToString();
		}

		public string GetMin()
		{
			return min.ToString();
		}

		public void Down()
		{
			SetValue(value - StepIncrement);
		}

		/// <summary>
		/// Out-of-range steps are dropped, not clamped. With min 0, max 10, value 1 and
		/// StepIncrement 3, Down tries -2, which is rejected, so the value stays 1. The event fires
		/// only on an actual change.
		/// </summary>
		private void SetValue(int val)
		{
			if (val >= min && val <= max && val != value)
			{
				value = val;
				if (OnDataChanged != null)
					OnDataChanged(this, new EventArgs());
			}
		}

		#region IDataManipulator Members

		public object Value
		{
			get{ return value; }
			set
			{
				int val;
				// Any object is accepted by going through ToString, so text such as "42" sets 42
				// and non-numeric text is silently ignored.
				if (Int32.TryParse(value.ToString(), out val))
					SetValue(val);
			}
		}

		public event EventHandler OnDataChanged;

		public void SetMax()
		{
			SetValue(max);
		}

		public void SetMin()
		{
			SetValue(min);
		}

		public void Up()
		{
			SetValue(value + StepIncrement);
		}

		public string Name
		{
			get
			{
				return name;
			}
			set
			{
				name = value;
			}
		}

		public override string ToString()
		{
			return null;
		}

		public void Refresh()
		{
		}

		#endregion
	}
}
