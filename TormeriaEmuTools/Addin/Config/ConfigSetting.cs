/*
 * Holds one named configuration entry whose value can be replaced but whose name is fixed once it
 * is constructed; ConfigSettings keys its table by that name.
 */
namespace Tormeria.EmuTools.Addin.Config
{
    class ConfigSetting : Interface.Addin.IConfigSetting
    {
        private string value;
        private string name;

        public ConfigSetting(string name, string value)
        {
            this.value = value;
            this.name = name;
        }

        #region IConfigSetting Members

        public string Value
        {
            get
            {
                return this.value;
            }
            set
            {
                this.value = value;
            }
        }

        /// <summary>
        /// Read-only, so the name cannot drift from the key it is stored under.
        /// </summary>
        public string Name
        {
            get
            {
                return this.name;
            }
        }

        #endregion
    }
}
