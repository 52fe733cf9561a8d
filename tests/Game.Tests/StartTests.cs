/*
 * Ticks a fresh Main five times and checks that the OilRig level, the hero, his weapon and the
 * intro screen are up. It then checks that a Quit made beforehand lets Run return.
 */
using Bash.Levels;
using Bash.Managers;
using Xunit;

namespace Bash.Tests
{
    public class StartTests
    {
        [Fact]
        public void StartLoadsLevelHeroAndScreensThenQuitEndsTheLoop()
        {
            using (Main game = new Main())
            {
                for (int i = 0; i < 5; i++) game.Tick();

                Assert.IsType<OilRig>(Main.GetCurrentLevel());
                Assert.NotNull(Main.GetHero());
                Assert.NotNull(Main.GetWeapon());
                Assert.True(GameScreenManager.IsDrawing());
                Assert.Equal(GAMESCREENTYPE.INTRO, GameScreenManager.GetCurrentScreenType());

                // Quit comes before Run, so the loop ends at once and does not hold up the test.
                Main.Quit();
                // Run returns only once the loop has ended.
                game.Run();
            }
        }
    }
}
