/*
 * Empty class with only a parameterless constructor and no other members.
 */
namespace Buttons
{
	public class PAlphaAPIs
	{
		public PAlphaAPIs()
		{
		}
	}
}
