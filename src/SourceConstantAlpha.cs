/*
 * Byte alpha levels for blending: 0 is transparent and 255 is opaque.
 */
namespace Buttons
{
	public enum SourceConstantAlpha:byte
	{
		Transparent=0x0000,
		Opaque=0xff
	}
}
