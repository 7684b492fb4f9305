/*
 * Handler signature raised when a weapon is deleted, with weapon arguments.
 */
namespace Buttons
{
	public delegate void MatrixWeaponDeletedDelegate(object sender, MatrixWeaponEventArgs e) ;
}
