/*
 * Draws a captioned numeric editor whose buttons and text field act on a pluggable
 * IDataManipulator. Button presses and text edits go to the data source. The source's
 * OnDataChanged event then rewrites the text field and the min/max tooltips, so the field reflects
 * the value the source accepted. A placeholder source keeps the control usable before SetData is
 * called. FocusManager routes the children's focus events to the control, and OnPaint uses them to
 * draw an optional dashed focus frame.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Tormeria.EmuTools
{
	public class ItemSelectEx : System.Windows.Forms.UserControl
	{
		private class FocusManager
		{
			private ItemSelectEx item;

			public FocusManager(ItemSelectEx item)
			{
				this.item = item;
			}

			public void Add(Control control)
			{
				control.GotFocus += new EventHandler(control_GotFocus);
				control.LostFocus += new EventHandler(control_LostFocus);
				// Labels and panels do not take focus when clicked, so a click on them is turned
				// into focusing the whole control.
				if (control is Label || control is Panel)
					control.Click += new EventHandler(control_Click);
			}

			private void control_GotFocus(object sender, EventArgs e)
			{
				item.OnGotFocus(e);
			}

			private void control_LostFocus(object sender, EventArgs e)
			{
				item.OnLostFocus(e);
			}

			private void control_Click(object sender, EventArgs e)
			{
				item.Focus();
			}
		}

		/// <summary>
		/// Placeholder source used until SetData. Its empty GetMin/GetMax strings make the hover
		/// handlers set blank tooltips.
		/// </summary>
		private class DefaultDataManipulator : IDataManipulator
		{			 
			#region IDataManipulator Members

			public string GetMax()
			{
				return "";
			}

			public string GetMin()
			{
				return "";
			}

			public event EventHandler OnDataChanged;

			public void SetMax()
			{
			}

			public void SetMin()
			{
			}

			#endregion

			#region IDataManipulator Members


			public string Name
			{
				get
				{
					return null;
				}
				set
				{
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

			#region IDataManipulator Members


			public string AllStats
			{
				get
				{					
					return null;
				}
			}

			public object Value
			{
				get
				{
					return string.Empty;
				}
				set
				{
				}
			}

			public void Down()
			{
			}


			public void Up()
			{
			}

			#endregion
		}
		
		public event EventHandler OnShowStats;
		protected IDataManipulator m_Data;
		public System.Windows.Forms.Label lblCaption;
		protected Timer timer = null;
		protected int timerIterations = 0;
		private FocusManager focus;
		
		#region Designer fields
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button btnLeft;
		private System.Windows.Forms.Button btnRight;
		private System.Windows.Forms.TextBox txtData;
		private System.Windows.Forms.Button btnMax;
		private System.Windows.Forms.Button btnMin;
		private System.ComponentModel.IContainer components;
		protected System.Windows.Forms.ToolTip tip;
		#endregion
		
		private bool gotFocus = false;
		private bool showFocusRect = false;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.Control[] moveControls;
		private bool readOnly;

		public ItemSelectEx()
		{
			InitializeComponent();

			// Order matters: btnMin_VisibleChanged lays these out left to right in this sequence.
			moveControls = new Control[] {this.btnLeft, this.txtData, this.btnRight, this.btnMax};

			m_Data = new DefaultDataManipulator();			
			focus = new FocusManager(this);
			focus.Add(panel1);
			focus.Add(panel2);
			focus.Add(btnLeft);
			focus.Add(btnRight);
			focus.Add(txtData);
			focus.Add(btnMax);
			focus.Add(btnMin);
			focus.Add(lblCaption);
			ResizePanel();
		}

		public bool ReadOnly
		{
			set
			{				
				btnMax.Visible = !value;
				btnMin.Visible = !value;
				btnLeft.Visible = !value;
				btnRight.Visible = !value;
				readOnly = value;
			}
		}
		
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
				if (timer != null)
					timer.Dispose();
			}
			base.Dispose( disposing );
		}
		
		#region Component Designer generated code
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ItemSelectEx));
			this.lblCaption = new System.Windows.Forms.Label();
			this.panel1 = new System.Windows.Forms.Panel();
			this.btnMin = new System.Windows.Forms.Button();
			this.btnMax = new System.Windows.Forms.Button();
			this.btnLeft = new System.Windows.Forms.Button();
			this.btnRight = new System.Windows.Forms.Button();
			this.txtData = new System.Windows.Forms.TextBox();
			this.tip = new System.Windows.Forms.ToolTip(this.components);
			this.panel2 = new System.Windows.Forms.Panel();
			this.panel1.SuspendLayout();
			this.panel2.SuspendLayout();
			this.SuspendLayout();
			// 
			// lblCaption
			// 
			this.lblCaption.Dock = System.Windows.Forms.DockStyle.Left;
			this.lblCaption.Location = new System.Drawing.Point(0, 0);
			this.lblCaption.Name = "lblCaption";
			this.lblCaption.Size = new System.Drawing.Size(94, 20);
			this.lblCaption.TabIndex = 0;
			this.lblCaption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.lblCaption.MouseMove += new System.Windows.Forms.MouseEventHandler(this.lblCaption_MouseMove);
			this.lblCaption.MouseLeave += new System.EventHandler(this.lblCaption_MouseLeave);
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.btnMin);
			this.panel1.Controls.Add(this.btnMax);
			this.panel1.Controls.Add(this.btnLeft);
			this.panel1.Controls.Add(this.btnRight);
			this.panel1.Controls.Add(this.txtData);
			this.panel1.Dock = System.Windows.Forms.DockStyle.Right;
			this.panel1.Location = new System.Drawing.Point(94, 0);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(112, 20);
			this.panel1.TabIndex = 4;
			// 
			// btnMin
			// 
			this.btnMin.Image = ((System.Drawing.Image)(resources.GetObject("btnMin.Image")));
			this.btnMin.Location = new System.Drawing.Point(0, 2);
			this.btnMin.Name = "btnMin";
			this.btnMin.Size = new System.Drawing.Size(17, 16);
			this.btnMin.TabIndex = 0;
			this.btnMin.TabStop = false;
			this.btnMin.Click += new System.EventHandler(this.btnMin_Click);
			this.btnMin.VisibleChanged += new System.EventHandler(this.btnMin_VisibleChanged);
			this.btnMin.MouseEnter += new System.EventHandler(this.btnMin_MouseEnter);
			this.btnMin.MouseMove += new System.Windows.Forms.MouseEventHandler(this.btnMin_MouseMove);
			// 
			// btnMax
			// 
			this.btnMax.Image = ((System.Drawing.Image)(resources.GetObject("btnMax.Image")));
			this.btnMax.Location = new System.Drawing.Point(90, 2);
			this.btnMax.Name = "btnMax";
			this.btnMax.Size = new System.Drawing.Size(17, 16);
			this.btnMax.TabIndex = 4;
			this.btnMax.TabStop = false;
			this.btnMax.Click += new System.EventHandler(this.btnMax_Click);
			this.btnMax.MouseEnter += new System.EventHandler(this.btnMax_MouseEnter);
			this.btnMax.MouseMove += new System.Windows.Forms.MouseEventHandler(this.btnMax_MouseMove);
			this.btnMax.MouseLeave += new System.EventHandler(this.btnMax_MouseLeave);
			// 
			// btnLeft
			// 
			this.btnLeft.Image = ((System.Drawing.Image)(resources.GetObject("btnLeft.Image")));
			this.btnLeft.Location = new System.Drawing.Point(16, 2);
			this.btnLeft.Name = "btnLeft";
			this.btnLeft.Size = new System.Drawing.Size(16, 16);
			this.btnLeft.TabIndex = 1;
			this.btnLeft.TabStop = false;
			this.btnLeft.MouseUp += new System.Windows.Forms.MouseEventHandler(this.btnLeft_MouseUp);
			this.btnLeft.MouseDown += new System.Windows.Forms.MouseEventHandler(this.btnLeft_MouseDown);
			// 
			// btnRight
			// 
			this.btnRight.Image = ((System.Drawing.Image)(resources.GetObject("btnRight.Image")));
			this.btnRight.Location = new System.Drawing.Point(74, 2);
			this.btnRight.Name = "btnRight";
			this.btnRight.Size = new System.Drawing.Size(16, 16);
			this.btnRight.TabIndex = 3;
			this.btnRight.TabStop = false;
			this.btnRight.MouseUp += new System.Windows.Forms.MouseEventHandler(this.btnRight_MouseUp);
			this.btnRight.MouseDown += new System.Windows.Forms.MouseEventHandler(this.btnRight_MouseDown);
			// 
			// txtData
			// 
			this.txtData.Location = new System.Drawing.Point(32, 0);
			this.txtData.MaxLength = 5;
			this.txtData.Name = "txtData";
			this.txtData.Size = new System.Drawing.Size(42, 20);
			this.txtData.TabIndex = 2;
			this.txtData.Text = "";
			this.txtData.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtData_KeyPress);
			this.txtData.Leave += new System.EventHandler(this.txtData_Leave);
			// 
			// panel2
			// 
			this.panel2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.panel2.Controls.Add(this.lblCaption);
			this.panel2.Controls.Add(this.panel1);
			this.panel2.Location = new System.Drawing.Point(1, 1);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(206, 20);
			this.panel2.TabIndex = 5;
			// 
			// ItemSelectEx
			// 
			this.Controls.Add(this.panel2);
			this.Name = "ItemSelectEx";
			this.Size = new System.Drawing.Size(208, 22);
			this.Resize += new System.EventHandler(this.ItemSelectEx_Resize);
			this.MouseMove += new System.Windows.Forms.MouseEventHandler(this.ItemSelectEx_MouseMove);
			this.MouseLeave += new System.EventHandler(this.ItemSelectEx_MouseLeave);
			this.panel1.ResumeLayout(false);
			this.panel2.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		protected override void OnGotFocus(System.EventArgs e)
		{
			base.OnGotFocus (e);
			gotFocus = true;
			Invalidate();
		}

		protected override void OnLostFocus(EventArgs e)
		{
			base.OnLostFocus (e);
			gotFocus = false;
			Invalidate();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);
			if (showFocusRect && gotFocus)
			{
				Graphics g = e.Graphics;
				Pen p = new Pen(Color.Black, 1);
				p.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash;
				Rectangle r = ClientRectangle;
				// Shrinking by one keeps the right and bottom edges of the frame inside the client
				// area.
				r.Width -= 1;
				r.Height -= 1;
				g.DrawRectangle(p, r);
				p.Dispose();
			}
		}

		private void btnLeft_MouseDown(object sender, MouseEventArgs e)
		{
			// Shift with the left button jumps straight to the minimum; a plain left press steps
			// once now and then repeats.
			if (e.Button == MouseButtons.Left && ModifierKeys == Keys.Shift)
				m_Data.SetMin();
			else if (e.Button == MouseButtons.Left)
			{
				Down();
				// Any running repeat timer is stopped first so two timers never step at once.
				if (timer != null && timer.Enabled)
				{
					timer.Stop();
					timer.Enabled = false;
				}
				timerIterations = 0;
				if (timer != null)
					timer.Dispose();
				timer = new Timer();
				timer.Tick += new EventHandler(DecreaseItem);
				timer.Interval = 300;
				timer.Start();
				timer.Enabled = true;									
			}
		}
	
		protected void DecreaseItem(object sender, EventArgs args)
		{
			Down();
			// The first six ticks come 300 ms apart; from the sixth tick on, the interval is 75
			// ms. Holding the button therefore steps at 0, 300, 600 … 1800 ms and then speeds up.
			if (++timerIterations > 5)
				timer.Interval = 75;
		}

		private void IncreaseItem(object sender, EventArgs args)
		{
			Up();
			if (++timerIterations > 5)
				timer.Interval = 75;
		}

		private void btnLeft_MouseUp(object sender, MouseEventArgs e)
		{
			// Releasing the button ends the repeat. The timer object stays and is replaced on the
			// next press.
			if (timer != null && timer.Enabled)
			{
				timer.Enabled = false;
				timer.Stop();
			}
		}

		private void btnRight_MouseDown(object sender, MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left && ModifierKeys == Keys.Shift)
				m_Data.SetMax();
			else if (e.Button == MouseButtons.Left)
			{
				Up();
				if (timer != null && timer.Enabled)
				{
					timer.Stop();
					timer.Enabled = false;
				}
				timerIterations = 0;
				if (timer != null)
					timer.Dispose();
				timer = new Timer();
				timer.Tick += new EventHandler(IncreaseItem);
				timer.Interval = 300;
				timer.Start();
				timer.Enabled = true;		
			}								
		}

		private void btnRight_MouseUp(object sender, MouseEventArgs e)
		{
			if (timer != null && timer.Enabled)
			{
				 timer.Enabled = false;
				 timer.Stop();
			}
		}

		protected bool HasData()
		{
			return (m_Data != null);
		}

		protected void Down()
		{
			if (HasData())
				m_Data.Down();
		}

		protected void Up()
		{
			if (HasData())
				m_Data.Up();
		}

		public int LabelWidth
		{
			get
			{
				return lblCaption.Width;
			}
			set
			{
				lblCaption.Width = value;
			}
		}

		protected void SetTextValue(string text)
		{
			txtData.Text = text;
		}

		public virtual void SetData(IDataManipulator data)
		{
			m_Data = data;			
			lblCaption.Text = data.Name;
			SetTextValue(m_Data.Value.ToString());
			// Later value changes refresh the text and tooltips through m_Data_OnDataChanged.
			m_Data.OnDataChanged +=new EventHandler(m_Data_OnDataChanged);
		}

		private void txtData_Leave(object sender, EventArgs e)
		{
			if(!readOnly)
				SetDataValue(txtData.Text);
			else
				SetTextValue(m_Data.Value.ToString());
		}

		protected virtual void SetDataValue(object value)
		{
			// The source may reject the value. When its stored value then differs from the typed
			// text, the field is rewritten. For example, "007" is stored as 7 and shown as "7",
			// and an out-of-range entry reverts to the old value.
			m_Data.Value = value;			
			if (m_Data.Value.ToString() != value.ToString())
				SetTextValue(m_Data.Value.ToString());			
		}

		protected void RaiseInfo(string text)
		{
			// The data source, not this control, is passed as the sender.
			if (OnShowStats != null)
				OnShowStats(m_Data, new EventArgs());
		}

		private void txtData_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			// Only digits and backspace (character 8) get through. Together with MaxLength 5,
			// typed values range from 0 to 99999.
			if ("0123456789".IndexOf(e.KeyChar) < 0 && e.KeyChar != 8)
				e.Handled = true;
		}

		private void btnMin_Click(object sender, EventArgs e)
		{
			if (m_Data != null)
				m_Data.SetMin();
		}

		private void btnMax_Click(object sender, EventArgs e)
		{
			if (m_Data != null)
				m_Data.SetMax();
		}

		private void btnMin_VisibleChanged(object sender, EventArgs e)
		{
			// When shown, btnMin stays in place and the chain starts after it. When hidden, the
			// first control moves to 0. With btnLeft 16 wide, the field starts at 16 when btnMin
			// is hidden and at 33 when it is shown (btnMin is 17 wide).
			if (btnMin.Visible)
			{
				Control prev = btnMin;
				foreach(Control control in moveControls)
				{
					control.Left = prev.Left + prev.Width;
					prev = control;
				}
			}
			else
			{
				Control prev = null;
				foreach(Control control in moveControls)
				{
					if (prev == null)
						control.Left = 0;
					else
						control.Left = prev.Left + prev.Width;
					prev = control;
				}
			}
		}

		public int EditWidth
		{
			get
			{
				return txtData.Width;
			}
			set
			{
				// Only btnRight follows the new width; btnMax and the panel width are recomputed
				// only by ResizePanel.
				txtData.Width = value;
				btnRight.Left = txtData.Left + txtData.Width;
			}
		}

		public bool MinVisible
		{
			get
			{
				return btnMin.Visible;
			}
			set
			{
				btnMin.Visible = value;
				ResizePanel();
			}
		}

		public bool MaxVisible
		{
			get
			{
				return btnMax.Visible;
			}
			set
			{
				btnMax.Visible = value;
				ResizePanel();
			}
		}

		private void m_Data_OnDataChanged(object sender, EventArgs e)
		{
			SetTextValue(m_Data.Value.ToString());
			tip.SetToolTip(btnMin, "Min = " + m_Data.GetMin());
			tip.SetToolTip(btnMax, "Max = " + m_Data.GetMax());

			// Re-running OnGotFocus invalidates the control so the focus frame is redrawn after
			// the value update.
			if (gotFocus)
				OnGotFocus(e);
		}

		private void btnMax_MouseEnter(object sender, EventArgs e)
		{
			if (m_Data.GetMax() != string.Empty)
				tip.SetToolTip(btnMax, "Max = " + m_Data.GetMax());
			else
				tip.SetToolTip(btnMax, string.Empty);
		}

		private void btnMax_MouseLeave(object sender, EventArgs e)
		{
			tip.SetToolTip(btnMax, string.Empty);
			// Forwarding the leave to the control itself fires ItemSelectEx_MouseLeave, which
			// clears the control's own stats tooltip.
			this.OnMouseLeave(e);
		}

		private void btnMin_MouseEnter(object sender, EventArgs e)
		{
			if (m_Data.GetMin() != string.Empty)
				tip.SetToolTip(btnMin, "Min = " + m_Data.GetMin());
			else
				tip.SetToolTip(btnMin, string.Empty);
		}

		public string SkillName
		{
			get
			{
				return this.lblCaption.Text;
			}
		}

		private void btnMin_MouseMove(object sender, MouseEventArgs e)
		{
			if (m_Data.GetMin() != string.Empty)
				tip.SetToolTip(btnMin, "Min = " + m_Data.GetMin());
			else
				tip.SetToolTip(btnMin, string.Empty);
		}

		private void btnMax_MouseMove(object sender, MouseEventArgs e)
		{
			if (m_Data.GetMax() != string.Empty)
				tip.SetToolTip(btnMax, "Max = " + m_Data.GetMax());
			else
				tip.SetToolTip(btnMax, string.Empty);
		}

		public bool ShowFocus
		{
			get
			{
				return showFocusRect;
			}
			set
			{
				showFocusRect = value;
			}
		}

		private void ResizePanel()
		{
			// The panel width is the sum of the visible parts. With both end buttons shown this is
			// 17 + 17 + 16 + 16 + 42 = 108 pixels.
			int width = 0;
			if (btnMin.Visible)
				width += btnMin.Width;
			if (btnMax.Visible)
				width += btnMax.Width;
			width += btnLeft.Width;
			width += btnRight.Width;
			width += txtData.Width;
			panel1.Width = width;
			if (btnMin.Visible)
			{
				btnMin.Left = 0;
				btnLeft.Left = btnMin.Left + btnMin.Width;
			}
			else
			{
				btnLeft.Left = 0;
			}
			txtData.Left = btnLeft.Left + btnLeft.Width;
			btnRight.Left = txtData.Left + txtData.Width;
			if (btnMax.Visible)
				btnMax.Left = btnRight.Left + btnRight.Width;

			// Below 22 pixels of client height the row moves to the top. Otherwise it keeps a
			// 1-pixel margin, which leaves room for the focus frame.
			if (ClientSize.Height < 22)
			{
				panel2.Top = 0;
				panel2.Height = 20;
			}
			else
			{
				panel2.Top = 1;
				panel2.Height = 20;
			}
		}

		private void ItemSelectEx_Resize(object sender, EventArgs e)
		{
			ResizePanel();
		}

		private void lblCaption_MouseMove(object sender, MouseEventArgs e)
		{
			// The stats text is fetched again on every mouse move, so the tooltip follows the
			// current data.
			tip.SetToolTip((Control)sender, m_Data.AllStats);
		}

		private void lblCaption_MouseLeave(object sender, EventArgs e)
		{
			tip.SetToolTip((Control)sender, string.Empty);
		}

		private void ItemSelectEx_MouseMove(object sender, MouseEventArgs e)
		{
			tip.SetToolTip((Control)sender, m_Data.AllStats);
		}

		private void ItemSelectEx_MouseLeave(object sender, EventArgs e)
		{
			tip.SetToolTip((Control)sender, string.Empty);
		}

	}
}
