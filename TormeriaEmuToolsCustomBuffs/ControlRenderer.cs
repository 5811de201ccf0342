namespace Tormeria.EmuTools.CustomBuffs
{
    #region using Directives
    using System;
    using System.Collections;
    using System.Windows.Forms;
    using System.Drawing;
    using Tormeria.EmuTools;
    using Tormeria.EmuTools.Interface.Addin;
    #endregion

    internal class ControlRenderer
    {
        SortedList Controls;
        Panel Container;
        bool SeparateSkills = false;
        //events to other objects
        public event InfoEventHandler Info;
        public event EventHandler OnSelectedItem;
        public event EventHandler OnDataChanged;
        #region Constructors
        public ControlRenderer(SortedList AOSkills, SortedList CustomSkills, SortedList IndividualSkills, Panel container)
        {
            Controls = new SortedList();
            Controls.Add("a", AOSkills);
            Controls.Add("b", CustomSkills);
            Controls.Add("c", IndividualSkills);
            SeparateSkills = true;
            Container = container;
        }

        public ControlRenderer(SortedList controls, Panel container)
        {
            Controls = controls;
            Container = container;
        }
        #endregion
        public void Render()
        {
            if (SeparateSkills) RenderSeparate();
            else RenderAll();
        }
        /// <summary>
        /// Creates and renders controls in nodegroup-style formatting depending on the height of the skillSelectArea
        /// Only lays out controls horizontally
        /// Little more complicated than using flowcontrols (but far more awesome because it can handle mass amounts of controls)
        /// </summary>
        private void RenderSeparate()
        {
            Container.Controls.Clear();

            //standard settings
            int Width = 250;
            int LabelWidth = 134;//only in ItemSelectEx
            int Height = 24;
            int Space = 4;
            int ColWidth = Width;

            //rendering parameters
            int top = 1;
            int left = 1;

            Label l;
            Control c;

            //go trough all controls
            foreach (DictionaryEntry de in this.Controls)
            {
                SortedList buffs = (SortedList)de.Value; //get the sublist of controls

                if (buffs.Count > 0) //if this list actually contains any controls
                {
                    //we add a separator title to the list
                    l = new Label();
                    l.TextAlign = ContentAlignment.MiddleLeft;

                    switch (de.Key.ToString())
                    {
                        case "a": l.Text = "AO Buffs"; break;
                        case "b": l.Text = "Custom Buffs"; break;
                        case "c": l.Text = "Individual Buffs"; break;
                    }
                    l.Width = Width;
                    l.Height = Height;

                    if (top + l.Height > Container.ClientSize.Height) //if we are going to extend outside the container height bounds
                    {
                        left += Space + ColWidth; //go to the next column
                        top = 1; //start from the top again
                    }

                    //render the seperator
                    l.Top = top;
                    l.Left = left;
                    l.Visible = true;
                    Container.Controls.Add(l);
                    l.Font = new Font(l.Font.FontFamily, l.Font.Size, FontStyle.Bold);
                    top += l.Height;
                }

                //render the individual skills
                foreach (ICustomBuff buff in buffs.Values)
                {
                    buff.Info -= new InfoEventHandler(buff_Info);
                    buff.OnDataChanged -= new EventHandler(buff_OnDataChanged);
                    buff.GotFocus -= new EventHandler(control_GotFocus);

                    buff.Info += new InfoEventHandler(buff_Info);
                    buff.OnDataChanged += new EventHandler(buff_OnDataChanged);
                    buff.GotFocus += new EventHandler(control_GotFocus);

                    c = buff.GetControl();
                    c.Width = Width;
                    if (c is ItemSelectEx) ((ItemSelectEx)c).LabelWidth = LabelWidth;
                    c.Height = Height;

                    if (top + c.Height > Container.ClientSize.Height) //if we are going to extend outside the container height bounds
                    {
                        left += Space + ColWidth; //go to the next column
                        top = 1; //start from the top again
                    }

                    c.Top = top; //positions
                    c.Left = left;
                    c.Visible = true; //and make it visible
                    Container.Controls.Add(c);
                    top += c.Height;
                }
            }
            DataChanged();
        }
        private void RenderAll()
        {
            Container.Controls.Clear();

            //standard settings
            int Width = 250;
            int LabelWidth = 134; //only in ItemSelectEx
            int Height = 24;
            int Space = 4;
            int ColWidth = Width;

            //rendering parameters
            int top = 1;
            int left = 1;

            Control c;
            foreach (ICustomBuff item in Controls.Values)
            {
                item.Info -= new InfoEventHandler(buff_Info);
                item.OnDataChanged -= new EventHandler(buff_OnDataChanged);
                item.GotFocus -= new EventHandler(control_GotFocus);

                item.Info += new InfoEventHandler(buff_Info);
                item.OnDataChanged += new EventHandler(buff_OnDataChanged);
                item.GotFocus += new EventHandler(control_GotFocus);

                c = item.GetControl();
                c.Width = Width;
                if (c is ItemSelectEx) ((ItemSelectEx)c).LabelWidth = LabelWidth;
                c.Height = Height;

                if (top + c.Height > Container.ClientSize.Height) //if we are going to extend outside the container height bounds
                {
                    left += Space + ColWidth; //go to the next column
                    top = 1; //start from the top again
                }
                c.Top = top; //positions
                c.Left = left;
                c.Visible = true; //and make it visible
                Container.Controls.Add(c);
                top += c.Height;
            }
            DataChanged();
        }
        #region event forwarding
        private void OnInfo(string text)
        {
            //forward the info event to main form
            if (Info != null) Info(text);
        }
        private void DataChanged()
        {
            if (OnDataChanged != null) OnDataChanged(this, new EventArgs());
        }
        private void buff_Info(string text)
        {
            OnInfo(text);
        }
        private void buff_OnDataChanged(object sender, EventArgs e)
        {
            DataChanged();
        }
        private void control_GotFocus(object sender, EventArgs e)
        {
            if (OnSelectedItem != null) OnSelectedItem(sender, e);
        }
        #endregion
    }
}
