/*
 * A user control laying out a two-tab view: a left-aligned "Setup" tab holds a scrolling panel
 * with a buff viewer area and three buttons, and a "Summary" tab is filled by an EffectsSummary
 * control. The viewer panel, buttons and summary are public fields, so outside code must attach
 * click handlers and fill panBuffViewer, because no events are wired here.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
namespace Tormeria.EmuTools.CustomBuffs
{
    public class CustomBuffView
        : System.Windows.Forms.UserControl
    {
        #region Visual Properties

        public System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabPage1;
        private System.Windows.Forms.TabPage tabPage2;
        private System.Windows.Forms.Panel panel1;
        /// <summary>
        /// Anchored top, left and right, so it widens with the panel while its height stays at 352,
        /// leaving the button row below it.
        /// </summary>
        public System.Windows.Forms.Panel panBuffViewer;
        public System.Windows.Forms.Button btnAdHoc;
        public System.Windows.Forms.Button btnNamed;
        public System.Windows.Forms.Button btnAOBuffs;
        public Tormeria.EmuTools.Skills.Tools.EffectsSummary effectsSummary2;
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        #endregion

        #region Constructors and Destructors
        public CustomBuffView()
            : base()
        {
            // Every field stays null until this runs, so nothing may touch them earlier.
            InitializeComponent();
        }
        #endregion

        #region Component Designer generated code
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    // Disposing the container also disposes the components registered in it.
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.tabPage1 = new System.Windows.Forms.TabPage();
			this.panel1 = new System.Windows.Forms.Panel();
			this.btnAOBuffs = new System.Windows.Forms.Button();
			this.panBuffViewer = new System.Windows.Forms.Panel();
			this.btnAdHoc = new System.Windows.Forms.Button();
			this.btnNamed = new System.Windows.Forms.Button();
			this.tabPage2 = new System.Windows.Forms.TabPage();
			this.effectsSummary2 = new Tormeria.EmuTools.Skills.Tools.EffectsSummary();
			this.tabControl1.SuspendLayout();
			this.tabPage1.SuspendLayout();
			this.panel1.SuspendLayout();
			this.tabPage2.SuspendLayout();
			this.SuspendLayout();
			// 
			// tabControl1
			// 
			this.tabControl1.Alignment = System.Windows.Forms.TabAlignment.Left;
			this.tabControl1.Controls.Add(this.tabPage1);
			this.tabControl1.Controls.Add(this.tabPage2);
			this.tabControl1.Location = new System.Drawing.Point(0, 0);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new System.Drawing.Size(760, 416);
			this.tabControl1.TabIndex = 0;
			// 
			// tabPage1
			// 
			this.tabPage1.Controls.Add(this.panel1);
			this.tabPage1.Location = new System.Drawing.Point(4, 4);
			this.tabPage1.Name = "tabPage1";
			this.tabPage1.Size = new System.Drawing.Size(752, 390);
			this.tabPage1.TabIndex = 0;
			this.tabPage1.Text = "Setup";
			// 
			// panel1
			// 
			this.panel1.AutoScroll = true;
			this.panel1.Controls.Add(this.btnAOBuffs);
			this.panel1.Controls.Add(this.panBuffViewer);
			this.panel1.Controls.Add(this.btnAdHoc);
			this.panel1.Controls.Add(this.btnNamed);
			this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel1.Location = new System.Drawing.Point(0, 0);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(752, 390);
			this.panel1.TabIndex = 0;
			// 
			// btnAOBuffs
			// 
			this.btnAOBuffs.Location = new System.Drawing.Point(8, 360);
			this.btnAOBuffs.Name = "btnAOBuffs";
			this.btnAOBuffs.Size = new System.Drawing.Size(112, 23);
			this.btnAOBuffs.TabIndex = 3;
			this.btnAOBuffs.Text = "Set Nano Buffs";
			// 
			// panBuffViewer
			// 
			this.panBuffViewer.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.panBuffViewer.Location = new System.Drawing.Point(0, 0);
			this.panBuffViewer.Name = "panBuffViewer";
			this.panBuffViewer.Size = new System.Drawing.Size(752, 352);
			this.panBuffViewer.TabIndex = 2;
			// 
			// btnAdHoc
			// 
			this.btnAdHoc.Location = new System.Drawing.Point(248, 360);
			this.btnAdHoc.Name = "btnAdHoc";
			this.btnAdHoc.Size = new System.Drawing.Size(112, 23);
			this.btnAdHoc.TabIndex = 1;
			this.btnAdHoc.Text = "Set individual buffs";
			// 
			// btnNamed
			// 
			this.btnNamed.Location = new System.Drawing.Point(128, 360);
			this.btnNamed.Name = "btnNamed";
			this.btnNamed.Size = new System.Drawing.Size(112, 23);
			this.btnNamed.TabIndex = 0;
			this.btnNamed.Text = "Set Custom Buffs";
			// 
			// tabPage2
			// 
			this.tabPage2.Controls.Add(this.effectsSummary2);
			this.tabPage2.Location = new System.Drawing.Point(4, 4);
			this.tabPage2.Name = "tabPage2";
			this.tabPage2.Size = new System.Drawing.Size(752, 390);
			this.tabPage2.TabIndex = 1;
			this.tabPage2.Text = "Summary";
			// 
			// effectsSummary2
			// 
			this.effectsSummary2.AutoScroll = true;
			this.effectsSummary2.Dock = System.Windows.Forms.DockStyle.Fill;
			this.effectsSummary2.Location = new System.Drawing.Point(0, 0);
			this.effectsSummary2.Name = "effectsSummary2";
			this.effectsSummary2.Size = new System.Drawing.Size(752, 390);
			this.effectsSummary2.TabIndex = 0;
			// 
			// CustomBuffView
			// 
			this.Controls.Add(this.tabControl1);
			this.Name = "CustomBuffView";
			this.Size = new System.Drawing.Size(760, 424);
			this.tabControl1.ResumeLayout(false);
			this.tabPage1.ResumeLayout(false);
			this.panel1.ResumeLayout(false);
			this.tabPage2.ResumeLayout(false);
			this.ResumeLayout(false);

		}
        #endregion
    }
}
