/*
 * Wires the window to the controller, the level and the board in its constructor, then runs play
 * through their events. Loading the window starts a game, which opens a modal prompt before each
 * level starts. Level start resets the board, the labels, the time bar and the boxes. A submitted
 * level adds its bonuses and opens the next level. Game end offers the score to the top-score
 * table and then offers a new game. Taps on the boxes become board and controller calls, and the
 * menu opens the dialogs.
 */
using System;
using System.Windows.Forms;
using Buttons.Dialogs;

namespace Buttons
{
	/// <summary>
	/// The game's main window: joins the board, the level, the dialogs and the sounds, and works
	/// through the controller's methods and the events of the game, the board and the level.
	/// </summary>
	public class Buttons : System.Windows.Forms.Form
	{
		/// <summary>
		/// These three are given by the caller and are assigned only here. The window subscribes to
		/// their events and reads their fields but never replaces them.
		/// </summary>
		private IGameController controller;
		private Matrix matrix;
		private ButtonsGameLevel level;

		private System.ComponentModel.IContainer components;
		private PictureBoxMatrix picMatrix;
		private ButtonsLevelTimeProgressBar pbLevelTime;
		private ImageCheckBox cbSwap;
		private ImageCheckBox cbBomb;
		private ImageCheckBox cbSwapAll;
		private ImageCheckBox cbPause;
		private ImageCheckBox cbSound;
		private Label lblLevel;
		private Label lblScore;
		private Label lblButtons;
		private Label lblTopScore;
		private MainMenu mainMenu1;
		private MenuItem miGame;
		private MenuItem miNewGame;
		private MenuItem miTopScores;
		private MenuItem miAbout;
		private MenuItem miExit;

		/// <summary>
		/// STAThread is needed because Windows Forms runs on a single-threaded apartment.
		/// Application.Run blocks until the window built by the game object closes.
		/// </summary>
		[STAThread]
		static void Main()
		{
			Application.Run(new ButtonsGame().GetButtonsGUI());
		}

