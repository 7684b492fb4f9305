/*
 * Bomb weapon bound to one target button, starting with a count of zero.
 */
namespace Buttons
{
	public class ButtonsWeaponBomb:ButtonsWeapon
	{
		public ButtonItem	button;

		public ButtonsWeaponBomb(ButtonItem	_button):base()
		{
			this.weaponType=WeaponType.Bomb;
			this.button=_button;
		}
	}
}
