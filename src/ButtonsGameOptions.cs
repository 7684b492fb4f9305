/*
 * An empty options type; StartNewGame takes one but reads nothing from it.
 */
namespace Buttons
{
	public class ButtonsGameOptions
	{
		public ButtonsGameOptions()
		{
		}
	}
}
