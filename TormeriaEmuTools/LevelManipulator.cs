/*
 * Holds a character level bounded by Min and Max, 1 to 220 by default, behind the IDataManipulator
 * interface. Up, Down, SetMin, SetMax and direct assignment all go through the Value setter. That
 * setter parses the input, drops out-of-range or unchanged values, and raises OnDataChanged only
 * when the level really moves.
 */
using System;

namespace Tormeria.EmuTools
{
    class LevelManipulator :IDataManipulator
    {
        private int level = 1;
        private string name = string.Empty;
        /// <summary>
        /// Public and writable; changing these bounds does not re-check the current level.
        /// </summary>
        public int Min = 1;
        public int Max = 220;

        public string AllStats
        {
            get { return "Level: " + level; }
        }

        #region IDataManipulator Members

        public string GetMax()
        {
            return Max.ToString();
        }

        public string GetMin()
        {
            return Min.ToString();
        }

        #endregion

        #region IDataManipulator Members

        public void Down()
        {
            // At the minimum, the setter rejects the value below it, so Down silently does
            // nothing; Up behaves the same at Max.
            Value = (int)Value - 1;
        }

        #endregion

        #region IDataManipulator Members

        public object Value
        {
            get
            {                
                return this.level;
            }
            set
            {
                try
                {
                    // Any object works if its ToString parses as an int; text such as "abc", a
                    // number outside int range, or null all throw and are shown in a message box
                    // instead of propagating.
                    int newLevel = int.Parse(value.ToString());
                    if (newLevel >= Min &&
                        newLevel <= Max &&
                        level != newLevel)
                    {
                        level = newLevel;
                        OnChange();
                    }
                }
                catch (Exception e)
                {
                    System.Windows.Forms.MessageBox.Show(e.Message);
                }
            }
        }

        private void OnChange()
        {
            if (OnDataChanged != null)
                OnDataChanged(this, new EventArgs());
        }

        #endregion

        #region IDataManipulator Members

        public event System.EventHandler OnDataChanged;

        #endregion

        #region IDataManipulator Members

        public void SetMax()
        {
            Value = this.Max;
        }

        #endregion

        #region IDataManipulator Members

        public void SetMin()
        {
            Value = this.Min;
        }

        #endregion

        #region IDataManipulator Members

        public void Up()
        {
            Value = (int)Value + 1;
        }

        #endregion

        #region IDataManipulator Members

        public string Name
        {
            get
            {
                return this.name ;
            }
            set
            {
                name = value;
            }
        }

        #endregion

        #region IDataManipulator Members

        public override string ToString()
        {
            return AllStats;
        }

        #endregion

        #region IDataManipulator Members

        public void Refresh()
        {
        }

        #endregion
    }
}
