/*
 * Combines a check box and a separate label into one control that acts as a single labelled check
 * box. The inner box's CheckedChanged is re-raised as OnCheckChanged, and its focus changes are
 * forwarded as this control's own GotFocus and LostFocus. While the inner box holds focus, the
 * focus flag makes each repaint draw a dotted frame round the whole control. Clicking the label
 * moves focus to the control, and double-clicking it flips the check state.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Tormeria.EmuTools.Perks
{
	public class CustomCheckbox : System.Windows.Forms.UserControl
    {
        #region Variables
		public System.Windows.Forms.CheckBox checkBox1;
		public System.Windows.Forms.Label lblText;
		public System.Windows.Forms.ToolTip tip;
		private System.ComponentModel.IContainer components;

        /// <summary>
        /// Raised with this control, not the inner box, as sender, so handlers can tell which
        /// instance changed.
        /// </summary>
        public event EventHandler OnCheckChanged = null;
        /// <summary>
        /// True while the inner box holds focus; OnPaint reads it so the dotted frame survives
        /// repaints.
        /// </summary>
        private bool focus = false;

        #endregion

        #region Constructor etc
        public CustomCheckbox()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
            checkBox1.CheckedChanged += new EventHandler(checkBox1_CheckedChanged);
            checkBox1.GotFocus += new EventHandler(checkBox1_GotFocus);
            checkBox1.LostFocus += new EventHandler(checkBox1_LostFocus);
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}
		#endregion

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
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
            | System.Windows.Forms.AnchorStyles.Left)));
            this.checkBox1.Location = new System.Drawing.Point(1, 1);
            this.checkBox1.Name = "checkBox1";
            this.checkBox1.Size = new System.Drawing.Size(16, 22);
            this.checkBox1.TabIndex = 0;
            // 
            // lblText
            // 
            this.lblText.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblText.Location = new System.Drawing.Point(32, 1);
            this.lblText.Name = "lblText";
            this.lblText.Size = new System.Drawing.Size(224, 22);
            this.lblText.TabIndex = 1;
            this.lblText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lblText.Click += new System.EventHandler(this.lblText_Click);
            this.lblText.DoubleClick += new System.EventHandler(this.lblText_DoubleClick);
            // 
            // CustomCheckbox
            // 
            this.Controls.Add(this.lblText);
            this.Controls.Add(this.checkBox1);
            this.Name = "CustomCheckbox";
            this.Size = new System.Drawing.Size(264, 24);
            this.ResumeLayout(false);
        }
		#endregion

        #region Properties

        public override string Text
        {
            get { return lblText.Text; }
            set { lblText.Text = value; }
        }

        public bool Checked
        {
            get { return checkBox1.Checked; }
            set { checkBox1.Checked = value; }
        }
        #endregion

        private void checkBox1_CheckedChanged(object sender, EventArgs e)
        {
            if (OnCheckChanged != null)
                OnCheckChanged(this, e);
        }

        private void lblText_Click(object sender, EventArgs e)
        {
            if (!Focused)
                Focus();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (focus)
                DrawFocusRect(e.Graphics);
        }

        private void DrawFocusRect()
        {
            Graphics g = CreateGraphics();
            DrawFocusRect(g);
            g.Dispose();
        }

        /// <summary>
        /// Width and height are cut by one because DrawRectangle covers x to x+Width inclusive: a
        /// 264 by 24 client area gives a frame from 0 to 263 and 0 to 23, inside the control.
        /// </summary>
        private void DrawFocusRect(Graphics g)
        {
            Pen pen = new Pen(Color.Black, 1.0f);
            pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;
            Rectangle r = ClientRectangle;
            r.Width -= 1;
            r.Height -= 1;
            g.DrawRectangle(pen, r);
            pen.Dispose();
        }

        /// <summary>
        /// Draws the frame at once rather than waiting for a repaint, then reports the focus as
        /// this control's own.
        /// </summary>
        private void checkBox1_GotFocus(object sender, EventArgs e)
        {
            focus = true;
            DrawFocusRect();
            OnGotFocus(e);
        }

        /// <summary>
        /// Invalidate forces a repaint that leaves the frame out, now that the flag is false.
        /// </summary>
        private void checkBox1_LostFocus(object sender, EventArgs e)
        {
            focus = false;
            Invalidate();
            OnLostFocus(e);
        }

        /// <summary>
        /// Setting Checked here raises CheckedChanged, so a double-click also reaches
        /// OnCheckChanged.
        /// </summary>
        private void lblText_DoubleClick(object sender, EventArgs e)
        {
            checkBox1.Checked = !checkBox1.Checked;
        }
      }
}
