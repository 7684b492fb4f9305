/*
 * Checks the Matrix game rules on boards from Board.NewMatrix, where every cell starts with a
 * value of its own and the tests paint colour 0 into chosen cells to build shapes. HitCheckTests
 * ask HitCheck which shape a cell belongs to. SelectButtonTests drive SelectButton and
 * ActivateWeapon to see swaps, selections, weapons granted and used up, and the
 * out-of-combinations end. UpdateMatrixTests check where the cells of each cleared shape's columns
 * land. Larger y is higher up: a cleared cell takes the value from a larger y, and new colours
 * below 6 come in at the top of the column, up to row 15.
 */
using System.Collections.Generic;
using System.Linq;
using Xunit;

namespace Buttons.Tests
{
    /// <summary>
    /// Matrix rules on a board of values of their own (Board.Unique), with colour 0 drawn in.
    /// </summary>
    public class HitCheckTests
    {
        /// <summary>
        /// Looks for a shape from the item at (x, y).
        /// </summary>
        private static MatrixHitShape Check(Matrix m, uint x, uint y)
        {
            return m.HitCheck(m.GetButtonItem(x, y));
        }

        /// <summary>
        /// Gives the corners of a shape in the order startX, startY, endX, endY.
        /// </summary>
        private static uint[] Span(MatrixHitShape s)
        {
            return new[] { s.startX, s.startY, s.endX, s.endY };
        }

        [Theory]
        [InlineData(3u, false, HitType.ThreeInRow)]
        [InlineData(4u, false, HitType.FourInRow)]
        [InlineData(5u, false, HitType.FiveInRow)]
        [InlineData(6u, false, HitType.FiveInRow)]
        [InlineData(3u, true, HitType.ThreeInColumn)]
        [InlineData(4u, true, HitType.FourInColumn)]
        [InlineData(5u, true, HitType.FiveInColumn)]
        [InlineData(6u, true, HitType.FiveInColumn)]
        public void LinesOfThreeToFiveAndLongerOnesClippedToFive(uint length, bool column, HitType type)
        {
            ButtonsGameLevel level;
            Matrix m = Board.NewMatrix(out level);
            // Paints colour 0 along row 2 from x 1 to length, or down column 2 from y 1 to length.
            for (uint i = 1; i <= length; i++)
                Board.Set(m, 0, column ? 2 : i, column ? i : 2);

            MatrixHitShape s = Check(m, column ? 2u : 1u, column ? 1u : 2u);

            // A run of 6 still reports a five and ends at 5. For a row, the span is {1, 2, 5, 2}.
            uint end = System.Math.Min(length, 5);
            Assert.Equal(type, s.hitType);
            Assert.Equal(column ? new uint[] { 2, 1, 2, end } : new uint[] { 1, 2, end, 2 }, Span(s));
        }

        [Fact]
        public void ACrossIsFoundFromItsCentreOverItsLines()
        {
            ButtonsGameLevel level;
            Matrix m = Board.NewMatrix(out level);
            // Paints the centre (3,3) and its four neighbours. The span is the 3 by 3 box from
            // (2,2) to (4,4), and the origin is the centre.
            Board.Set(m, 0, 3, 3, 2, 3, 4, 3, 3, 2, 3, 4);

            MatrixHitShape s = Check(m, 3, 3);

            Assert.Equal(HitType.Cross3, s.hitType);
            Assert.Equal(new uint[] { 2, 2, 4, 4 }, Span(s));
            Assert.Equal(new uint[] { 3, 3 }, new[] { s.originX, s.originY });
        }

