namespace Tormeria.EmuTools.Equipment
{
	/// <summary>
	/// The detailed search for weapons: it offers the weapon slots only.
	/// </summary>
	public class WeaponSearchForm : DetailedSearchForm
	{
		public WeaponSearchForm()
		{
			this.Text = "Weapon Search";
		}

		public override string[] Slots
		{
			set { base.Slots = new string[] { "RightWeapon", "LeftWeapon" }; }
		}
	}
}