		public Buttons(IGameController controller, Matrix matrix, ButtonsGameLevel level)
		{
			this.controller = controller;
			this.matrix = matrix;
			this.level = level;

			// This must run before the subscriptions below, because the board control is created
			// here from matrix and its LevelEnded handler is attached a few lines down.
			InitializeComponent();
			// The board gets its back reference before any level can end, so its tap can reach
			// SubmitGame.
			picMatrix.form = this;

			controller.GameStarted += new GameStartedDelegate(this.OnGameStarted);
			controller.GameEnded += new GameEndedDelegate(this.OnGameEnded);
			controller.LevelStarted += new LevelStartedDelegate(this.OnLevelStarted);
			controller.LevelStopped += new LevelStoppedDelegate(this.OnLevelStopped);
			controller.LevelResumed += new LevelResumedDelegate(this.OnLevelResumed);
			level.LevelTimeElapsed += new LevelTimeElapsedDelegate(this.OnLevelTimeElapsed);
			// The board shows the end of a level before the window handles it.
			level.LevelEnded += new LevelEndedDelegate(picMatrix.OnLevelEnded);
			level.LevelEnded += new LevelEndedDelegate(this.OnLevelEnded);
			matrix.ShapeHit += new MatrixShapeHitDelegate(this.OnShapeHit);
			matrix.WeaponAdded += new MatrixWeaponAddedDelegate(this.OnWeaponAdded);
			matrix.WeaponDeleted += new MatrixWeaponDeletedDelegate(this.OnWeaponDeleted);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Lays out a 240 by 328 client area: two rows of labels, the time bar at y 36, the 240 by
		/// 240 board at y 48, and five 32 px boxes at y 292, 48 px apart. The weapon boxes keep
		/// their WeaponType in Tag for cbWeapon_MouseDown. Only the sound box starts enabled.
		/// </summary>
		private void InitializeComponent()
		{
			this.picMatrix = new PictureBoxMatrix(this.matrix);
			this.pbLevelTime = new ButtonsLevelTimeProgressBar();
			this.cbSwap = new ImageCheckBox();
			this.cbBomb = new ImageCheckBox();
			this.cbSwapAll = new ImageCheckBox();
			this.cbPause = new ImageCheckBox();
			this.cbSound = new ImageCheckBox();
			this.lblLevel = new System.Windows.Forms.Label();
			this.lblScore = new System.Windows.Forms.Label();
			this.lblButtons = new System.Windows.Forms.Label();
			this.lblTopScore = new System.Windows.Forms.Label();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.miGame = new System.Windows.Forms.MenuItem();
			this.miNewGame = new System.Windows.Forms.MenuItem();
			this.miTopScores = new System.Windows.Forms.MenuItem();
			this.miAbout = new System.Windows.Forms.MenuItem();
			this.miExit = new System.Windows.Forms.MenuItem();
			this.SuspendLayout();
			// 
			// lblLevel
			// 
			this.lblLevel.ForeColor = System.Drawing.Color.Lime;
			this.lblLevel.Location = new System.Drawing.Point(4, 2);
			this.lblLevel.Name = "lblLevel";
			this.lblLevel.Size = new System.Drawing.Size(76, 16);
			this.lblLevel.Text = "Level: 0";
			// 
			// lblScore
			// 
			this.lblScore.ForeColor = System.Drawing.Color.Lime;
			this.lblScore.Location = new System.Drawing.Point(84, 2);
			this.lblScore.Name = "lblScore";
			this.lblScore.Size = new System.Drawing.Size(152, 16);
			this.lblScore.Text = "Score: 0";
			this.lblScore.TextAlign = System.Drawing.ContentAlignment.TopRight;
			// 
			// lblButtons
			// 
			this.lblButtons.ForeColor = System.Drawing.Color.Lime;
			this.lblButtons.Location = new System.Drawing.Point(4, 18);
			this.lblButtons.Name = "lblButtons";
			this.lblButtons.Size = new System.Drawing.Size(76, 16);
			this.lblButtons.Text = "0/0";
			// 
			// lblTopScore
			// 
			this.lblTopScore.ForeColor = System.Drawing.Color.Lime;
			this.lblTopScore.Location = new System.Drawing.Point(84, 18);
			this.lblTopScore.Name = "lblTopScore";
			this.lblTopScore.Size = new System.Drawing.Size(152, 16);
			this.lblTopScore.Text = "Best: 0";
			this.lblTopScore.TextAlign = System.Drawing.ContentAlignment.TopRight;
			// 
			// pbLevelTime
			// 
			this.pbLevelTime.Location = new System.Drawing.Point(0, 36);
			this.pbLevelTime.Name = "pbLevelTime";
			this.pbLevelTime.Size = new System.Drawing.Size(240, 10);
			this.pbLevelTime.BmpLevelTime = cbBitmaps.level_time;
			// 
			// picMatrix
			// 
			this.picMatrix.BackColor = System.Drawing.Color.Black;
			this.picMatrix.Location = new System.Drawing.Point(0, 48);
			this.picMatrix.Name = "picMatrix";
			this.picMatrix.Size = new System.Drawing.Size(240, 240);
			// 
			// cbSwap
			// 
			this.cbSwap.BmpChecked = cbBitmaps.swap_checked;
			this.cbSwap.BmpUnchecked = cbBitmaps.swap_unchecked;
			this.cbSwap.BmpDisabled = cbBitmaps.swap_disabled;
			this.cbSwap.Location = new System.Drawing.Point(8, 292);
			this.cbSwap.Name = "cbSwap";
			this.cbSwap.Size = new System.Drawing.Size(32, 32);
			this.cbSwap.Tag = WeaponType.Swap;
			this.cbSwap.MouseDown += new System.Windows.Forms.MouseEventHandler(this.cbWeapon_MouseDown);
			// 
			// cbBomb
			// 
			this.cbBomb.BmpChecked = cbBitmaps.bomb_checked;
			this.cbBomb.BmpUnchecked = cbBitmaps.bomb_unchecked;
			this.cbBomb.BmpDisabled = cbBitmaps.bomb_disabled;
			this.cbBomb.Location = new System.Drawing.Point(56, 292);
			this.cbBomb.Name = "cbBomb";
			this.cbBomb.Size = new System.Drawing.Size(32, 32);
			this.cbBomb.Tag = WeaponType.Bomb;
			this.cbBomb.MouseDown += new System.Windows.Forms.MouseEventHandler(this.cbWeapon_MouseDown);
			// 
			// cbSwapAll
			// 
			this.cbSwapAll.BmpChecked = cbBitmaps.swap_all_checked;
			this.cbSwapAll.BmpUnchecked = cbBitmaps.swap_all_unchecked;
			this.cbSwapAll.BmpDisabled = cbBitmaps.swap_all_disabled;
			this.cbSwapAll.Location = new System.Drawing.Point(104, 292);
			this.cbSwapAll.Name = "cbSwapAll";
			this.cbSwapAll.Size = new System.Drawing.Size(32, 32);
			this.cbSwapAll.Tag = WeaponType.SwapAll;
			this.cbSwapAll.MouseDown += new System.Windows.Forms.MouseEventHandler(this.cbWeapon_MouseDown);
			// 
			// cbPause
			// 
			this.cbPause.BmpChecked = cbBitmaps.pause_checked;
			this.cbPause.BmpUnchecked = cbBitmaps.pause_unchecked;
			this.cbPause.BmpDisabled = cbBitmaps.pause_disabled;
			this.cbPause.Location = new System.Drawing.Point(152, 292);
			this.cbPause.Name = "cbPause";
			this.cbPause.Size = new System.Drawing.Size(32, 32);
			this.cbPause.MouseDown += new System.Windows.Forms.MouseEventHandler(this.cbPause_MouseDown);
			// 
			// cbSound
			// 
			this.cbSound.BmpChecked = cbBitmaps.sound_checked;
			this.cbSound.BmpUnchecked = cbBitmaps.sound_unchecked;
			this.cbSound.BmpDisabled = cbBitmaps.sound_disabled;
			this.cbSound.IsEnabled = true;
			this.cbSound.Location = new System.Drawing.Point(200, 292);
			this.cbSound.Name = "cbSound";
			this.cbSound.Size = new System.Drawing.Size(32, 32);
			this.cbSound.MouseDown += new System.Windows.Forms.MouseEventHandler(this.cbSound_MouseDown);
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.miGame);
			this.miGame.MenuItems.Add(this.miNewGame);
			this.miGame.MenuItems.Add(this.miTopScores);
			this.miGame.MenuItems.Add(this.miAbout);
			this.miGame.MenuItems.Add(this.miExit);
			this.miGame.Text = "Game";
			this.miNewGame.Text = "New game";
			this.miNewGame.Click += new System.EventHandler(this.miNewGame_Click);
			this.miTopScores.Text = "Top scores";
			this.miTopScores.Click += new System.EventHandler(this.miTopScores_Click);
			this.miAbout.Text = "About";
			this.miAbout.Click += new System.EventHandler(this.miAbout_Click);
			this.miExit.Text = "Exit";
			this.miExit.Click += new System.EventHandler(this.miExit_Click);
			// 
			// Buttons
			// 
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
			this.BackColor = System.Drawing.Color.DimGray;
			this.ClientSize = new System.Drawing.Size(240, 328);
			this.Controls.Add(this.lblLevel);
			this.Controls.Add(this.lblScore);
			this.Controls.Add(this.lblButtons);
			this.Controls.Add(this.lblTopScore);
			this.Controls.Add(this.pbLevelTime);
			this.Controls.Add(this.picMatrix);
			this.Controls.Add(this.cbSwap);
			this.Controls.Add(this.cbBomb);
			this.Controls.Add(this.cbSwapAll);
			this.Controls.Add(this.cbPause);
			this.Controls.Add(this.cbSound);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Menu = this.mainMenu1;
			this.Name = "Buttons";
			this.Text = "Buttons";
			this.Load += new System.EventHandler(this.Buttons_Load);
			this.ResumeLayout(false);
		}
		#endregion

