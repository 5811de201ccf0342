/*
 * Holds an item's name and quality-level range, set once here and exposed through read-only
 * IIndexItem getters.
 */
using Tormeria.EmuTools.Interface.Index;

namespace Tormeria.EmuTools.Data.Generic
{
    class IndexItem : IIndexItem
    {
        private int minQL;
        private int maxQL;
        private string name;

        /// <summary>
        /// Arguments are stored unchecked, so minql may exceed maxql and name may be null.
        /// </summary>
        public IndexItem(int minql, int maxql, string name)
        {
            this.minQL = minql;
            this.maxQL = maxql;
            this.name = name;      
        }

        public int MinQL
        {
            get { return minQL; }
        }

        public string Name
        {
            get { return name; }
        }

        public int MaxQL
        {
            get { return maxQL; }
        }
    }
}
