/*
 * Tests the top-score table against a ts.dat file beside the assembly, and the rules of smaller
 * parts. These are the image check box, the order of hit keys in a sorted list, the time bar's
 * limits, the log file and a drop button's motion. Each top-score test writes the file first and
 * then builds a dialog that reads it.
 */
using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Buttons.Dialogs;
using Xunit;

namespace Buttons.Tests
{
    public class TopScoresTests
    {
        /// <summary>
        /// Each record is a name string followed by two uint32 values, the uint 1 and the score,
        /// written with BinaryWriter. The names run p1, p2 and so on in the given order.
        /// </summary>
        private static void WriteScores(params uint[] scores)
        {
            using (BinaryWriter writer = new BinaryWriter(File.Create(Board.ScoresFile)))
                for (int i = 0; i < scores.Length; i++)
                {
                    writer.Write("p" + (i + 1));
                    writer.Write(1u);
                    writer.Write(scores[i]);
                }
        }

        [Fact]
        public void OnlyAScoreAboveTheTenthGetsInBelowEqualScoresAndIsWrittenToTsDat()
        {
            // With ten rows the lowest score is 100: an equal score does not qualify, but 101
            // does.
            WriteScores(1000, 900, 800, 700, 600, 500, 400, 300, 200, 100);
            dlgTopScores dialog = new dlgTopScores();
            Assert.False(dialog.IsTopScore(1, 100));
            Assert.True(dialog.IsTopScore(1, 101));

            // 600 equals the sixth row's score, so the new row goes below p5's equal 600 and the
            // old tenth row, p10, drops out.
            dialog.AddTopScore(3, 600);
            Board.Answering(f =>
            {
                // The dialog's single text box takes the name, and OK closes the dialog, which
                // rewrites the file.
                f.Controls.OfType<TextBox>().Single().Text = "Zed";
                return DialogResult.OK;
            }, () => dialog.ShowDialog());

            using (BinaryReader reader = new BinaryReader(File.OpenRead(Board.ScoresFile)))
            {
                string[] names = new string[10];
                for (int i = 0; i < 10; i++)
                {
                    names[i] = reader.ReadString();
                    reader.ReadUInt32();
                    reader.ReadUInt32();
                }
                Assert.Equal(new[] { "p1", "p2", "p3", "p4", "p5", "Zed", "p6", "p7", "p8", "p9" }, names);
                // Exactly ten records remain and nothing follows them.
                Assert.Equal(reader.BaseStream.Length, reader.BaseStream.Position);
            }
            dlgTopScores reread = new dlgTopScores();
            // After the insert, p9's 200 is the tenth score, so 200 fails and 201 qualifies.
            Assert.False(reread.IsTopScore(1, 200));
            Assert.True(reread.IsTopScore(1, 201));
        }

        [Fact]
        public void AShortFileKeepsTheRowsReadAboveBlankOnes()
        {
            // With only three records the rest of the table is blank, so a score of 1 qualifies
            // and the highest is still 900.
            WriteScores(900, 800, 700);

            dlgTopScores dialog = new dlgTopScores();

            Assert.Equal(900u, dialog.GetHighestScore());
            Assert.True(dialog.IsTopScore(1, 1));
        }
    }

    public class ControlRulesTests
    {
        [Fact]
        public void ATapTogglesAnImageCheckBoxOnlyWhileItIsEnabled()
        {
            ImageCheckBox box = new ImageCheckBox();
            // A new box starts disabled, so a tap changes nothing until IsEnabled is set.
            Board.Tap(box);
            Assert.False(box.Checked);

            box.IsEnabled = true;
            Board.Tap(box);
            Assert.True(box.Checked);
            Board.Tap(box);
            Assert.False(box.Checked);
        }

