/*
 * Handler signature for the level-stopped event, which receives game-state arguments.
 */
namespace Buttons
{
	public delegate void LevelStoppedDelegate(object sender,ButtonsGameStateEventArgs e) ;
}
