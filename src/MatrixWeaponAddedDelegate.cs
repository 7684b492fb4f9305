/*
 * Handler signature raised when a weapon is added, with weapon arguments.
 */
namespace Buttons
{
	public delegate void MatrixWeaponAddedDelegate(object sender, MatrixWeaponEventArgs e) ;
}
