/*
 * Shows an item's effects as a read-only grid drawn with GDI+, where an outer scrolling control
 * hosts an inner control that does all the work. The inner control first measures attribute names
 * from the skill item collection to fix cell sizes and the column count. When effects arrive, it
 * groups the matching skill items by category, deals whole groups into those columns, and resizes
 * itself to the tallest column. Painting walks the prepared columns and draws each group's bold
 * heading followed by its name and value pairs. SkillItemCollection must be assigned before
 * Effects, because parsing reads its categories and the column count that measuring computes.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using AODB.Utilities;

namespace Tormeria.EmuTools.Skills.Tools
{
	/// <summary>
	/// Summary description for EffectsSummary.
	/// </summary>
	public class EffectsSummary : System.Windows.Forms.UserControl
	{
		private EffectsSummaryInner effectsSummaryInner1;
		/// <summary>
		/// Scroll offset written back into AutoScrollPosition on every paint; whatever the caller
		/// stores here is reapplied each time.
		/// </summary>
		public System.Drawing.Point storedPosition;

		private System.ComponentModel.Container components = null;

		public EffectsSummary()
		{
			InitializeComponent();

			this.Paint += new PaintEventHandler(EffectsSummary_Paint);
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		private void InitializeComponent() 
		{
			this.effectsSummaryInner1 = new Tormeria.EmuTools.Skills.Tools.EffectsSummaryInner();
			this.SuspendLayout();
			// 
			// effectsSummaryInner1
			// 
			this.effectsSummaryInner1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.effectsSummaryInner1.Location = new System.Drawing.Point(0, 0);
			this.effectsSummaryInner1.Name = "effectsSummaryInner1";
			this.effectsSummaryInner1.Size = new System.Drawing.Size(456, 24);
			this.effectsSummaryInner1.TabIndex = 0;
			// 
			// EffectsSummary
			// 
			this.AutoScroll = true;
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.effectsSummaryInner1});
			this.Name = "EffectsSummary";
			this.Size = new System.Drawing.Size(456, 240);
			this.ResumeLayout(false);

		}
		#endregion

		public Tormeria.EmuTools.Interface.Skills.Item.ISkillItemCollection SkillItemCollection
		{
			set
			{
				effectsSummaryInner1.SkillItemCollection = value;
			}
		}

		public Tormeria.EmuTools.Interface.Data.IEffects Effects
		{
			set
			{
				effectsSummaryInner1.Effects = value;
			}
		}

		private void EffectsSummary_Paint(object sender, PaintEventArgs e)
		{
			// The handler detaches itself before setting the scroll position and reattaches
			// afterwards, leaving exactly one subscription.
			this.Paint -= new PaintEventHandler(EffectsSummary_Paint);

			this.AutoScrollPosition = this.storedPosition;
			
			this.Paint += new PaintEventHandler(EffectsSummary_Paint);
		}
	}

	/// <summary>
	/// Summary description for EffectsSummaryInner.
	/// </summary>
	public class EffectsSummaryInner : System.Windows.Forms.UserControl
	{
		private Tormeria.EmuTools.Interface.Skills.Item.ISkillItemCollection skillItemCollection = null;
		private Tormeria.EmuTools.Interface.Data.IEffects effects = null;

		/// <summary>
		/// Effect IDs copied from the last assigned effects; ParseEffects tests skill item IDs
		/// against this list.
		/// </summary>
		private ArrayList effectsIDs = new ArrayList();

		private System.ComponentModel.Container components = null;

		public EffectsSummaryInner()
		{
			InitializeComponent();

			this.Resize += new EventHandler(EffectsSummaryInner_Resize);
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		private void InitializeComponent() 
		{
			this.Name = "EffectsSummaryInner";
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.EffectsSummaryInner_Paint);
		}
		#endregion

		public Tormeria.EmuTools.Interface.Skills.Item.ISkillItemCollection SkillItemCollection
		{
			set
			{
				this.skillItemCollection = value;
				this.SetupSkills();
			}
		}

		public Tormeria.EmuTools.Interface.Data.IEffects Effects
		{
			set
			{
				// Requires a non-null value: its IDs are copied, the groups are rebuilt and a
				// repaint is queued.
				this.effects = value;
				this.effectsIDs.Clear();
				this.effectsIDs.AddRange(this.effects.IDs);
				this.ParseEffects();
				this.Invalidate();
			}
		}

		private void DrawEffects()
		{
			Graphics g = this.CreateGraphics();

			this.DrawEffects(g);

			g.Dispose();
		}

		/// <summary>
		/// One ColumnManager per display column, filled by ParseEffects and read by DrawEffects; in
		/// each group, entry 0 is a heading string and the rest are NameValue pairs.
		/// </summary>
		private ArrayList Columns = new ArrayList();
		private int itemWidth = 0;
		private int itemHeight = 0;
		private int itemCaptionWidth = 0;
		private int itemValueWidth = 0;

		private static AODB.Utilities.Lookup Lookup = new AODB.Utilities.Lookup();

		/// <summary>
		/// Number of columns that fit the current width, at least 1 once SetupSkills has run.
		/// </summary>
		private int columns = 0;

		private void ParseEffects()
		{
			this.Columns.Clear();

			ColumnManager allGroups = new ColumnManager();


			// With no effects, Columns stays empty and the height is left unchanged.
			if(this.effectsIDs.Count == 0)
			{
				return;
			}


			ArrayList group;
			bool headingAdded;
			Tormeria.EmuTools.Interface.Skills.Item.ISkillCategory skillCategory;
			Tormeria.EmuTools.Interface.Skills.Item.ISkillItem skillItem;
			NameValue nv;

			foreach(int catid in this.skillItemCollection.Categories.GetIDs())
			{
				headingAdded = false;
				group = new ArrayList();


				skillCategory = this.skillItemCollection.Categories[catid];

				for(int i=0; i<skillCategory.Count; i++)
				{
					skillItem = skillCategory[i];

					if(this.effectsIDs.Contains(skillItem.ID))
					{
						// The heading is added only before the first matching item, so a category
						// with no matching item produces no group.
						if(!headingAdded)
						{
							headingAdded = true;
							group.Add("[" + skillCategory.Name + "]");
						}

						nv = new NameValue();
						nv.Name = Lookup.AttributeName(skillItem.ID);
						nv.Value = Lookup.AttributeValue(skillItem.ID, this.effects.GetByID(skillItem.ID).Value);


						group.Add(nv);
					}
				}


				if(headingAdded)
				{
					allGroups.Column.Add(group);
				}
			}


			// Target size per column in TotalCount units, rounded up so that every group finds a
			// column: 11 lines over 2 columns gives 6.
			int itemsInColumn = (allGroups.TotalCount + this.columns - 1)/this.columns;
			int maxCount = 0;

			for(int i=0; i<this.columns; i++)
			{
				ColumnManager column=new ColumnManager();

				// Whole groups are taken in order until the target is reached, so a group is never
				// split and a column can exceed the target; groups of 4 and 3 with a target of 5
				// give a first column of 4+1+3 = 8.
				while(allGroups.Column.Count>0 && column.TotalCount<itemsInColumn)
				{
					column.Column.Add(allGroups.Column[0]);
					allGroups.Column.RemoveAt(0);
				}

				if(column.TotalCount>maxCount)
				{
					maxCount = column.TotalCount;
				}

				this.Columns.Add(column);
			}

			int lineSpace = 1;
			{
				// Height follows the tallest column at itemHeight plus one pixel per line, plus a
				// 10 pixel margin; 8 lines of 13 pixels give 8*13+8 = 112, so Height becomes 122.
				int newHeight = maxCount * this.itemHeight + lineSpace * maxCount;

				if(this.ClientSize.Height != newHeight)
				{
					this.Height = newHeight + 10;
				}
			}
		}

		private void EffectsSummaryInner_Paint(object sender, PaintEventArgs e)
		{
			this.Paint -= new PaintEventHandler(EffectsSummaryInner_Paint);

			this.DrawEffects(e.Graphics);

			this.Paint += new PaintEventHandler(EffectsSummaryInner_Paint);
		}

		private void DrawEffects(Graphics g)
		{
			// Nothing is drawn until both inputs are set.
			if(this.effects==null || this.skillItemCollection==null)
			{
				return;
			}

			int lineSpace = 1;
			
			int y = lineSpace;
			int x = lineSpace;

			Font boldFont = new Font(this.Font.FontFamily, 
				this.Font.Size, 
				FontStyle.Bold, 
				this.Font.Unit, 
				this.Font.GdiCharSet);

			foreach(ColumnManager column in this.Columns)
			{
				foreach(ArrayList group in column.Column)
				{
					// Entry 0 of each group is the category heading, drawn in bold; each pair
					// below it takes one line, with values starting at the widest caption width.
					g.DrawString(group[0].ToString(), boldFont, SystemBrushes.ControlText, x, y);

					for(int i=1; i<group.Count; i++)
					{
						y += this.itemHeight + lineSpace;

						NameValue info = (NameValue)group[i];

						g.DrawString(info.Name, this.Font, SystemBrushes.ControlText, x, y);
						g.DrawString(info.Value, this.Font, SystemBrushes.ControlText, x + this.itemCaptionWidth, y);
					}

					// Two line steps after a group leave a blank line before the next heading.
					y += this.itemHeight + lineSpace;
					y += this.itemHeight + lineSpace;
				}

				// Each column restarts at the top and moves right by one full cell width.
				y = lineSpace;
				x += this.itemWidth;
			}
			boldFont.Dispose();
		}

		private void EffectsSummaryInner_Resize(object sender, EventArgs e)
		{
			// Resizing recomputes sizes and the column count but does not rebuild Columns, so the
			// new count takes effect at the next Effects assignment.
			this.SetupSkills();
		}

		private void SetupSkills()
		{
			if(this.skillItemCollection==null)
			{
				return;
			}


			double width = 0;
			double valueWidth = 0;
			double height = 0;			

			Graphics g = this.CreateGraphics();

			for(int i=0; i<this.skillItemCollection.Count; i++)
			{
				Tormeria.EmuTools.Interface.Skills.Item.ISkillItem skillItem = this.skillItemCollection.GetByIndex(i);

				// Caption width and line height come from the widest and tallest attribute name
				// across the whole collection, not only from this item's effects.
				SizeF textSize = g.MeasureString(Lookup.AttributeName(skillItem.ID), this.Font);

				if(textSize.Width > width)
				{
					width = textSize.Width;
				}
				
				if(textSize.Height > height)
				{
					height = textSize.Height;
				}
			}

			// Value cells get a fixed width measured from a sample string rather than from the
			// actual values.
			valueWidth = g.MeasureString(" WWWWWW ", this.Font).Width;

			g.Dispose();


			// Captions 150 wide and values 60 wide in a 456 pixel client area give floor(456/210)
			// = 2 columns, each 210 pixels wide.
			this.columns = (int)Math.Floor(this.ClientRectangle.Width / (width + valueWidth));

			if(this.columns==0)
			{
				this.columns = 1;
			}

			this.itemWidth = (int)Math.Ceiling(width + valueWidth);
			this.itemHeight = (int)Math.Ceiling(height);
			this.itemValueWidth = (int)Math.Ceiling(valueWidth);
			this.itemCaptionWidth = (int)Math.Ceiling(width);
		}
	}


	class ColumnManager
	{
		public ArrayList Column = new ArrayList();

		public ColumnManager()
		{
		}

		/// <summary>
		/// Counts every entry of every group plus one separator line between consecutive groups:
		/// groups of 3 and 2 count as 3+1+2 = 6.
		/// </summary>
		public int TotalCount
		{
			get
			{
				int itemCount = 0;

				foreach(ArrayList group in this.Column)
				{
					if(itemCount > 0)
					{
						itemCount++;
					}

					itemCount += group.Count;
				}

				return itemCount;
			}
		}
	}

	/// <summary>
	/// Name and formatted value of one effect line.
	/// </summary>
	class NameValue
	{
		public string Name;
		public string Value;

		public NameValue()
		{
		}
	}
}
