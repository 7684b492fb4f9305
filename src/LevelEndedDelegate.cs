/*
 * Handler signature for the level-ended event, which receives level-end arguments.
 */
namespace Buttons
{
	public delegate void LevelEndedDelegate(object sender,LevelEndedEventArgs e) ;
}
