namespace Buttons
{
	/// <summary>
	/// Byte sized so it fits the AlphaFormat field of BlendFunction.
	/// </summary>
	public enum AlphaFormat:byte
	{
		AC_SRC_ALPHA=1			// Use source alpha
	}
}
