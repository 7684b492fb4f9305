/*
 * Event argument types for the game. One carries the matrix and level sent with the game's state
 * events, one carries two time values, and one carries how a level ended.
 */
using System;

namespace Buttons
{
    #region event queue
    public class ButtonsGameStateEventArgs : EventArgs
    {
        public Matrix matrix;
        public ButtonsGameLevel level;

        public ButtonsGameStateEventArgs(Matrix _matrix, ButtonsGameLevel _level)
        {
            this.matrix = _matrix;
            this.level = _level;
        }
    }

    public class LevelTimeEventArgs : EventArgs
    {
        public double overpast_time;
        public double level_time;

        public LevelTimeEventArgs(double _overpast_time, double _levelTime)
        {
            overpast_time = _overpast_time;
            level_time = _levelTime;
        }
    }

    public class LevelEndedEventArgs : EventArgs
    {
        /// <summary>
        /// Three ways a level can end; the value is stored as given and nothing here checks it.
        /// </summary>
        public enum LevelResult
        {
            Submitted,
            TimeExpired,
            OutOfCombinations
        }
            
        public LevelResult result;

        public LevelEndedEventArgs(LevelResult _result)
        {
            result = _result;
        }
    }
    #endregion
}
