/*
 * Shows an item's requirements as one formatted text line each, drawn onto an inner control hosted
 * by an outer wrapper that only forwards the requirements. Assigning requirements turns each entry
 * into a string made of target, child operator, attribute name, comparison symbol and value. The
 * strings are stored as a single group in one column, and the control is resized to fit that many
 * lines. Painting draws the stored lines top to bottom. It reuses ColumnManager and NameValue from
 * the effects summary and keeps the whole line in Name.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Text;
using AODB.Utilities;
using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Skills.Item;

namespace Tormeria.EmuTools.Skills.Tools
{
	/// <summary>
	/// Summary description for RequirementsSummary.
	/// </summary>
	public class RequirementsSummary : System.Windows.Forms.UserControl
	{
		private Tormeria.EmuTools.Skills.Tools.RequirementsSummaryInner requirementsSummaryInner1;
		private System.ComponentModel.Container components = null;

		public RequirementsSummary()
		{
			InitializeComponent();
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
			this.requirementsSummaryInner1 = new Tormeria.EmuTools.Skills.Tools.RequirementsSummaryInner();
			this.SuspendLayout();
			// 
			// requirementsSummaryInner1
			// 
			this.requirementsSummaryInner1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.requirementsSummaryInner1.Location = new System.Drawing.Point(0, 0);
			this.requirementsSummaryInner1.Name = "requirementsSummaryInner1";
			this.requirementsSummaryInner1.Size = new System.Drawing.Size(176, 24);
			this.requirementsSummaryInner1.TabIndex = 0;
			// 
			// RequirementsSummary
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.requirementsSummaryInner1});
			this.Name = "RequirementsSummary";
			this.Size = new System.Drawing.Size(176, 80);
			this.ResumeLayout(false);

		}
		#endregion

		public IRequirements Requirements
		{
			set
			{
				this.requirementsSummaryInner1.Requirements = value;
			}
		}
	}

	/// <summary>
	/// Summary description for RequirementsSummaryInner.
	/// </summary>
	internal class RequirementsSummaryInner : System.Windows.Forms.UserControl
	{
		private ISkillItemCollection skillItemCollection = null;
		private IRequirements requirements = null;

		private System.ComponentModel.Container components = null;

		public RequirementsSummaryInner()
		{
			InitializeComponent();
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
			this.Name = "RequirementsSummaryInner";
			this.Size = new System.Drawing.Size(144, 64);
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.RequirementsSummaryInner_Paint);

		}
		#endregion

		public ISkillItemCollection SkillItemCollection
		{
			set
			{
				this.skillItemCollection = value;
			}
		}


		public IRequirements Requirements
		{
			set
			{
				// Requires a non-null value; the lines are rebuilt at once and a repaint is
				// queued.
				this.requirements = value;
				this.ParseRequirements();
				this.Invalidate();
			}
		}

		private void DrawRequirements()
		{
			Graphics g = this.CreateGraphics();

			this.DrawRequirements(g);

			g.Dispose();
		}

		private static AODB.Utilities.Lookup Lookup = new AODB.Utilities.Lookup();
		private ArrayList Columns = new ArrayList();

		void ParseRequirements()
		{
			this.Columns.Clear();

			ColumnManager column = new ColumnManager();
			ArrayList group=new ArrayList();

			for(int i=0; i<this.requirements.Count(); i++)
			{
				StringBuilder sb = new StringBuilder();

				IRequirement requirement = this.requirements[i];

				// Every line starts with a space; an empty target adds nothing, while an "And"
				// child operator still leaves its trailing space.
				sb.Append(' ');

				if(requirement.Target != string.Empty)
				{	
					sb.Append(requirement.Target);
					sb.Append(' ');
				}

				sb.Append(requirement.ChildOperator=="And"?string.Empty:requirement.ChildOperator);
				sb.Append(' ');

				string attribute = Lookup.AttributeName(requirement.ID);
				sb.Append(attribute);
				sb.Append(' ');


				// Working copy of the value, which the comparison cases below may shift by one
				// before it is printed.
				int value = requirement.Value;


				switch(requirement.Operator)
				{
					// Code 2 prints ">=" with the value raised by one, so a stored 10 reads ">=
					// 11"; code 3 prints "<=" with the value lowered by one.
					case "2":
						sb.Append(">=");
						value++;
						break;
					case "3":
						sb.Append("<=");
						value--;
						break;

					case "0":
					case "22":
						sb.Append("==");
						break;
					
					case "24":
						sb.Append("!=");
						break;
					default:
						// Int64.Parse throws on an operator that is not numeric text.
						sb.Append(Lookup.OpName(Int64.Parse(requirement.Operator)));
						break;
				}

				sb.Append(' ');

				// Expansion names come from the unadjusted stored value: 1 and 2 each map to their
				// own name, 4 and 8 share one, and any other value appends nothing.
				if(attribute == "Expansion")
				{
					string expName = string.Empty;
					switch(requirement.Value)
					{
						case 1:
							expName = "Notum Wars";
							break;

						case 2:
							expName = "Shadowlands";
							break;	
						
						case 4:
						case 8:
							expName = "Alien Invasion";
							break;
					}

					sb.Append(expName);
				}
				else if(attribute == "Specialization")
				{
					// Uses the adjusted value and maps 4 to 3 and 8 to 4; with ">=" a stored 7
					// becomes 8 and prints as 4.
					if(value == 4)
					{
						value = 3;
					}
					else if(value == 8)
					{
						value = 4;
					}

					sb.Append(value.ToString());
				}
				else
				{
					// Other attributes are formatted by the lookup from the adjusted value.
					sb.Append(Lookup.AttributeValue(requirement.ID, value));
				}

				// The line ends in a newline inside the string; Value is left unset.
				sb.Append('\n');

				NameValue nv = new NameValue();
				nv.Name = sb.ToString();

				group.Add(nv);
			}

			// All lines form one group in one column, so TotalCount equals the number of
			// requirements.
			column.Column.Add(group);

			System.Drawing.Graphics g = this.CreateGraphics();
			// Line height is taken from a fixed sample string in the control font.
			SizeF size = g.MeasureString("ChemicalDamageModifier ", this.Font);
			g.Dispose();
			
			Size itemSize = size.ToSize();

			int columns = 1;
			int itemsInColumn = column.TotalCount/columns;
			Columns.Add(column);

			int itemHeight = itemSize.Height;
			int lineSpace = 1;
			// Three requirements at 13 pixels give 3*13+3*1 = 42, so Height becomes 52.
			int newHeight = itemsInColumn * itemHeight + itemsInColumn * lineSpace;

			if(this.ClientSize.Height != newHeight)
			{
				this.Height = newHeight + 10;
			}
		}

		private void RequirementsSummaryInner_Paint(object sender, PaintEventArgs e)
		{
			// The handler detaches itself while drawing and reattaches afterwards, keeping one
			// subscription.
			this.Paint -= new PaintEventHandler(RequirementsSummaryInner_Paint);

			this.DrawRequirements(e.Graphics);

			this.Paint += new PaintEventHandler(RequirementsSummaryInner_Paint);
		}

		private void DrawRequirements(Graphics g)
		{
			if(this.requirements==null)
			{
				return;
			}

			// Row height is measured again on the paint Graphics, using the same sample string as
			// ParseRequirements.
			SizeF size = g.MeasureString("ChemicalDamageModifier ", this.Font);
			Size itemSize = size.ToSize();
			int itemHeight = itemSize.Height;
			int x = 1;
			int y = 1;

			int longest = 200;

			// Any ColumnManager after the first starts one pixel to the right of this offset,
			// which is the sample width plus 200 pixels.
			int col2X = itemSize.Width + longest;

			int col1X = x;
			int col1Y = y;

			int captionWidth = itemSize.Width;

			Font boldFont = new Font(this.Font.FontFamily, 
				this.Font.Size, 
				FontStyle.Bold, 
				this.Font.Unit, 
				this.Font.GdiCharSet);

			foreach(ColumnManager column in this.Columns)
			{
				foreach(ArrayList group in column.Column)
				{
					for(int i=0; i<group.Count; i++)
					{
						NameValue nv = (NameValue)group[i];

						g.DrawString(nv.Name, this.Font, SystemBrushes.ControlText, col1X, col1Y);
						g.DrawString(nv.Value, this.Font, SystemBrushes.ControlText, col1X + captionWidth, col1Y);

						// Here x is 1, so each row advances by the measured height plus one pixel,
						// matching the spacing ParseRequirements used for the height.
						col1Y += itemHeight + x;
					}

					// Two extra rows follow each group.
					col1Y += itemHeight + x;
					col1Y += itemHeight + x;
				}

				col1Y=y;
				col1X=col2X + x;
			}
			boldFont.Dispose();
		}
	}
}