		#region Game flow
		private void NewGame()
		{
			// Fresh options are built for every game; NewLevel then blocks on the level prompt.
			controller.StartNewGame(new ButtonsGameOptions());
			NewLevel();
		}

		private void NewLevel()
		{
			// InitNewLevel runs before the prompt so the label already shows the new number, for
			// example "Start level 1" after a new game. StartNewLevel runs only once the modal
			// prompt closes, whatever it returns.
			controller.InitNewLevel();

			DlgNewLevel dlg = new DlgNewLevel();
			dlg.lblStartNewLevel.Text = "Start level " + level.Level.ToString();
			dlg.ShowDialog();
			dlg.Dispose();

			controller.StartNewLevel();
		}

		/// <summary>
		/// Called by the board on the player's tap after the time ran out or no combinations were
		/// left: the game ends.
		/// </summary>
		public void SubmitGame(LevelEndedEventArgs.LevelResult result)
		{
			// A tap after the game is already over does nothing, so the end-of-game dialogs open
			// only once.
			if (ButtonsGame.State == GameState.GemeOver)
				return;

			controller.EndGame();
		}

		private void UpdateLabels()
		{
			lblLevel.Text = "Level: " + level.Level.ToString();
			lblScore.Text = "Score: " + level.game_score.ToString();
			// Shows scored over needed, for example "3/60" after one three-in-row on level one.
			lblButtons.Text = level.scored_buttons.ToString() + "/" + level.buttons_to_score.ToString();
		}

