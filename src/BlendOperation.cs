namespace Buttons
{
	/// <summary>
	/// Source over is the only blend operation defined here.
	/// </summary>
	public enum BlendOperation:byte
	{
		AC_SRC_OVER=0			//Combine the source bitmap into the destination surface 
	}
}