        [Theory]
        [InlineData(1, 1, ShapeOrientation.BottomLeft)]
        [InlineData(1, -1, ShapeOrientation.TopLeft)]
        [InlineData(-1, 1, ShapeOrientation.BottomRight)]
        [InlineData(-1, -1, ShapeOrientation.TopRight)]
        public void AnAngleIsFoundFromItsCornerWithItsOrientation(int dx, int dy, ShapeOrientation orientation)
        {
            ButtonsGameLevel level;
            Matrix m = Board.NewMatrix(out level);
            // Paints the corner (3,3), two cells along x in the direction of dx, and two along y
            // in the direction of dy. The four sign pairs map to the four orientations.
            Board.Set(m, 0, 3, 3, (uint)(3 + dx), 3, (uint)(3 + 2 * dx), 3, 3, (uint)(3 + dy), 3, (uint)(3 + 2 * dy));

            MatrixHitShape s = Check(m, 3, 3);

            Assert.Equal(HitType.Angle3, s.hitType);
            Assert.Equal(orientation, s.orientation);
            Assert.Equal(new uint[] { 3, 3 }, new[] { s.originX, s.originY });
        }

        [Fact]
        public void ALowerShapeFoundLaterDoesNotReplaceAHigherOne()
        {
            ButtonsGameLevel level;
            Matrix m = Board.NewMatrix(out level);
            // Paints a four-long row from (1,2), plus (1,3) and (1,4). These give a three-long
            // column from the same cell and, together with the row, an angle cornered there. The
            // check must still report the four-row with its full span.
            Board.Set(m, 0, 1, 2, 2, 2, 3, 2, 4, 2, 1, 3, 1, 4);

            MatrixHitShape s = Check(m, 1, 2);

            Assert.Equal(HitType.FourInRow, s.hitType);
            Assert.Equal(new uint[] { 1, 2, 4, 2 }, Span(s));
        }

        [Fact]
        public void ReserveRowsNeverMatch()
        {
            ButtonsGameLevel level;
            Matrix m = Board.NewMatrix(out level);
            // (2,6), (2,7) and (2,8) share colour 0, yet neither of the first two finds a shape,
            // so the cell in row 8 does not join them.
            Board.Set(m, 0, 2, 6, 2, 7, 2, 8);

            Assert.Equal(HitType.Nothing, Check(m, 2, 6).hitType);
            Assert.Equal(HitType.Nothing, Check(m, 2, 7).hitType);
        }
    }

    public class SelectButtonTests
    {
        /// <summary>
        /// The value a fresh board is expected to hold at (x, y). y steps by 8, so the value is
        /// distinct for every x below 8. For example, U(2,2) is 118.
        /// </summary>
        private static uint U(uint x, uint y)
        {
            return 100 + x + 8 * y;
        }

        [Fact]
        public void ANeighbourSwapThatFormsNothingIsUndoneAndTheSecondStaysSelected()
        {
            ButtonsGameLevel level;
            Matrix m = Board.NewMatrix(out level);

            // These neighbours hold different values, so the swap forms nothing and is put back.
            m.SelectButton(2, 2);
            m.SelectButton(3, 2);

            Assert.Equal(U(2, 2), Board.At(m, 2, 2));
            Assert.Equal(U(3, 2), Board.At(m, 3, 2));
            Assert.False(m.GetButtonItem(2, 2).Selected);
            Assert.True(m.GetButtonItem(3, 2).Selected);
        }

        [Fact]
        public void ANonNeighbourBecomesTheNewSelection()
        {
            ButtonsGameLevel level;
            Matrix m = Board.NewMatrix(out level);

            m.SelectButton(2, 2);
            // (5,5) is not next to (2,2), so no swap is tried.
            m.SelectButton(5, 5);

            Assert.Equal(U(5, 5), Board.At(m, 5, 5));
            Assert.False(m.GetButtonItem(2, 2).Selected);
            Assert.True(m.GetButtonItem(5, 5).Selected);
        }

        [Fact]
        public void ASecondTapDeselects()
        {
            ButtonsGameLevel level;
            Matrix m = Board.NewMatrix(out level);

            // SelectButton returns true when a tap leaves the cell selected and false when it
            // clears it.
            Assert.True(m.SelectButton(2, 2));
            Assert.False(m.SelectButton(2, 2));
            Assert.False(m.GetButtonItem(2, 2).Selected);
        }

