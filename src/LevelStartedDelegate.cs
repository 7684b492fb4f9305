/*
 * Handler signature for the level-started event, which receives game-state arguments.
 */
namespace Buttons
{
	public delegate void LevelStartedDelegate(object sender,ButtonsGameStateEventArgs e) ;
}
