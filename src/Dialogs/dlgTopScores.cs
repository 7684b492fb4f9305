/*
 * Shows a ten-row high-score table, kept in a binary file next to the running executable, and lets
 * the player type a name for a newly added score. The constructor loads the list and falls back to
 * ten blank rows. AddTopScore sets insert_index when it places a score; OnActivated then rebuilds
 * the labels and lays the name box over that row; closing the form writes the typed name into the
 * row and saves the file. insert_index is the state these steps share: -1 means no row awaits a
 * name, and then nothing is saved.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using System.Reflection;

namespace Buttons.Dialogs
{
    public class dlgTopScores : Form
    {
        /// <summary>
        /// Rows shown, read and written; the label arrays are sized by it.
        /// </summary>
        private const uint SCORES_COUNT = 10;
        private string scores_file_name = "";
        private List<ScoreItem> scores_list;
        /// <summary>
        /// A value type: a list element can't be changed in place, so a row's name is updated by
        /// storing a whole new ScoreItem.
        /// </summary>
        public struct ScoreItem
        {
            public string name;
            public uint level;
            public uint score;

            public ScoreItem(string _name, uint _level, uint _score)
            {
                name = _name;
                level = _level;
                score = _score;
            }
        }

        private Button btOK;
        private Label lblcaption;
        private Label[] lblPositions = new Label[SCORES_COUNT];
        private Label[] lblNames = new Label[SCORES_COUNT];
        private Label[] lblLevel = new Label[SCORES_COUNT];
        private Label[] lblScore = new Label[SCORES_COUNT];
        private TextBox tbName;
        /// <summary>
        /// Row of the score being named, or -1 when there is none. It gates the input panel, the
        /// name box and the save on close.
        /// </summary>
        private int insert_index = -1;
        private Microsoft.WindowsCE.Forms.InputPanel inputPanel1;

        private System.Windows.Forms.MainMenu mainMenu1;

        public dlgTopScores()
        {
            scores_list = new List<ScoreItem>();
 
            InitializeComponent();
            // Centres the caption against the form's width as the designer left it, before Bounds
            // stretches the form to the whole screen.
            lblcaption.Left = (this.Width - lblcaption.Width) / 2;

            this.Bounds = Screen.PrimaryScreen.Bounds;

            OpenScores();
        }

        public bool IsTopScore(uint level, uint score)
        {
            if (scores_list.Count == 0)
            {
                return false;
            }

            // Treats the last row as the lowest score, as in highest-first order. A score must
            // beat it strictly: 120 against a lowest of 120 is not a top score.
            ScoreItem last_item = scores_list[scores_list.Count - 1];
            if (score > last_item.score)
            {
                return true;
            }

            return false;
        }

        public void AddTopScore(uint level, uint score)
        {
            // first score
            if (scores_list.Count == 0)
            {
                return;
            }

            // Among the first ten rows, finds the first with a lower score and inserts ahead of
            // it, pushing that row and those below it down one place. With 500, 300, 100, a new
            // 350 lands at index 1.
            for (int i = 0; i < SCORES_COUNT; ++i)
            {
                if (scores_list[i].score < score)
                {
                    insert_index = i;
                    break;
                }
            }

            // player has no name at this moment !!!
            scores_list.Insert(insert_index, new ScoreItem("unknown", level, score));
        }

        public uint GetHighestScore()
        {
            if (scores_list.Count == 0)
            {
                return 0;
            }

            // Row 0 is the top of the table; an empty list gives 0.
            return scores_list[0].score;
        }

        private void InitializeScoreList()
        {
            // Appends ten blank rows, so the display and the writer, which index rows 0 to 9, have
            // a row at each index.
            for (int score_index = 0; score_index < SCORES_COUNT; ++score_index)
            {
                scores_list.Add(new ScoreItem("", 0, 0));
            }
        }

        private void OpenScores()
        {
            // CodeBase gives the running executable as a file: URI; its local path's folder holds
            // the scores file.
            string path = Path.GetDirectoryName(new Uri(Assembly.GetExecutingAssembly().GetName().CodeBase).LocalPath);
            scores_file_name = path + @"\ts.dat";
            
            // With no file yet, the table starts as ten blank rows.
            if (!File.Exists(scores_file_name))
            {
                InitializeScoreList();
                return;
            }
            
            try
            {
                using (FileStream fs = File.Open(scores_file_name, FileMode.Open, FileAccess.Read))
                {
                    using (BinaryReader br = new BinaryReader(fs))
                    {
                            try
                            {
                                for (int score_index = 0; score_index < SCORES_COUNT; ++score_index)
                                {
                                    // Arguments are evaluated left to right, so the reads come
                                    // back as name, level, score, matching the order WriteScores
                                    // writes them in. Changing either side alone corrupts every
                                    // later row.
                                    scores_list.Insert(score_index, new ScoreItem(br.ReadString(), br.ReadUInt32(), br.ReadUInt32()));
                                }
                            }
                            catch (Exception e)
                            {
                                // Passes the failure to the outer catch, which falls back to blank
                                // rows; a short or corrupt file ends up there too.
                                throw e;
                            }
                            finally
                            {
                                br.Close();
                                fs.Close();
                            }
                    }
                }
            }
            catch (Exception)
            {
                InitializeScoreList();
            }
        }

        private void WriteScores()
        {
            try
            {
                // FileMode.Create replaces any existing file, so the whole table is rewritten on
                // each save. Only the first ten rows are written, so a row pushed below tenth
                // place is dropped from the file.
                using (FileStream fs = File.Open(scores_file_name, FileMode.Create))
                {
                    using (BinaryWriter writer = new BinaryWriter(fs))
                    {   
                            try
                            {
                                for (int score_index = 0; score_index < SCORES_COUNT; ++score_index)
                                { 
                                    writer.Write(scores_list[score_index].name);
                                    writer.Write(scores_list[score_index].level);
                                    writer.Write(scores_list[score_index].score);
                                }
                            }
                            catch (Exception e)
                            {
                                throw e;
                            }
                            finally
                            {
                                writer.Close();
                                fs.Close();
                            }
                        
                    }
                }
            }
            catch (Exception)
            {
               // On failure the new row stays in memory only.
               MessageBox.Show("Can't write to file!");
            }
        }

        private void dlgTopScores_OnClosing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (insert_index != -1)
            {
                // Keeps the row's level and score and puts the text typed into tbName in as its
                // name.
                scores_list[insert_index] = new ScoreItem(tbName.Text, scores_list[insert_index].level, scores_list[insert_index].score);
                WriteScores();
            }

            // The result is OK however the form is closed, and the soft input panel is hidden.
            this.DialogResult = DialogResult.OK;
            inputPanel1.Enabled = false;
        }


        /// <summary>
        /// Builds the table rows anew, in place of the last ones, each time the form is activated;
        /// every row is 18 pixels below the last, starting 25 pixels under the caption.
        /// </summary>
        private void OnActivated(object sender, EventArgs e)
        {
            // With the caption at Y 21, row 0 sits at 46 and row 9 at 46 + 9 * 18 = 208.
            int heightPosition = lblcaption.Location.Y + 25;

            this.SuspendLayout();

            Font font = new Font(FontFamily.GenericSansSerif, 8, FontStyle.Regular);

            for (int score_index = 0; score_index < SCORES_COUNT; ++score_index)
            {
                // The old label is taken off the form before its slot is refilled, so repeated
                // activations don't stack controls.
                this.Controls.Remove(lblPositions[score_index]);
                lblPositions[score_index] = new Label();
                // Columns start at x 10, 50, 160 and 190 for rank, name, level and score.
                lblPositions[score_index].Location = new System.Drawing.Point(10, heightPosition + score_index * 18);
                lblPositions[score_index].Size = new System.Drawing.Size(30, 20);
                lblPositions[score_index].ForeColor = Color.Lime;
                lblPositions[score_index].Name = "lblPositions" + score_index.ToString();
                lblPositions[score_index].Text = (score_index + 1).ToString() + ".";
                lblPositions[score_index].TextAlign = ContentAlignment.TopCenter;
                lblPositions[score_index].Font = font;
                this.Controls.Add(lblPositions[score_index]);

                this.Controls.Remove(lblNames[score_index]);
                lblNames[score_index] = new Label();
                lblNames[score_index].Location = new System.Drawing.Point(50, heightPosition + score_index * 18);
                lblNames[score_index].Size = new System.Drawing.Size(100, 20);
                lblNames[score_index].ForeColor = Color.Lime;
                lblNames[score_index].Name = "lblNames" + score_index.ToString();
                lblNames[score_index].Text = scores_list[score_index].name;
                lblNames[score_index].Font = font;
                this.Controls.Add(lblNames[score_index]);

                this.Controls.Remove(lblLevel[score_index]);
                lblLevel[score_index] = new Label();
                lblLevel[score_index].Location = new System.Drawing.Point(160, heightPosition + score_index * 18);
                lblLevel[score_index].Size = new System.Drawing.Size(20, 20);
                lblLevel[score_index].ForeColor = Color.Lime;
                lblLevel[score_index].Name = "lblLevel" + score_index.ToString();
                lblLevel[score_index].TabIndex = 3;
                lblLevel[score_index].Text = scores_list[score_index].level.ToString();
                lblLevel[score_index].Font = font;
                this.Controls.Add(lblLevel[score_index]);

                this.Controls.Remove(lblScore[score_index]);
                lblScore[score_index] = new Label();
                lblScore[score_index].Location = new System.Drawing.Point(190, heightPosition + score_index * 18);
                lblScore[score_index].Size = new System.Drawing.Size(100, 20);
                lblScore[score_index].ForeColor = Color.Lime;
                lblScore[score_index].Name = "lblScore" + score_index.ToString();
                lblScore[score_index].TabIndex = 3;
                lblScore[score_index].Text = scores_list[score_index].score.ToString();
                lblScore[score_index].Font = font;
                this.Controls.Add(lblScore[score_index]);             
            }

            if (insert_index != -1)
            {
                // The name box takes the exact bounds of the new row's name label, covering it.
                tbName.Location = new Point(lblNames[insert_index].Location.X, lblNames[insert_index].Location.Y);
                tbName.Size = new Size(lblNames[insert_index].Size.Width, lblNames[insert_index].Size.Height);
                // The placeholder goes in only once; a later activation keeps what was typed.
                if (tbName.Text.Length == 0)
                {
                    tbName.SelectedText = "Unknown";
                }
                tbName.Font = font;
                tbName.Visible = true;
                tbName.Focus();
            }

            // Places OK 30 pixels below the last row; with row 9 at 208, that is Y 238.
            btOK.Location = new Point((this.Width - btOK.Width) / 2, lblPositions[SCORES_COUNT - 1].Location.Y + 30);

            this.ResumeLayout();

            this.Update();
            this.Refresh();

            // The input panel comes up only after layout and repaint, and only while a row awaits
            // a name.
            if (insert_index != -1)
            {
                inputPanel1.Enabled = true;
            }
        }

        private void dlgTopScores_Load(object sender, EventArgs e)
        {
            tbName.GotFocus += new EventHandler(this.tbName_OnGotFocus);
            tbName.LostFocus += new EventHandler(tbName_OnLostFocus);
        }

        /// <summary>
        /// Shows the soft input panel whenever the name box gets focus while a row awaits a name;
        /// the form's own GotFocus handler does the same.
        /// </summary>
        private void tbName_OnGotFocus(object sender, EventArgs e)
        {
            if (insert_index != -1)
            {
                inputPanel1.Enabled = true;
            }
        }

        private void tbName_OnLostFocus(object sender, EventArgs e)
        {
        }

        private void dlgTopScores_OnGotFocus(object sender, EventArgs e)
        {
            if (insert_index != -1)
            {
                inputPanel1.Enabled = true;
            }
        }

        private void OnResize(object sender, EventArgs e)
        {
        }

        #region Form definitions
        private System.ComponentModel.IContainer components;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout for a 240 by 268 client area. tbName starts hidden and caps typed names
        /// at 32 characters.
        /// </summary>
        private void InitializeComponent()
        {
            this.btOK = new System.Windows.Forms.Button();
            this.lblcaption = new System.Windows.Forms.Label();
            this.tbName = new System.Windows.Forms.TextBox();
            this.inputPanel1 = new Microsoft.WindowsCE.Forms.InputPanel();
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.SuspendLayout();
            this.btOK.BackColor = System.Drawing.Color.Black;
            this.btOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btOK.ForeColor = System.Drawing.Color.Lime;
            this.btOK.Location = new System.Drawing.Point(84, 234);
            this.btOK.Name = "btOK";
            this.btOK.Size = new System.Drawing.Size(72, 20);
            this.btOK.TabIndex = 0;
            this.btOK.Text = "OK";
            this.lblcaption.ForeColor = System.Drawing.Color.Lime;
            this.lblcaption.Location = new System.Drawing.Point(84, 21);
            this.lblcaption.Name = "lblcaption";
            this.lblcaption.Size = new System.Drawing.Size(76, 13);
            this.lblcaption.Text = "TOP SCORES";
            this.tbName.BackColor = System.Drawing.Color.DimGray;
            this.tbName.ForeColor = System.Drawing.Color.Lime;
            this.tbName.Location = new System.Drawing.Point(52, 103);
            this.tbName.MaxLength = 32;
            this.tbName.Name = "tbName";
            this.tbName.Size = new System.Drawing.Size(100, 21);
            this.tbName.TabIndex = 2;
            this.tbName.Visible = false;
            this.tbName.GotFocus += new System.EventHandler(this.tbName_OnGotFocus);
            this.tbName.LostFocus += new System.EventHandler(this.tbName_OnLostFocus);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.AutoScroll = true;
            this.BackColor = System.Drawing.Color.DimGray;
            this.ClientSize = new System.Drawing.Size(240, 268);
            this.Controls.Add(this.tbName);
            this.Controls.Add(this.lblcaption);
            this.Controls.Add(this.btOK);
            this.FormBorderStyle = FormBorderStyle.Fixed3D;
            this.Menu = this.mainMenu1;
            this.Name = "dlgTopScores";
            this.Load += new System.EventHandler(this.dlgTopScores_Load);
            this.Activated += new System.EventHandler(this.OnActivated);
            this.GotFocus += new EventHandler(this.dlgTopScores_OnGotFocus);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.dlgTopScores_OnClosing);
            this.Resize += new System.EventHandler(this.OnResize);
            this.ResumeLayout(false);
        }
        #endregion
    }
}
