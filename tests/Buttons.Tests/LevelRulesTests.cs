/*
 * Checks the level rules of ButtonsGameLevel on its own, with no board: what SetNext changes from
 * one level to the next, how UpdateScore prices shapes and doubles each further one, what the
 * unused-weapon and unused-time bonuses add, and which single LevelEnded result comes out when
 * ends held back by EndEnabled are released. Each test builds a fresh level, and each calls
 * SetNext before it scores, adds bonuses or ends the level.
 */
using System.Collections.Generic;
using System.Linq;
using Xunit;

namespace Buttons.Tests
{
    public class LevelRulesTests
    {
        [Fact]
        public void SetNextRaisesTheTargetAddsAColourAtLevelFiveAndClearsTheScoreOnlyAtLevelOne()
        {
            ButtonsGameLevel level = new ButtonsGameLevel();
            List<uint> targets = new List<uint>(), colours = new List<uint>();
            // Set before the first SetNext so the clearing can be seen. The 500 set after level
            // one must then survive levels two to five.
            level.game_score = 100;
            for (int i = 0; i < 5; i++)
            {
                level.SetNext();
                targets.Add(level.buttons_to_score);
                colours.Add(level.TypesCount);
                if (i == 0)
                {
                    Assert.Equal(0, level.game_score);
                    level.game_score = 500;
                }
            }

            // Targets rise by 5 for levels two and three, then by 3. The colour count stays at 6
            // until the fifth level, where it becomes 7.
            Assert.Equal(new uint[] { 60, 65, 70, 73, 76 }, targets);
            Assert.Equal(new uint[] { 6, 6, 6, 6, 7 }, colours);
            Assert.Equal(500, level.game_score);
        }

        [Theory]
        [InlineData(HitType.ThreeInColumn, 100u)]
        [InlineData(HitType.FourInRow, 300u)]
        [InlineData(HitType.Angle3, 600u)]
        [InlineData(HitType.FiveInColumn, 600u)]
        [InlineData(HitType.Bomb, 100u)]
        [InlineData(HitType.SwapAll, 0u)]
        public void EachShapeScoresPerButtonAndEveryFurtherShapeDoubles(HitType type, uint perButton)
        {
            ButtonsGameLevel level = new ButtonsGameLevel();
            level.SetNext();
            // These are two identical shapes of 3 buttons each. The second is priced at double the
            // first. For example, FourInRow gives 900, then 1800, and a level score of 2700.
            MatrixHitShape first = new MatrixHitShape(type, 0, 0, 0, 0), second = new MatrixHitShape(type, 0, 0, 0, 0);
            first.scored_buttons = second.scored_buttons = 3;

            level.UpdateScore(first);
            level.UpdateScore(second);

            Assert.Equal(perButton * 3, first.shape_score);
            Assert.Equal(perButton * 2 * 3, second.shape_score);
            Assert.Equal(perButton * 9, level.level_score);
            // scored_buttons adds up the buttons of both shapes: 3 + 3.
            Assert.Equal(6u, level.scored_buttons);
        }

        [Fact]
        public void UnusedWeaponsAndWholeSecondsLeftAddBonusesByLevel()
        {
            ButtonsGameLevel level = new ButtonsGameLevel();
            level.SetNext();
            // The second call puts the level on level two, whose bonus amounts are asserted below.
            level.SetNext();

            level.AddUnusedWeaponsBonus(WeaponType.Swap);
            level.AddUnusedWeaponsBonus(WeaponType.Bomb);
            level.AddUnusedWeaponsBonus(WeaponType.SwapAll);
            // With 60500 elapsed the asserted time bonus is 29000. At 90001 it is 0.
            level.overpast_time = 60500;
            level.AddUnusedTimeBonus();

            // At this level the bonuses are Swap 2000, Bomb 4000 and SwapAll 4000, plus the time
            // bonus. The next assert shows that the bonuses also reach game_score.
            Assert.Equal(2000 + 4000 + 4000 + 29000, level.level_score);
            Assert.Equal(level.level_score, level.game_score);
            level.overpast_time = 90001;
            Assert.Equal(0u, level.GetUnusedTimeBonus());
        }

        [Theory]
        [InlineData(true, true, LevelEndedEventArgs.LevelResult.Submitted)]
        [InlineData(false, true, LevelEndedEventArgs.LevelResult.TimeExpired)]
        [InlineData(false, false, LevelEndedEventArgs.LevelResult.OutOfCombinations)]
        public void HeldEndsAreRaisedOnceWonBeforeTimeOverBeforeNoCombinations(bool won, bool timeOver, LevelEndedEventArgs.LevelResult result)
        {
            ButtonsGameLevel level = new ButtonsGameLevel();
            level.SetNext();
            List<LevelEndedEventArgs.LevelResult> ended = new List<LevelEndedEventArgs.LevelResult>();
            level.LevelEnded += delegate(object s, LevelEndedEventArgs e) { ended.Add(e.result); };
            // While this is false, ends are held, so none of the conditions set below may raise
            // LevelEnded yet.
            level.EndEnabled = false;
            if (timeOver)
            {
                // A level_time of 1 lets the started level run out during the pump while its end
                // stays held.
                level.level_time = 1;
                level.Start();
                Board.Pump(500);
            }
            level.OutOfCombinations = true;
            if (won)
                level.scored_buttons = 60;

            Assert.Empty(ended);
            level.EndEnabled = true;
            // Setting it true a second time must raise no second event. Single fails on zero
            // events or on two.
            level.EndEnabled = true;

            // With all three conditions true the result is Submitted, so a win ranks before time
            // over, and time over ranks before no combinations.
            Assert.Equal(result, ended.Single());
            // Stops the level, which the time-over case started.
            level.Stop();
        }
    }
}
