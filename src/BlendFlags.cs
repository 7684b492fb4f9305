/*
 * Byte-sized flag values for a blend function; zero is the only defined value.
 */
namespace Buttons
{
	public enum BlendFlags:byte
	{
		Zero=0
	}
}
