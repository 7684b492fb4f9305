/*
 * Swap weapon that records the two buttons to be exchanged; the base parameterless constructor
 * sets its count to zero.
 */
namespace Buttons
{
	public class ButtonsWeaponSwap:ButtonsWeapon
	{
		public ButtonItem first;
		public ButtonItem second;

		private ButtonsWeaponSwap(ButtonItem _first,ButtonItem _second)
		{
			this.weaponType=WeaponType.Swap;
			this.first=_first;
			this.second=_second;
		}
	}
}
