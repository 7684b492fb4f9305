/*
 * Handler signature for the level-time-elapsed event, which receives level-time arguments.
 */
namespace Buttons
{
	public delegate void LevelTimeElapsedDelegate(object sender,LevelTimeEventArgs e) ;
}
