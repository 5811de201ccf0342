/*
 * Shows a stat-effects summary control in an auto-scrolling window, passing it effects and a skill
 * collection through write-only properties. The effects are also kept in a field so every resize
 * hands them to the control again, and both resizing and activation reset the scroll to
 * storedPosition.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Tormeria.EmuTools.Skills.Tools;
using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Skills.Item;

namespace Tormeria.EmuTools
{
	internal class TotalForm : Form
	{
		private EffectsSummaryInner effectsSummary1;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		private Effects _Effects = new Effects();

		/// <summary>
		/// Scroll offset restored on resize and activation; this class never changes it, so it
		/// stays at the origin unless set from outside.
		/// </summary>
		public Point storedPosition = new Point(0, 0);

		public TotalForm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			this.Activated += new System.EventHandler(this.TotalForm_Activated);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.effectsSummary1 = new Tormeria.EmuTools.Skills.Tools.EffectsSummaryInner();
			this.SuspendLayout();
			// 
			// effectsSummary1
			// 
			this.effectsSummary1.Anchor = ((AnchorStyles.Top | AnchorStyles.Left)
				| AnchorStyles.Right);
			this.effectsSummary1.Location = new System.Drawing.Point(0, 0);
			this.effectsSummary1.Name = "effectsSummary1";
			this.effectsSummary1.Size = new System.Drawing.Size(472, 256);
			this.effectsSummary1.TabIndex = 0;
			// 
			// TotalForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size(480, 262);
			this.Controls.Add(this.effectsSummary1);
			this.Name = "TotalForm";
			this.Text = "Total Stats";
			this.Resize += new System.EventHandler(this.TotalForm_Resize);
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.TotalForm_Paint);
			this.ResumeLayout(false);

		}
		#endregion

		private void TotalForm_Resize(object sender, System.EventArgs e)
		{
			// Before Effects is first set, this passes an empty set to the summary control.
			this.effectsSummary1.Effects = _Effects;
			this.AutoScrollPosition = this.storedPosition;
		}

		private void TotalForm_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			this.Paint -= new System.Windows.Forms.PaintEventHandler(this.TotalForm_Paint);
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.TotalForm_Paint);
		}

		public Effects Effects
		{
			set
			{
				// Stored so TotalForm_Resize can reassign the same effects later.
				this._Effects = value;
				this.effectsSummary1.Effects = value;
			}
		}

		public ISkillItemCollection Skills
		{
			set
			{
				// Unlike Effects, this is not stored here, so resizing never reapplies it.
				this.effectsSummary1.SkillItemCollection = value;
			}
		}

		private void TotalForm_Activated(object sender, System.EventArgs e)
		{
			this.AutoScrollPosition = this.storedPosition;
		}
	}
}
