using System;
using System.Windows.Forms;


namespace Tormeria.EmuTools.Implants
{
	internal class QLManipulator2 : IDataManipulator
	{				
		public int max = 0;
		public int min = 0;
		
		private int value = 0;
		private string name = string.Empty;
		private EventHandler dataChangedHandler;
		public string AllStats
		{
			get
			{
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
		
		/// <summary>
		/// Decreases the data by 1
		/// </summary>
		public void Down()
		{
			this.SetValue(this.value - 1);
		}
					
		private void SetValue(int val)
		{
			if(val >= this.min 
			   && val <= this.max
			   && val != this.value)
			{
				this.value = val;

				if(dataChangedHandler != null)
				{					
					dataChangedHandler(this, new EventArgs());
				}
			}			
		}
		
		/// <summary>
		/// Gets or sets the current value
		/// </summary>
		public object Value
		{
			get
			{
				return value;
			}
			
			set
			{					
				this.SetValue(int.Parse(value.ToString()));
			}
		}
		
		/// <summary>
		/// Event that gets fired when the content is changed
		/// </summary>
		public event EventHandler OnDataChanged
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				dataChangedHandler += value;
			}
			
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				dataChangedHandler -= value;
			}
		}
		
		/// <summary>
		/// Sets the value to the max value
		/// </summary>
		public void SetMax()
		{
			this.SetValue(this.max);
		}
		
		/// <summary>
		/// Sets the value to the min value
		/// </summary>
		public void SetMin()
		{
			this.SetValue(this.min);
		}
		
		/// <summary>
		/// Increases the data by 1
		/// </summary>
		public void Up()
		{
			this.SetValue(this.value + 1);
		}
		
		/// <summary>
		/// Gets or sets the name of the data item managed by the DataManager
		/// </summary>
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
		
		public string ToString()
		{			
			return null;
		}
		
		public void Refresh()
		{			
			
		}	
	}
}
