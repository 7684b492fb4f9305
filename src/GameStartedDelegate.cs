/*
 * Handler signature for the game-started event, which receives game-state arguments.
 */
namespace Buttons
{
	public delegate void GameStartedDelegate(object sender,ButtonsGameStateEventArgs e);
}
