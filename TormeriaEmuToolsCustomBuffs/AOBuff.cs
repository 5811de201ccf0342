/*
 * Adapts one buff, given as a fixed effect set with requirements, to a checkbox control: while
 * checked it reports its effects, and while unchecked it reports an empty set. Checking or
 * unchecking raises OnDataChanged with this buff as sender. Focusing the checkbox sends the
 * parsed, trimmed description through Info and then forwards GotFocus, and losing focus sends an
 * empty string to clear it. Hovering the label shows the same description as a tooltip, which is
 * removed when the mouse leaves.
 */
using System;
using System.Windows.Forms;
using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Addin;

namespace Tormeria.EmuTools.CustomBuffs
{
    class AOBuff : ICustomBuff
    {
        IEffects effects;
        string name;
        int aoid;
        public event InfoEventHandler Info;
        public event EventHandler OnDataChanged;
        public event EventHandler GotFocus;

        /// <summary>
        /// Created with the field, so GetControl returns the same checkbox for the buff's whole
        /// life, and Selected reads and writes its Checked state directly.
        /// </summary>
        CustomCheckbox control = new CustomCheckbox();

        public bool Selected
        {
            get
            {
                return control.Checked;
            }
            set
            {
                control.Checked = value;
            }
        }
        IRequirements Requirements;
        public int _NCU = 0;
        public int Target;

        public AOBuff(IEffects effects, IRequirements requirements, string name, int aoid, int target)
        {
            this.effects = effects;
            this.name = name;
            this.aoid = aoid;
            Requirements = requirements;
            Target = target;
            control.Text = name;
            // Buffs start checked; the check-changed handler is attached only after this and
            // OnDataChanged has no subscribers yet, so construction raises no OnDataChanged.
            control.Checked = true;
            control.OnCheckChanged += new System.EventHandler(control_OnCheckChanged);
            control.GotFocus += new System.EventHandler(control_GotFocus);
            control.LostFocus += new System.EventHandler(control_LostFocus);
            control.lblText.MouseMove += new MouseEventHandler(control_MouseMove);
            control.lblText.MouseLeave += new EventHandler(control_MouseLeave);
        }
        /// <summary>
        /// Runs the other constructor first and then sets NCU; without this overload NCU stays 0.
        /// </summary>
        public AOBuff(IEffects effects, IRequirements requirements, string name, int aoid, int target, int ncu) : this(effects, requirements, name, aoid, target)
        {
            _NCU = ncu;
        }

        public override string ToString()
        {
            return Name;
        }
        public int NCU
        {
            get
            {
                return _NCU;
            }
        }
        public int AOID
        {
            get
            {
                return aoid;
            }
        }
        public Control GetControl()
        {
            return control;
        }
        public IEffects Effects
        {
            get
            {
                // An unchecked buff returns a new empty Effects, not null.
                if (control.Checked)
                    return effects;
                else
                    return new Effects();
            }
        }
        public string Name
        {
            get
            {
                return name;
            }
        }
        protected void OnInfo(string text)
        {
            if (this.Info != null)
                this.Info(text);
        }
        void control_OnCheckChanged(object sender, EventArgs e)
        {
            if (this.OnDataChanged != null)
                this.OnDataChanged(this, new EventArgs());
        }
        void control_GotFocus(object sender, EventArgs e)
        {
            // The text is built from the stored effects, not the Effects property, so it still
            // describes the buff while it is unchecked.
            OnInfo(DataItemParser.ParseDataItem(this.Name, this.effects, Requirements).Trim());
            if (this.GotFocus != null)
                this.GotFocus(this, e);
        }
        void control_LostFocus(object sender, EventArgs e)
        {
            OnInfo(String.Empty);
        }

        void control_MouseMove(object sender, MouseEventArgs e)
        {
            control.tip.SetToolTip(control.lblText, DataItemParser.ParseDataItem(this.Name, this.effects, Requirements).Trim());
        }

        void control_MouseLeave(object sender, EventArgs e)
        {
            control.tip.SetToolTip(control.lblText, String.Empty);
        }
    }
}
