/*
 * Handler signature raised when the matrix runs out of combinations.
 */
namespace Buttons
{
	public delegate void MatrixOutOfCombinationsDelegate(object sender, MatrixOutOfCombinationsEventArgs e) ;
}
