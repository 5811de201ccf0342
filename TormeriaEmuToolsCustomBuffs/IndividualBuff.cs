/*
 * Turns one attribute into an adjustable value buff. A QLManipulator limited to -2000..2000, shown
 * through an ItemSelectEx, holds the number, and Effects reports it as a single effect on that
 * attribute. When the manipulator changes, the value is copied into the field and OnDataChanged
 * fires. The description is resent through Info only while the control has focus, which the focus
 * flag tracks from the control's focus events.
 */
using System;
using Tormeria.EmuTools.Interface.Addin;
using Tormeria.EmuTools.Interface.Data;

namespace Tormeria.EmuTools.CustomBuffs
{
    class IndividualBuff : ICustomBuff
    {
        public event InfoEventHandler Info;
        public event EventHandler OnDataChanged;
        public event EventHandler GotFocus;
        int skillID;
        ItemSelectEx Control;
        int value;
        string name;
        QLManipulator manip;
        public IEffects Effects
        {
            get
            {
                // Built fresh on each read: with skill 17 and Value 150 the result holds exactly
                // one Effect(17, 150), and a Value of 0 still yields one effect.
                Effects e = new Effects();
                e.Add(new Effect(skillID, Value));
                return e;
            }
        }
        public string Name
        {
            get
            {
                return name;
            }
        }
        bool focus = false;

        public IndividualBuff(int skillid)
        {
            skillID = skillid;
            manip = new QLManipulator();
            manip.min = -2000;
            manip.max = 2000;
            manip.Value = 0;
            manip.OnAllStats += new GetStringValue(manip_OnAllStats);
            name = CustomBuffPage.Lookup.AttributeName(skillid);
            manip.Name = name;
            Control = new ItemSelectEx();
            Control.SetData(manip);
            Control.ShowFocus = true;
            Control.GotFocus += new System.EventHandler(Control_GotFocus);
            Control.LostFocus += new System.EventHandler(Control_LostFocus);
            manip.OnDataChanged += new EventHandler(manip_OnDataChanged);
        }

        public System.Windows.Forms.Control GetControl()
        {
            return Control;
        }

        void manip_OnDataChanged(object sender, EventArgs e)
        {
            // The value passes through ToString and int.Parse, so it must read as a whole number.
            this.value = int.Parse(((QLManipulator)sender).Value.ToString());
            if (this.OnDataChanged != null)
                this.OnDataChanged(this, null);
            if (focus)
                OnInfo(DataItemParser.ParseDataItem(this.Effects));
        }

        public int Value
        {
            get
            {
                return value;
            }
            set
            {
                this.value = value;
                // Both the field and the manipulator are set so the control shows the new value.
                manip.Value = value;
            }
        }
        public int SkillID
        {
            get
            {
                return skillID;
            }
        }
        protected void OnInfo(string text)
        {
            if (this.Info != null)
                this.Info(text.Trim());
        }

        void Control_GotFocus(object sender, EventArgs e)
        {
            focus = true;
            OnInfo(DataItemParser.ParseDataItem(this.Effects));
        }

        void Control_LostFocus(object sender, EventArgs e)
        {
            focus = false;
            OnInfo(string.Empty);
        }

        void manip_OnAllStats(ref string Value)
        {
            Value = DataItemParser.ParseDataItem(this.Effects).Trim();
        }
    }
}
