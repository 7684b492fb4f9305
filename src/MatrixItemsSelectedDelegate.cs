/*
 * Handler signature raised when matrix items are selected, with selection arguments.
 */
namespace Buttons
{
	public delegate void MatrixItemsSelectedDelegate(object sender, MatrixItemsSelectedEventArgs e) ;
}