        [Fact]
        public void HitsAreTakenHighestShapeFirstThenLowestRow()
        {
            SortedList hits = new SortedList();
            ButtonItem button = new ButtonItem();
            // The shape arguments are the type, then startX, startY, endX and endY, as the asserts
            // below read them.
            hits.Add(new MatrixHitButton(button, new MatrixHitShape(HitType.FourInRow, 0, 3, 3, 3)), button);
            hits.Add(new MatrixHitButton(button, new MatrixHitShape(HitType.FiveInColumn, 0, 5, 0, 9)), button);
            hits.Add(new MatrixHitButton(button, new MatrixHitShape(HitType.FourInRow, 2, 1, 5, 1)), button);
            hits.Add(new MatrixHitButton(button, new MatrixHitShape(HitType.FourInRow, 4, 1, 7, 1)), button);

            // SortedList keeps keys in ascending order, so reading from the last index down gives
            // the order hits are taken. The five-in-column comes first, then the two rows at y 1
            // by x (2 before 4), then the row at y 3.
            MatrixHitShape[] order = Enumerable.Range(0, 4).Select(i => ((MatrixHitButton)hits.GetKey(3 - i)).hitShape).ToArray();

            Assert.Equal(HitType.FiveInColumn, order[0].hitType);
            Assert.Equal(new uint[] { 1, 2 }, new[] { order[1].startY, order[1].startX });
            Assert.Equal(new uint[] { 1, 4 }, new[] { order[2].startY, order[2].startX });
            Assert.Equal(3u, order[3].startY);

            // Two buttons of one shape: a fixed order either way, and a key equal to itself.
            MatrixHitShape shape = new MatrixHitShape(HitType.ThreeInRow, 2, 1, 4, 1);
            IComparable left = new MatrixHitButton(new ButtonItem { X = 2, Y = 1 }, shape);
            IComparable right = new MatrixHitButton(new ButtonItem { X = 3, Y = 1 }, shape);
            // SortedList needs CompareTo to be antisymmetric and reflexive to place and find keys.
            Assert.Equal(-left.CompareTo(right), right.CompareTo(left));
            Assert.Equal(0, left.CompareTo(left));
        }

        [Fact]
        public void TheTimeBarTakesAMinimumBelowItsMaximum()
        {
            ButtonsLevelTimeProgressBar bar = new ButtonsLevelTimeProgressBar();
            bar.Maximum = 90;
            bar.Minimum = 30;
            // Raising the minimum above the value pulls the value up to 30.
            Assert.Equal(30, bar.Minimum);
            Assert.Equal(30, bar.Value);
            bar.Minimum = 120;
            // A minimum of 120, above the maximum of 90, raises the maximum to match.
            Assert.Equal(new[] { 120, 120 }, new[] { bar.Minimum, bar.Maximum });
        }

        [Fact]
        public void AnEnabledLogIsWrittenInTheLogFolderBesideTheProgram()
        {
            ButtonsLog log = new ButtonsLog();
            log.Enabled = true;
            // A folder it can't make is only reported in a message box.
            Assert.Empty(Board.Answering(f => DialogResult.OK, log.Open));
            // A unique line proves this run wrote it, not an older log.
            string line = "log line " + Guid.NewGuid();
            log.AddString(line);
            log.Close();

            DateTime now = DateTime.Now;
            // The file is named year_month_day__buttons.txt with unpadded numbers, in a log folder
            // beside ts.dat.
            string file = Path.Combine(Path.GetDirectoryName(Board.ScoresFile), "log", now.Year + "_" + now.Month + "_" + now.Day + "__buttons.txt");
            Assert.Contains(line, File.ReadAllText(file));
        }

        [Fact]
        public void ADropButtonFallsInAStraightLineWhileAScoredOneStays()
        {
            DropButton drop = new DropButton();
            drop.Startrect = new Rectangle(0, 0, 10, 10);
            drop.EndRect = new Rectangle(0, 40, 10, 10);
            // The button falls from y 0 to y 40 between time 100 and time 300.
            drop.SetDurations(100, 300);

            Assert.Equal(0, drop.GetRect(50).Y);
            // It is still at 0 at time 50. At time 200 it has covered (200 − 100) / (300 − 100) of
            // 40, which is 20.
            Assert.Equal(20, drop.GetRect(200).Y);
            Assert.False(drop.IsDropped);
            Assert.Equal(40, drop.GetRect(300).Y);
            Assert.True(drop.IsDropped);

            drop.IsScore = true;
            // A scored button stays at its start rectangle whatever the time.
            Assert.Equal(0, drop.GetRect(200).Y);
        }
    }
}
