/*
 * A user control that pairs an inner checkbox with a label: Text reads and writes the label, and
 * Checked reads and writes the checkbox. The checkbox's CheckedChanged is raised again as
 * OnCheckChanged, with this control as the sender. When the inner checkbox gains focus, a flag is
 * set and a dotted rectangle is drawn around the whole control, and OnPaint repeats that rectangle
 * for as long as the flag holds. Losing focus clears the flag and invalidates the control to erase
 * it, and a double click on the label toggles the box.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Tormeria.EmuTools.AIPerks
{
	public partial class CustomCheckbox : System.Windows.Forms.UserControl
	{
		#region Events
		public event EventHandler OnCheckChanged;
		#endregion

		#region Constructor
		public CustomCheckbox()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();			
            checkBox1.CheckedChanged +=new EventHandler(checkBox1_CheckedChanged);
			checkBox1.GotFocus +=new EventHandler(checkBox1_GotFocus);
			checkBox1.LostFocus +=new EventHandler(checkBox1_LostFocus);
        }
		#endregion

        public override string Text
        {
            get
            {
                return lblText.Text;
            }
            set
            {
                lblText.Text = value;
            }
        }

        #region Public Accesors
		public bool Checked
		{
			get
			{
				return checkBox1.Checked;
			}
			set
			{
				checkBox1.Checked = value;
			}
		}
		private void checkBox1_CheckedChanged(object sender, EventArgs e)
		{
			if (OnCheckChanged != null)
				OnCheckChanged(this, e);
		}
		#endregion

		private void lblText_Click(object sender, EventArgs e)
		{
			if (!Focused)
				Focus();
		}

		#region Focus Events
		private bool focus = false;
		protected override void OnPaint (PaintEventArgs e)
		{
 			base.OnPaint (e);
			if (focus)
				DrawFocusRect(e.Graphics);
		}
		
		/// <summary>
		/// Draws straight onto the control outside a paint pass; the mark lasts only until the next
		/// repaint, which OnPaint then redraws while focus is true.
		/// </summary>
		private void DrawFocusRect()
		{
			Graphics g = CreateGraphics();
			DrawFocusRect(g);	
			g.Dispose();
		}

		private void DrawFocusRect(Graphics g)
		{
			Pen p = new Pen(Color.Black, 1);
			p.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;
			Rectangle r = this.ClientRectangle;
			// Shrinks the rectangle by one pixel so its right and bottom edges fall inside the
			// client area rather than just past it.
			r.Width -= 1; r.Height -= 1;
			g.DrawRectangle(p,r);
			p.Dispose();
		}

		private void checkBox1_GotFocus(object sender, EventArgs e)
		{
			focus = true;
			DrawFocusRect();
			// Raises the user control's own GotFocus, so code listening on this control hears
			// about focus on the inner checkbox.
			OnGotFocus(e);
		}

		private void checkBox1_LostFocus(object sender, EventArgs e)
		{
			focus = false;
			// Repainting with focus now false drops the dotted rectangle.
			Invalidate();
			OnLostFocus(e);
		}
		#endregion

		private void lblText_DoubleClick(object sender, EventArgs e)
		{
			checkBox1.Checked = !checkBox1.Checked;
		}
	}
}
