/*
 * Wraps a named effect set in a checkbox that carries no requirements: checked, Effects returns
 * the stored set; unchecked, a new empty one. Changing the check raises OnDataChanged with this
 * buff as sender. Focus sends the parsed description, built with an empty Requirements, through
 * Info, and losing focus sends an empty string. The label's tooltip shows the same text while the
 * mouse moves over it.
 */
using System;
using System.Windows.Forms;
using Tormeria.EmuTools.Interface.Data;
using Tormeria.EmuTools.Interface.Addin;

namespace Tormeria.EmuTools.CustomBuffs
{
    class CustomBuff : ICustomBuff
    {
        IEffects effects;
        string name;
        public event InfoEventHandler Info;
        public event EventHandler OnDataChanged;
        public event EventHandler GotFocus;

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
        public CustomBuff(IEffects effects, string name)
        {
            this.effects = effects;
            this.name = name;
            control.Text = name;
            // Buffs start checked, before the check-changed handler is attached, so construction
            // raises no OnDataChanged.
            control.Checked = true;
            control.OnCheckChanged += new System.EventHandler(control_CheckedChanged);
            control.GotFocus += new System.EventHandler(control_GotFocus);
            control.LostFocus += new System.EventHandler(control_LostFocus);

            control.lblText.MouseLeave += new EventHandler(lblText_MouseLeave);
            control.lblText.MouseMove += new MouseEventHandler(lblText_MouseMove);
        }
        public Control GetControl()
        {
            return control;
        }
        public IEffects Effects
        {
            // Each read of an unchecked buff allocates a fresh empty set, so changes made to it
            // are not kept.
            get
            {
                if (control.Checked)
                    return effects;
                else
                    return new Effects();
            }
        }
        protected void OnInfo(string text)
        {
            // Trimming here covers every caller, including the empty string sent on focus loss.
            if (this.Info != null)
                this.Info(text.Trim());
        }
        void control_CheckedChanged(object sender, EventArgs e)
        {
            if (this.OnDataChanged != null)
                this.OnDataChanged(this, new EventArgs());
        }

        public string Name
        {
            get
            {
                return name;
            }
        }
        void control_GotFocus(object sender, EventArgs e)
        {
            OnInfo(DataItemParser.ParseDataItem(this.Name, this.effects, new Requirements()));
        }
        void control_LostFocus(object sender, EventArgs e)
        {
            OnInfo(String.Empty);
        }

        void lblText_MouseLeave(object sender, EventArgs e)
        {
            control.tip.SetToolTip(control.lblText, String.Empty);
        }

        void lblText_MouseMove(object sender, MouseEventArgs e)
        {
            // A new empty Requirements is built on each mouse move, so the tooltip lists no
            // requirements.
            control.tip.SetToolTip(control.lblText, DataItemParser.ParseDataItem(this.Name, this.effects, new Requirements()).Trim());
        }
    }
}
