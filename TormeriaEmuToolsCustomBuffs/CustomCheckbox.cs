/*
 * A user control pairing a text label with a small checkbox anchored to its right edge. Text and
 * Checked forward to those inner controls, and check-state changes are re-raised as OnCheckChanged
 * with this control as sender. While the inner checkbox has focus, the focus flag makes OnPaint
 * draw a dotted rectangle around the whole control. On losing focus, the flag clears and a repaint
 * erases the rectangle.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Tormeria.EmuTools.CustomBuffs
{
    public class CustomCheckbox : UserControl
    {
        private System.Windows.Forms.CheckBox checkBox1;
        public System.Windows.Forms.Label lblText;
        /// <summary>
        /// Created inside the components container, so it is disposed together with that container.
        /// </summary>
        public System.Windows.Forms.ToolTip tip;
        private System.ComponentModel.IContainer components;

		// focus rect drawing from: http://www.codeproject.com/KB/miscctrl/Ownercheckedlistbox.aspx
		bool focus = false;
        public CustomCheckbox()
        {
            InitializeComponent();
            // Raised on every CheckState change, whether it comes from a click or from setting
            // Checked.
            this.checkBox1.CheckStateChanged += new EventHandler(checkBox1_CheckStateChanged);
            this.checkBox1.GotFocus += new EventHandler(checkBox1_GotFocus);
            // Both focus handlers also raise the matching focus event on this control, so
            // subscribers see its focus rather than the inner checkbox's.
            this.checkBox1.LostFocus += new EventHandler(checkBox1_LostFocus);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.checkBox1 = new System.Windows.Forms.CheckBox();
            this.lblText = new System.Windows.Forms.Label();
            this.tip = new System.Windows.Forms.ToolTip(this.components);
            this.SuspendLayout();
            // 
            // checkBox1
            // 
            this.checkBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.checkBox1.Location = new System.Drawing.Point(247, 1);
            this.checkBox1.Name = "checkBox1";
            this.checkBox1.Size = new System.Drawing.Size(16, 22);
            this.checkBox1.TabIndex = 0;
            // 
            // lblText
            // 
            this.lblText.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblText.Location = new System.Drawing.Point(1, 1);
            this.lblText.Name = "lblText";
            this.lblText.Size = new System.Drawing.Size(239, 22);
            this.lblText.TabIndex = 1;
            this.lblText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lblText.Click += new System.EventHandler(this.lblText_Click);
            // 
            // CustomCheckbox
            // 
            this.Controls.Add(this.lblText);
            this.Controls.Add(this.checkBox1);
            this.Name = "CustomCheckbox";
            this.Size = new System.Drawing.Size(264, 24);
            this.ResumeLayout(false);
        }

        public override string Text
        {
            get
            {
                return this.lblText.Text;
            }
            set
            {
                this.lblText.Text = value;
            }
        }

        public bool Checked
        {
            get
            {
                return this.checkBox1.Checked;
            }
            set
            {
                this.checkBox1.Checked = value;
            }
        }

		public event EventHandler OnCheckChanged;

		private void checkBox1_CheckStateChanged(object sender, EventArgs e)
		{
			if (OnCheckChanged != null)
			{
				// Subscribers get this control as sender, not the inner checkbox.
				this.OnCheckChanged(this, e);
			}
		}

        private void lblText_Click(object sender, EventArgs e)
        {
            // Clicking the label moves focus to this control, because the label itself does not
            // take focus.
            if (!this.Focused)
                this.Focus();
        }

		//-------------------from:
		//  http://www.codeproject.com/KB/miscctrl/Ownercheckedlistbox.aspx

		#region WM_PAINT handling

		protected override void OnPaint(PaintEventArgs e)
		{
			//use base to draw content
			base.OnPaint(e);
			//draw extra border
			if (focus)
			{
				// Drawn only while the inner checkbox holds focus, so ordinary repaints after
				// focus is lost draw nothing extra.
				DrawFocusRect(e.Graphics);
			}

		}//OnPaint


		 /// <summary>
		 /// Needed when MouseDown receive the Focus and 
		 /// we wants to draw the focus rectangle
		 /// </summary>
		private void DrawFocusRect()
		{
			// Draws right away, outside the paint cycle; the rectangle survives later repaints
			// because OnPaint redraws it while the focus flag is set.
			Graphics dc = CreateGraphics();
			DrawFocusRect(dc);
			dc.Dispose();
		}//end DrawFocusRect


		 /// <summary>
		 /// Just draw the focus rectangle to the specified 
		 /// graphics object
		 /// </summary>
		private void DrawFocusRect(Graphics g)
		{
			Pen ponePixel = new Pen(Color.Black, 1);
			ponePixel.DashStyle = DashStyle.Dot;
			Rectangle r = ClientRectangle;
			// Shrinking by one pixel keeps the right and bottom edges inside the client area; at
			// 264x24 the rectangle runs from (0,0) to (263,23).
			r.Width -= 1;
			r.Height -= 1;
			g.DrawRectangle(ponePixel, r);
			ponePixel.Dispose();
		}//end DrawFocusRect
		#endregion

		private void checkBox1_GotFocus(object sender, EventArgs e)
		{
			focus = true;
			DrawFocusRect();
			this.OnGotFocus(e);
		}

		private void checkBox1_LostFocus(object sender, EventArgs e)
		{
			focus = false;
			// Forces a repaint that, with the flag now false, paints over the dotted rectangle.
			this.Invalidate();
			this.OnLostFocus(e);
		}

    }
}
