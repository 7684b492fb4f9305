/*
 * Handler signature raised when two matrix buttons are switched.
 */
namespace Buttons
{
	public delegate void MatrixSwitchButtonsDelegate(object sender, MatrixSwitchButtonsEventArgs e) ;
}