        /// <summary>
        /// Cell lists are x, y pairs painted colour 0. In the first two cases, swapping (2,1) into
        /// (2,0) completes a row of four or a row of five in row 0. In the third, moving (3,0) to
        /// (2,0) makes (2,0) the corner of an angle with (0,0), (1,0) and (2,1), (2,2).
        /// </summary>
        [Theory]
        [InlineData(new uint[] { 0, 0, 1, 0, 3, 0, 2, 1 }, 2u, 1u, 2u, 0u, WeaponType.Swap)]
        [InlineData(new uint[] { 0, 0, 1, 0, 3, 0, 4, 0, 2, 1 }, 2u, 1u, 2u, 0u, WeaponType.Bomb)]
        [InlineData(new uint[] { 0, 0, 1, 0, 2, 1, 2, 2, 3, 0 }, 3u, 0u, 2u, 0u, WeaponType.SwapAll)]
        public void FourFiveAndAngleShapesGrantSwapBombAndSwapAll(uint[] cells, uint x1, uint y1, uint x2, uint y2, WeaponType weapon)
        {
            ButtonsGameLevel level;
            Matrix m = Board.NewMatrix(out level);
            List<WeaponType> added = new List<WeaponType>();
            m.WeaponAdded += delegate(object s, MatrixWeaponEventArgs e) { added.Add(e.weapon_type); };
            Board.Set(m, 0, cells);

            m.SelectButton(x1, y1);
            m.SelectButton(x2, y2);

            // Exactly one weapon is announced, and exactly one is held.
            Assert.Equal(weapon, added.Single());
            Assert.Equal(weapon, m.weapons.Single().weaponType);
        }

        [Fact]
        public void AFreeSwapSwapsNonNeighboursEvenForNothingAndIsUsedUp()
        {
            ButtonsGameLevel level;
            Matrix m = Board.NewMatrix(out level);
            m.weapons.Add(new ButtonsWeapon(WeaponType.Swap));
            // Activation succeeds with a Swap weapon held.
            Assert.True(m.ActivateWeapon(WeaponType.Swap, true));

            m.SelectButton(0, 0);
            // These cells are far apart and hold unrelated values, yet they are swapped even
            // though nothing forms.
            m.SelectButton(5, 5);

            Assert.Equal(U(5, 5), Board.At(m, 0, 0));
            Assert.Equal(U(0, 0), Board.At(m, 5, 5));
            Assert.False(m.GetButtonItem(5, 5).Selected);
            // The weapon is gone after one swap.
            Assert.Empty(m.weapons);
        }

        [Fact]
        public void ABombClearsEveryVisibleButtonOfThePickedColour()
        {
            ButtonsGameLevel level;
            Matrix m = Board.NewMatrix(out level);
            // Colour 0 sits at (1,1), (4,2) and (6,7), each in a column of its own.
            Board.Set(m, 0, 1, 1, 4, 2, 6, 7);
            m.weapons.Add(new ButtonsWeapon(WeaponType.Bomb));
            m.ActivateWeapon(WeaponType.Bomb, true);

            m.SelectButton(4, 2);

            Assert.Equal(3u, level.scored_buttons);
            // 3 buttons at the Bomb rate of 100 each, as the level tests price it.
            Assert.Equal(300, level.game_score);
            // Each column drops by one over its cleared cell. The cell below keeps its value, and
            // the cleared cell takes the value from y + 1: (1,1) now holds U(1,2), which is 117.
            // (6,7) in row 7 is cleared along with the other two.
            Assert.Equal(new uint[] { U(1, 0), U(1, 2), U(4, 1), U(4, 3), U(6, 6), U(6, 8) },
                new[] { Board.At(m, 1, 0), Board.At(m, 1, 1), Board.At(m, 4, 1), Board.At(m, 4, 2), Board.At(m, 6, 6), Board.At(m, 6, 7) });
            Assert.Empty(m.weapons);
        }

