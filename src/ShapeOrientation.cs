/*
 * Orientation values are separate powers of two, so they can be combined bitwise.
 */
namespace Buttons
{
	public enum ShapeOrientation
	{
		None=0,
		Horizontal=1,
		Vertical=2,
		Center=4,
		TopLeft=8,
		TopRight=16,
		BottomLeft=32,
		BottomRight=64
	}
}
