/*
 * Contract for driving a game: starting and ending it, and preparing, starting, stopping, resuming
 * and ending levels. It also has events for game start and end and for level start, stop and
 * resume.
 */
namespace Buttons
{
	public interface IGameController
	{
		event GameStartedDelegate GameStarted;
		event GameEndedDelegate GameEnded;
		event LevelStartedDelegate LevelStarted;
		event LevelStoppedDelegate LevelStopped;
		event LevelResumedDelegate LevelResumed;

		void StartNewGame(ButtonsGameOptions gameOptions);
		void EndGame();
		bool InitNewLevel();
		void StartNewLevel();
		void StopLevel();
		void ResumeLevel();
		void EndLevel(bool submited);
	}
}