        [Fact]
        public void SwapAllRollsTheWholeBoardAnewWithNoShapeAndClearsTheSelection()
        {
            ButtonsGameLevel level;
            Matrix m = Board.NewMatrix(out level);
            List<HitType> hits = new List<HitType>();
            m.ShapeHit += delegate(object s, MatrixShapeHitEventArgs e) { hits.Add(e.shape.hitType); };
            m.weapons.Add(new ButtonsWeapon(WeaponType.SwapAll));
            m.ActivateWeapon(WeaponType.SwapAll, true);

            m.SelectButton(3, 3);

            // The reroll is reported as a single SwapAll shape.
            Assert.Equal(HitType.SwapAll, hits.Single());
            for (uint y = 0; y < m.RowsTotal; y++)
                for (uint x = 0; x < m.Columns; x++)
                {
                    // No U value survives: every cell, the upper rows included, now holds a colour
                    // below 6.
                    Assert.True(Board.At(m, x, y) < 6);
                    Assert.False(m.GetButtonItem(x, y).Selected);
                    // Only rows below m.Rows are checked for shapes.
                    if (y < m.Rows)
                        Assert.Equal(HitType.Nothing, m.HitCheck(m.GetButtonItem(x, y)).hitType);
                }
            Assert.Empty(m.weapons);
        }

        [Theory]
        [InlineData(false, true)]
        [InlineData(true, false)]
        public void ABoardLeftWithNoMoveAndNoWeaponIsReportedOutOfCombinations(bool weaponHeld, bool reported)
        {
            ButtonsGameLevel level;
            Matrix m = Board.NewMatrix(out level);
            List<LevelEndedEventArgs.LevelResult> ended = new List<LevelEndedEventArgs.LevelResult>();
            level.LevelEnded += delegate(object s, LevelEndedEventArgs e) { ended.Add(e.result); };
            if (weaponHeld)
                m.weapons.Add(new ButtonsWeapon(WeaponType.Bomb));
            // Swapping (2,1) into (2,0) completes a row of three. Every other cell keeps a value
            // of its own, so no further move is left.
            Board.Set(m, 0, 0, 0, 1, 0, 2, 1);

            m.SelectButton(2, 1);
            m.SelectButton(2, 0);

            Assert.Equal(3u, level.scored_buttons);
            // A held weapon still counts as a way to go on, so the board is reported here only
            // when no weapon is held.
            Assert.Equal(reported, level.OutOfCombinations);
            Assert.Equal(reported ? 1 : 0, ended.Count(r => r == LevelEndedEventArgs.LevelResult.OutOfCombinations));
        }
    }

    /// <summary>
    /// How each shape drops the columns above it; U(x, y) is the value a cell had before.
    /// </summary>
    public class UpdateMatrixTests
    {
        /// <summary>
        /// Same per-cell values as SelectButtonTests.U.
        /// </summary>
        private static uint U(uint x, uint y)
        {
            return 100 + x + 8 * y;
        }

        /// <summary>
        /// Reads the values at the given x, y pairs, in order.
        /// </summary>
        private static uint[] Cells(Matrix m, params uint[] cells)
        {
            uint[] values = new uint[cells.Length / 2];
            for (int i = 0; i < values.Length; i++)
                values[i] = Board.At(m, cells[2 * i], cells[2 * i + 1]);
            return values;
        }

