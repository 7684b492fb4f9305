/*
 * Stages of a game and its levels, from start through time-out and finish.
 */
namespace Buttons
{
	public enum GameState
	{
		GameStarted,
		GemeOver,
		LevelStarted,
		LevelTimeElapsed,
		LevelFinished
	}
}
