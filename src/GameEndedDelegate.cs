/*
 * Handler signature for the game-ended event, which receives game-state arguments.
 */
namespace Buttons
{
	public delegate void GameEndedDelegate(object sender, ButtonsGameStateEventArgs e) ;
}
