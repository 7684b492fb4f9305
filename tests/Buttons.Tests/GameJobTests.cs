/*
 * Each test drives one part of play through a ButtonsGame, much as the program runs it. Most start
 * a level on a Plain board, where only cells a test paints in colour 9 or 10 can form shapes. They
 * then select or tap, and check events, level fields, board values, ts.dat or the dialogs
 * Board.Answering closes. Tests that show the window answer its level prompt and dispose it. Tests
 * that leave a level running stop it afterwards.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Buttons.Dialogs;
using Xunit;

namespace Buttons.Tests
{
    /// <summary>
    /// One test a job of the game, through ButtonsGame, which builds the window, the board and
    /// the level as the program does.
    /// </summary>
    public class GameJobTests
    {
        private ButtonsGame StartedGame()
        {
            ButtonsGame game = new ButtonsGame();
            game.StartNewGame(new ButtonsGameOptions());
            game.InitNewLevel();
            game.StartNewLevel();
            // Plain replaces the board generated for the level, so every cell holds (x + 2y) mod
            // 6.
            Board.Plain(game.matrix);
            return game;
        }

        /// <summary>
        /// Colour 9 at (0,0), (1,0) and (2,1): swapping (2,1) down makes three in row 0.
        /// </summary>
        private void SwapThreeInRow(Matrix m)
        {
            Board.Set(m, 9, 0, 0, 1, 0, 2, 1);
            m.SelectButton(2, 1);
            // The second selection completes the swap, and the hit is handled by then, so results
            // can be read straight after.
            m.SelectButton(2, 0);
        }

        private List<Form> ShowWindow(ButtonsGame game)
        {
            // Showing the window fires Load, which starts a game and opens the level prompt.
            // Answering OK lets Show return.
            return Board.Answering(f => DialogResult.OK, () => game.buttons.Show());
        }

        private MenuItem MenuItem(ButtonsGame game, string text)
        {
            // Items are found by text under the single Game menu.
            return game.buttons.Menu.MenuItems[0].MenuItems.Cast<MenuItem>().First(i => i.Text == text);
        }

        [Fact]
        public void StartOpensTheWindowAndBeginsLevelOne()
        {
            ButtonsGame game = new ButtonsGame();
            int started = 0;
            game.LevelStarted += delegate { started++; };

            List<Form> dialogs = ShowWindow(game);

            Assert.True(game.buttons.Visible);
            Assert.Equal("Start level 1", ((DlgNewLevel)dialogs.Single()).lblStartNewLevel.Text);
            Assert.Equal(1, started);
            game.buttons.Dispose();
        }

        [Fact]
        public void NewGameGivesLevelOneWithSixtyToScoreOnABoardWithNoReadyShape()
        {
            ButtonsGame game = new ButtonsGame();
            int started = 0;
            game.GameStarted += delegate { started++; };
            // A leftover score that the new game must clear.
            game.level.game_score = 5000;

            game.StartNewGame(new ButtonsGameOptions());
            game.InitNewLevel();

            Assert.Equal(1, started);
            Assert.Equal(GameState.GameStarted, ButtonsGame.State);
            Assert.Equal(1u, game.level.Level);
            Assert.Equal(60u, game.level.buttons_to_score);
            Assert.Equal(0, game.level.game_score);
            Assert.Equal(8u, game.matrix.Columns);
            Assert.Equal(8u, game.matrix.Rows);
            // No cell of the eight visible rows starts as part of a shape.
            for (uint y = 0; y < game.matrix.Rows; y++)
                for (uint x = 0; x < game.matrix.Columns; x++)
                    Assert.Equal(HitType.Nothing, game.matrix.HitCheck(game.matrix.GetButtonItem(x, y)).hitType);
        }

        [Fact]
        public void NewGameFromTheMenuAsksWithoutGameOverAndRestartsAtLevelOne()
        {
            ButtonsGame game = new ButtonsGame();
            ShowWindow(game);
            game.level.SetNext();
            // Level 2 and 700 points before asking, so the reset to level 1 and a score of 0 can
            // be seen.
            game.level.game_score = 700;

            List<Form> dialogs = Board.Answering(f => DialogResult.OK, () => MenuItem(game, "New game").PerformClick());

            dlgGameOver ask = (dlgGameOver)dialogs[0];
            // The menu's question hides the game-over text.
            Assert.False(ask.lblGameOver.Visible);
            Assert.True(ask.lblStartNewGame.Visible);
            Assert.IsType<DlgNewLevel>(dialogs[1]);
            Assert.Equal(1u, game.level.Level);
            Assert.Equal(0, game.level.game_score);
            game.buttons.Dispose();
        }

        [Fact]
        public void SwapThatFormsALineScoresAndRefillsTheBoard()
        {
            ButtonsGame game = StartedGame();
            List<MatrixHitShape> hits = new List<MatrixHitShape>();
            game.matrix.ShapeHit += delegate(object s, MatrixShapeHitEventArgs e) { hits.Add(e.shape); };

            SwapThreeInRow(game.matrix);

            Assert.Equal(HitType.ThreeInRow, hits.Single().hitType);
            Assert.Equal(3u, game.level.scored_buttons);
            // 300 for the three buttons of the line.
            Assert.Equal(300, game.level.game_score);
            // Columns 0 to 2 dropped one row; the swapped-in 2 came down to (2,0).
            Assert.Equal(new uint[] { 2, 3, 2, 3 }, new uint[] { Board.At(game.matrix, 0, 0), Board.At(game.matrix, 1, 0), Board.At(game.matrix, 2, 0), Board.At(game.matrix, 3, 0) });
            // Row 7 takes the first reserve row, where (x + 16) mod 6 gives 4, 5 and 0.
            Assert.Equal(new uint[] { 4, 5, 0 }, new uint[] { Board.At(game.matrix, 0, 7), Board.At(game.matrix, 1, 7), Board.At(game.matrix, 2, 7) });
        }

        [Fact]
        public void LevelTimeIsReportedAsItPasses()
        {
            ButtonsGame game = StartedGame();
            List<LevelTimeEventArgs> ticks = new List<LevelTimeEventArgs>();
            game.level.LevelTimeElapsed += delegate(object s, LevelTimeEventArgs e) { ticks.Add(e); };

            // Pumping the message loop lets the level's timer fire.
            Board.Pump(700);
            game.StopLevel();

            Assert.True(ticks.Count >= 2);
            Assert.True(ticks.Last().overpast_time > ticks.First().overpast_time);
            // level_time is 90000 on level one.
            Assert.Equal(90000, ticks.Last().level_time);
        }

        [Fact]
        public void FourInARowGrantsAFreeSwapThatSwapsAnyTwoButtons()
        {
            ButtonsGame game = StartedGame();
            Matrix m = game.matrix;
            List<WeaponType> added = new List<WeaponType>(), deleted = new List<WeaponType>();
            m.WeaponAdded += delegate(object s, MatrixWeaponEventArgs e) { added.Add(e.weapon_type); };
            m.WeaponDeleted += delegate(object s, MatrixWeaponEventArgs e) { deleted.Add(e.weapon_type); };

            // Colour 9 at (0,0), (1,0), (3,0) and (2,1): the swap fills (2,0) and makes four in
            // row 0, which grants a Swap weapon.
            Board.Set(m, 9, 0, 0, 1, 0, 3, 0, 2, 1);
            m.SelectButton(2, 1);
            m.SelectButton(2, 0);
            Assert.Equal(WeaponType.Swap, added.Single());

            // After the drop, colour 10 is painted at (5,3), (6,3) and (0,6). The free swap moves
            // (0,6) to (7,3) although the two cells are not adjacent, making three in row 3.
            Board.Set(m, 10, 5, 3, 6, 3, 0, 6);
            Assert.True(m.ActivateWeapon(WeaponType.Swap, true));
            m.SelectButton(0, 6);
            m.SelectButton(7, 3);

            Assert.Equal(WeaponType.Swap, deleted.Single());
            Assert.Empty(m.weapons);
            // The four-in-row plus the three-in-row gives 7 scored buttons.
            Assert.Equal(7u, game.level.scored_buttons);
        }

        [Fact]
        public void PauseStopsTheLevelClockAndResumeRestartsIt()
        {
            ButtonsGame game = StartedGame();
            int ticks = 0;
            game.level.LevelTimeElapsed += delegate { ticks++; };

            game.StopLevel();
            double stoppedAt = game.level.overpast_time;
            Board.Pump(600);
            Assert.Equal(0, ticks);
            // While stopped, no ticks arrive and the elapsed time stays frozen.
            Assert.Equal(stoppedAt, game.level.overpast_time);

            game.ResumeLevel();
            Board.Pump(600);
            game.StopLevel();
            Assert.True(ticks > 0);
            // After resuming, 600 ms adds ticks but less than a second of level time.
            Assert.True(game.level.overpast_time - stoppedAt < 1000);
        }

        [Fact]
        public void SoundsPlayThroughTheStandInWhenSoundIsOn()
        {
            GameSoundPlayer.SoundEnabled = true;
            try
            {
                // Plays every sound with sound switched on; the test passes if nothing throws.
                foreach (GameSoundPlayer.Sounds sound in Enum.GetValues(typeof(GameSoundPlayer.Sounds)))
                    GameSoundPlayer.Play(sound);
                GameSoundPlayer.Stop(GameSoundPlayer.Sounds.Swap);
            }
            finally
            {
                // Sound is switched off again so other tests stay silent.
                GameSoundPlayer.SoundEnabled = false;
            }
        }

        [Fact]
        public void WonLevelAddsItsBonusesAndStartsLevelTwo()
        {
            ButtonsGame game = StartedGame();
            // 57 of the 60 buttons are scored, so the three-in-row wins the level. One unused bomb
            // is placed on the board.
            game.level.scored_buttons = 57;
            game.matrix.weapons.Add(new ButtonsWeapon(WeaponType.Bomb));

            List<Form> dialogs = Board.Answering(f => DialogResult.OK, () => SwapThreeInRow(game.matrix));

            // 300 for the line, 2000 for the unused bomb, 500 a second of the time left.
            long timeBonus = game.level.game_score - 300 - 2000;
            Assert.Equal(0, timeBonus % 500);
            // About 90 seconds remain, minus the few that have already passed.
            Assert.InRange(timeBonus / 500, 85, 90);
            Assert.Equal("Start level 2", ((DlgNewLevel)dialogs.Single()).lblStartNewLevel.Text);
            Assert.Equal(2u, game.level.Level);
            // Level two needs 65 buttons.
            Assert.Equal(65u, game.level.buttons_to_score);
            game.StopLevel();
        }

        private List<Form> EndByTimeAndTap(ButtonsGame game, DialogResult answer)
        {
            List<LevelEndedEventArgs.LevelResult> ended = new List<LevelEndedEventArgs.LevelResult>();
            game.level.LevelEnded += delegate(object s, LevelEndedEventArgs e) { ended.Add(e.result); };
            // A level time of 100 lets the level end by time within the 500 ms pump. The board
            // then waits for a tap.
            game.level.level_time = 100;
            Board.Pump(500);
            Assert.Equal(LevelEndedEventArgs.LevelResult.TimeExpired, ended.Single());

            Control board = game.buttons.Controls.OfType<PictureBoxMatrix>().Single();
            // Every name box gets "Ann", the game-over dialog gets the chosen answer, and any
            // other dialog gets OK.
            return Board.Answering(f =>
            {
                foreach (TextBox name in f.Controls.OfType<TextBox>())
                    name.Text = "Ann";
                return f is dlgGameOver ? answer : DialogResult.OK;
            }, () => Board.Tap(board));
        }

        [Fact]
        public void TimeOverThenATapEndsTheGameAndKeepsTheTopScoreInTsDat()
        {
            // With no ts.dat, 4321 becomes the first and highest record.
            File.Delete(Board.ScoresFile);
            ButtonsGame game = StartedGame();
            int ended = 0;
            game.GameEnded += delegate { ended++; };
            game.level.game_score = 4321;

            List<Form> dialogs = EndByTimeAndTap(game, DialogResult.Cancel);

            Assert.Equal(1, ended);
            Assert.Equal(GameState.GemeOver, ButtonsGame.State);
            // The top-score table opens before the game-over dialog, and the game-over text is
            // shown.
            Assert.IsType<dlgTopScores>(dialogs[0]);
            Assert.True(((dlgGameOver)dialogs[1]).lblGameOver.Visible);
            Assert.Equal(4321u, new dlgTopScores().GetHighestScore());
            using (BinaryReader reader = new BinaryReader(File.OpenRead(Board.ScoresFile)))
                Assert.Equal("Ann", reader.ReadString());

            // Cancel leaves the ended board: another tap starts nothing.
            Assert.Empty(Board.Answering(f => DialogResult.OK, () => Board.Tap(game.buttons.Controls.OfType<PictureBoxMatrix>().Single())));
        }

        [Fact]
        public void GameOverAnsweredOkStartsANewGame()
        {
            File.Delete(Board.ScoresFile);
            ButtonsGame game = StartedGame();
            // Level 2 before the end, so a return to level 1 shows that the game restarted.
            game.level.SetNext();

            List<Form> dialogs = EndByTimeAndTap(game, DialogResult.OK);

            // A score of 0 does not qualify, so the game-over dialog comes first.
            Assert.IsType<dlgGameOver>(dialogs[0]);
            Assert.IsType<DlgNewLevel>(dialogs[1]);
            Assert.Equal(GameState.GameStarted, ButtonsGame.State);
            Assert.Equal(1u, game.level.Level);
            game.StopLevel();
        }

        [Fact]
        public void TopScoresMenuShowsTheTenBest()
        {
            ButtonsGame game = new ButtonsGame();
            ShowWindow(game);

            int rows = 0;
            List<Form> dialogs = Board.Answering(f =>
            {
                rows = f.Controls.OfType<Label>().Count(l => l.Name.StartsWith("lblScore"));
                // The rows can fill after the dialog shows. None waits for a later tick until the
                // lblScore labels appear.
                return rows == 0 ? DialogResult.None : DialogResult.OK;
            }, () => MenuItem(game, "Top scores").PerformClick());

            Assert.IsType<dlgTopScores>(dialogs.Single());
            Assert.Equal(10, rows);
            game.buttons.Dispose();
        }

        [Fact]
        public void AboutMenuShowsTheRules()
        {
            ButtonsGame game = new ButtonsGame();
            ShowWindow(game);

            string text = null;
            List<Form> dialogs = Board.Answering(f =>
            {
                // The rules are read from the dialog's single text box.
                text = f.Controls.OfType<TextBox>().Single().Text;
                return DialogResult.OK;
            }, () => MenuItem(game, "About").PerformClick());

            Assert.IsType<dlgAbout>(dialogs.Single());
            Assert.Contains("Swap two buttons", text);
            game.buttons.Dispose();
        }

        [Fact]
        public void ExitStopsTheLevelAndClosesTheWindow()
        {
            ButtonsGame game = new ButtonsGame();
            ShowWindow(game);
            int stopped = 0;
            game.LevelStopped += delegate { stopped++; };

            MenuItem(game, "Exit").PerformClick();

            // Exit stops the level once, and closing the shown window disposes it.
            Assert.Equal(1, stopped);
            Assert.True(game.buttons.IsDisposed);
        }
    }
}
