/*
 * Drives the game's life cycle. It owns one level, one matrix and the Buttons object built on
 * both, and turns calls to start or end a game, or to start, stop or resume a level, into calls on
 * the level and events to subscribers. InitNewLevel advances the level and rebuilds the matrix;
 * StartNewLevel then announces the level.
 */
using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;
using Buttons.Dialogs;

namespace Buttons
{
    internal class ButtonsGame : IGameController
    {
        internal const uint ROWS_DEFAULT = 8;
		internal const uint COLUMNS_DEFAULT = 8;
		private const uint MAX_VALUES = 6;
		public Buttons buttons;
        public Matrix matrix;
        public ButtonsGameLevel level; 
        /// <summary>
        /// Static, so it is shared by every instance: State reports the last StartNewGame or
        /// EndGame made by any game, and holds its default value until one of them runs.
        /// </summary>
        private static GameState gameState ;

        public static GameState State
        {
			get
			{
				return gameState;
			}
        }
		   
        public ButtonsGame()
        {
			level = new ButtonsGameLevel();
            matrix = new Matrix();
            buttons = new Buttons(this, matrix, level);
        }
     

        public void StartNewGame(ButtonsGameOptions gameOptions)
        {
			gameState = GameState.GameStarted;
            level.Level = 0;
            RaiseGameStarted(null);
        }

		public void EndGame()
		{
			gameState = GameState.GemeOver;
			RaiseGameEnded(null);
		}

		public bool InitNewLevel()
		{
			// The level advances before the matrix is rebuilt, so the new matrix is made from the
			// new level's settings. The method returns true in every case.
			level.SetNext();
			matrix.SetNewMatrix(level);
			return true;
		}

		public void StartNewLevel()
		{

			// Subscribers hear of the level before level.Start runs. StopLevel keeps that order,
			// while ResumeLevel resumes first and notifies after.
			RaiseLevelStarted(new ButtonsGameStateEventArgs(matrix, level));
			level.Start();
		}

		public void StopLevel()
		{
			RaiseLevelStopped(new ButtonsGameStateEventArgs(matrix, level));
            level.Stop();
		}

        public void ResumeLevel()
        {
            level.Resume();

            RaiseLevelResumed(new ButtonsGameStateEventArgs(matrix, level));
        }

		public void EndLevel(bool submited)
        {

		}

        public Buttons GetButtonsGUI()
        {
            return buttons;
        }

        #region Events stuff
        public event GameStartedDelegate GameStarted;
        private void RaiseGameStarted(ButtonsGameStateEventArgs e)
        {
            // Copying the delegate first means an unsubscribe between the null check and the call
            // can't leave a null to invoke. Each raise hands handlers fresh args holding the
            // current matrix and level.
            GameStartedDelegate del = GameStarted;
            if (del != null) 
                del(this, new ButtonsGameStateEventArgs(matrix, level));
        }
        
        public event GameEndedDelegate GameEnded;
        private void RaiseGameEnded(ButtonsGameStateEventArgs e)
        {
            GameEndedDelegate del = GameEnded;
            if (del != null)
                del(this, new ButtonsGameStateEventArgs(matrix, level));
        }
        
        public event LevelStartedDelegate LevelStarted;
        private void RaiseLevelStarted(ButtonsGameStateEventArgs e)
        {
            LevelStartedDelegate del = LevelStarted;
            if (del != null)
                del(this, new ButtonsGameStateEventArgs(matrix, level));
        }
        
        public event LevelStoppedDelegate LevelStopped;
        private void RaiseLevelStopped(ButtonsGameStateEventArgs e)
        {
			LevelStoppedDelegate del = LevelStopped;
            if (del != null)
                del(this, new ButtonsGameStateEventArgs(matrix, level));
        }

        public event LevelResumedDelegate LevelResumed;
        private void RaiseLevelResumed(ButtonsGameStateEventArgs e)
        {
            LevelResumedDelegate del = LevelResumed;
            if (del != null)
                del(this, new ButtonsGameStateEventArgs(matrix, level));
        }
        #endregion
    }
}