		private ImageCheckBox GetWeaponBox(WeaponType weapon_type)
		{
			switch (weapon_type)
			{
				case WeaponType.Swap:
					return cbSwap;
				case WeaponType.Bomb:
					return cbBomb;
				// Every type other than Swap and Bomb maps to the swap-all box.
				default:
					return cbSwapAll;
			}
		}
		#endregion

		#region Event handlers
		private void Buttons_Load(object sender, EventArgs e)
		{
			NewGame();
		}

		private void OnGameStarted(object sender, ButtonsGameStateEventArgs e)
		{
			// The best score is read again from the saved table each time a game starts.
			lblTopScore.Text = "Best: " + new dlgTopScores().GetHighestScore().ToString();
		}

		private void OnGameEnded(object sender, ButtonsGameStateEventArgs e)
		{
			uint score = (uint)level.game_score;
			dlgTopScores dlgScores = new dlgTopScores();
			// Only a score that qualifies is added, and only then is the table shown and the Best
			// label refreshed.
			if (dlgScores.IsTopScore(level.Level, score))
			{
				dlgScores.AddTopScore(level.Level, score);
				dlgScores.ShowDialog();
				lblTopScore.Text = "Best: " + dlgScores.GetHighestScore().ToString();
			}
			dlgScores.Dispose();

			dlgGameOver dlg = new dlgGameOver();
			dlg.ShowControls(true, true, true);
			DialogResult result = dlg.ShowDialog();
			dlg.Dispose();

			// OK starts a new game from inside this handler. Any other answer leaves the ended
			// board in place.
			if (result == DialogResult.OK)
				NewGame();
		}

		private void OnLevelStarted(object sender, ButtonsGameStateEventArgs e)
		{
			picMatrix.PrepareLevel();
			picMatrix.SetLevelEnded(false);
			picMatrix.SetPause(false);
			UpdateLabels();

			// The bar's maximum is the level time in the level's own units (90000 on level one),
			// and the bar fills as time passes.
			pbLevelTime.Maximum = (int)level.LevelTime;
			pbLevelTime.Value = 0;

			cbSwap.Checked = cbBomb.Checked = cbSwapAll.Checked = false;
			// The weapon boxes stay disabled until the board reports a weapon, and pause becomes
			// usable.
			cbSwap.IsEnabled = cbBomb.IsEnabled = cbSwapAll.IsEnabled = false;
			cbPause.Checked = false;
			cbPause.IsEnabled = true;
		}

		private void OnLevelStopped(object sender, ButtonsGameStateEventArgs e)
		{
			picMatrix.SetPause(true);
			picMatrix.Invalidate();
		}

		private void OnLevelResumed(object sender, ButtonsGameStateEventArgs e)
		{
			picMatrix.SetPause(false);
			picMatrix.Invalidate();
		}

		private void OnLevelTimeElapsed(object sender, LevelTimeEventArgs e)
		{
			// This is in the same units as the maximum set when the level starts.
			pbLevelTime.Value = (int)e.overpast_time;
		}