        [Fact]
        public void ARowDropsItsColumnsByOneAndRefillsTheirTopCell()
        {
            ButtonsGameLevel level;
            Matrix m = Board.NewMatrix(out level);
            Board.Set(m, 0, 2, 3, 3, 3, 4, 4);

            // Colour 0 moves from (4,4) into (4,3) and completes row 3 from x 2 to 4. Columns 2 to
            // 4 then shift down by one: (2,3) takes U(2,4) and (4,5) takes U(4,6). (2,2) and
            // column 5 are untouched.
            m.SelectButton(4, 4);
            m.SelectButton(4, 3);

            // (4,4) held U(4,3) after the swap.
            Assert.Equal(new[] { U(2, 2), U(2, 4), U(3, 4), U(4, 3), U(4, 6), U(4, 8), U(5, 3) },
                Cells(m, 2, 2, 2, 3, 3, 3, 4, 3, 4, 5, 4, 7, 5, 3));
            // Each dropped column gets a new colour in its top cell, row 15.
            Assert.True(Board.At(m, 3, 15) < 6);
            // A match clears the selection, so the next tap selects again.
            Assert.False(m.GetButtonItem(4, 4).Selected || m.GetButtonItem(4, 3).Selected);
            Assert.True(m.SelectButton(4, 4));
        }

        [Fact]
        public void AColumnDropsByItsLengthAndRefillsAsManyTopCells()
        {
            ButtonsGameLevel level;
            Matrix m = Board.NewMatrix(out level);
            Board.Set(m, 0, 2, 1, 2, 2, 3, 3);

            // Moving colour 0 from (3,3) to (2,3) completes column 2 from row 1 to row 3. The
            // column drops by three, so (2,1) takes U(2,4) and (2,4) takes U(2,7). (3,3) keeps the
            // swapped-in U(2,3).
            m.SelectButton(3, 3);
            m.SelectButton(2, 3);

            Assert.Equal(new[] { U(2, 0), U(2, 4), U(2, 7), U(2, 8), U(2, 3) },
                Cells(m, 2, 0, 2, 1, 2, 4, 2, 5, 3, 3));
            // Three cleared cells mean three new colours in rows 13 to 15.
            Assert.True(Cells(m, 2, 13, 2, 14, 2, 15).All(v => v < 6));
        }

        [Fact]
        public void ACrossDropsItsCentreColumnByThreeAndItsSidesByOne()
        {
            ButtonsGameLevel level;
            Matrix m = Board.NewMatrix(out level);
            // Paints the four arms of a cross around (3,3), plus a spare at (6,6) to be swapped in
            // from afar.
            Board.Set(m, 0, 2, 3, 4, 3, 3, 2, 3, 4, 6, 6);
            m.weapons.Add(new ButtonsWeapon(WeaponType.Swap));
            // The Swap weapon lets the far cell (6,6) reach the centre.
            m.ActivateWeapon(WeaponType.Swap, true);

            m.SelectButton(6, 6);
            m.SelectButton(3, 3);

            // The centre column 3 drops by three, so (3,2) takes U(3,5). Columns 2 and 4 drop by
            // one over row 3. (2,2) and (3,1) lie below the cleared cells and keep their values.
            Assert.Equal(new[] { U(2, 2), U(2, 4), U(4, 4), U(3, 1), U(3, 5), U(3, 6) },
                Cells(m, 2, 2, 2, 3, 4, 3, 3, 1, 3, 2, 3, 3));
            // The Swap is used up and the cross grants a SwapAll, leaving exactly one weapon.
            Assert.Equal(WeaponType.SwapAll, m.weapons.Single().weaponType);
        }

        [Fact]
        public void AnAngleDropsItsCornerColumnByThreeAndTheOtherTwoByOne()
        {
            ButtonsGameLevel level;
            Matrix m = Board.NewMatrix(out level);
            Board.Set(m, 0, 0, 0, 1, 0, 2, 1, 2, 2, 3, 0);

            // Moving colour 0 from (3,0) into (2,0) makes an angle cornered at (2,0). Column 2
            // drops by three, so (2,0) takes U(2,3), while columns 0 and 1 drop by one.
            m.SelectButton(3, 0);
            m.SelectButton(2, 0);

            // (3,0) held U(2,0) after the swap and is outside the angle.
            Assert.Equal(new[] { U(0, 1), U(1, 1), U(2, 3), U(2, 4), U(2, 0) },
                Cells(m, 0, 0, 1, 0, 2, 0, 2, 1, 3, 0));
        }
    }
}
