/*
 * Handler signature raised when a shape is hit in the matrix.
 */
namespace Buttons
{
	public delegate void MatrixShapeHitDelegate(object sender, MatrixShapeHitEventArgs e) ;
}
