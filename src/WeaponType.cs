/*
 * Kinds of weapon, where None, with value zero, means no weapon.
 */
namespace Buttons
{
	public enum WeaponType
	{
		None=0,
		Swap=1,
		Bomb=2,
		SwapAll=3
	}
}