		private void OnLevelEnded(object sender, LevelEndedEventArgs e)
		{
			// Pause is turned off for every ending. A time-out or a board with no moves left waits
			// for the player's tap on the board instead.
			cbPause.IsEnabled = false;

			if (e.result != LevelEndedEventArgs.LevelResult.Submitted)
				return;

			// One bonus and one sound for each weapon still on the board; the tests show 2000 for
			// an unused bomb.
			foreach (ButtonsWeapon weapon in matrix.weapons)
			{
				level.AddUnusedWeaponsBonus(weapon.weaponType);
				GameSoundPlayer.Play(GameSoundPlayer.Sounds.WeaponBonus);
			}
			level.AddUnusedTimeBonus();
			GameSoundPlayer.Play(GameSoundPlayer.Sounds.TimeBonus);
			GameSoundPlayer.Play(GameSoundPlayer.Sounds.LevelSubmitted);
			// The labels show the final score before NewLevel opens the next prompt, which happens
			// from inside this event.
			UpdateLabels();

			NewLevel();
		}

		private void OnShapeHit(object sender, MatrixShapeHitEventArgs e)
		{
			UpdateLabels();
		}

		private void OnWeaponAdded(object sender, MatrixWeaponEventArgs e)
		{
			// Any weapon that is added enables the box for its type.
			GetWeaponBox(e.weapon_type).IsEnabled = true;
		}

		/// <summary>
		/// The used weapon is still activated here; the box stays enabled while another weapon of
		/// that type is left.
		/// </summary>
		private void OnWeaponDeleted(object sender, MatrixWeaponEventArgs e)
		{
			ImageCheckBox box = GetWeaponBox(e.weapon_type);
			box.Checked = false;
			// Activated weapons are excluded, so the weapon just used does not keep its own box
			// enabled.
			box.IsEnabled = matrix.weapons.Exists(delegate(ButtonsWeapon weapon)
			{
				return weapon.weaponType == e.weapon_type && !weapon.activated;
			});
		}

		private void cbWeapon_MouseDown(object sender, MouseEventArgs e)
		{
			ImageCheckBox box = (ImageCheckBox)sender;
			// A disabled box is ignored. Tag gives the weapon type, and the box's checked state is
			// passed as the activation flag.
			if (box.IsEnabled)
				matrix.ActivateWeapon((WeaponType)box.Tag, box.Checked);
		}

		private void cbPause_MouseDown(object sender, MouseEventArgs e)
		{
			if (!cbPause.IsEnabled)
				return;

			// Checked means paused: a checked box stops the level and an unchecked one resumes it.
			if (cbPause.Checked)
				controller.StopLevel();
			else
				controller.ResumeLevel();
		}

		private void cbSound_MouseDown(object sender, MouseEventArgs e)
		{
			GameSoundPlayer.SoundEnabled = cbSound.Checked;
		}

		private void miNewGame_Click(object sender, EventArgs e)
		{
			// A running level stops while the player is asked.
			bool stopped = !level.level_ended && !cbPause.Checked && ButtonsGame.State != GameState.GemeOver;
			// stopped records whether this handler paused the level, so only that case is resumed
			// on cancel. A level the player already paused stays paused.
			if (stopped)
				controller.StopLevel();

			dlgGameOver dlg = new dlgGameOver();
			// The false third flag hides the game-over text, leaving only the new-game question.
			dlg.ShowControls(true, true, false);
			DialogResult result = dlg.ShowDialog();
			dlg.Dispose();

			if (result == DialogResult.OK)
				NewGame();
			else if (stopped)
				controller.ResumeLevel();
		}

		private void miTopScores_Click(object sender, EventArgs e)
		{
			dlgTopScores dlg = new dlgTopScores();
			dlg.ShowDialog();
			dlg.Dispose();
		}

		private void miAbout_Click(object sender, EventArgs e)
		{
			dlgAbout dlg = new dlgAbout();
			dlg.ShowDialog();
			dlg.Dispose();
		}

		private void miExit_Click(object sender, EventArgs e)
		{
			// The level is stopped before the window closes.
			controller.StopLevel();
			Close();
		}
		#endregion
	}
}
