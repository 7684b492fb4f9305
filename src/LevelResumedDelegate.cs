/*
 * Handler signature for the level-resumed event, which receives game-state arguments.
 */
namespace Buttons
{
	public delegate void LevelResumedDelegate(object sender,ButtonsGameStateEventArgs e) ;
}
