/*
 * Holds a weapon kind with a usable count and an activation flag. The ++ operator increases count
 * on the object itself and returns that same object, not a new one.
 */
namespace Buttons
{
	public class ButtonsWeapon
	{
		public WeaponType weaponType;
		public int count;	//кол-во доступное для использования
		public bool activated;

		public ButtonsWeapon(WeaponType _type,int _count)
		{
			this.weaponType=_type;
			this.count=_count;
			this.activated=false;
		}

		public ButtonsWeapon(WeaponType _type):this(_type,0)
		{
		}

		public ButtonsWeapon():this(WeaponType.None,0)
		{
		}

		public static ButtonsWeapon operator ++(ButtonsWeapon temp)
		{
			temp.count++;
			return temp;
		}

	}
}
