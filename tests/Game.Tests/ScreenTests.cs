using System.IO;
using Bash.Managers;
using Bash.Utils;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Input;
using Xunit;

namespace Bash.Tests
{
    /// <summary>The menus as a player drives them: keys into the window, frames through Main.</summary>
    public class ScreenTests
    {
        [Fact]
        public void IntroEndsByItselfIntoTheStartMenuWhichWaits()
        {
            using (var run = new GameRun())
            {
                run.Frames(60);
                Assert.Equal(GAMESCREENTYPE.INTRO, run.Screen);
                // Logo fade in and out by about 6 s, then the blank video ends on its first update.
                run.Frames(400);
                Assert.Equal(GAMESCREENTYPE.START, run.Screen);
                run.Frames(120);
                Assert.Equal(GAMESCREENTYPE.START, run.Screen);
            }
        }

        [Fact]
        public void IntroSkipsToStartMenuWithPadA()
        {
            using (var run = new GameRun())
            {
                run.PressPad(Buttons.A);
                Assert.Equal(GAMESCREENTYPE.START, run.Screen);
            }
        }

        [Fact]
        public void StartMenuMovesWithWrapAroundAndConfirms()
        {
            using (var run = new GameRun())
            {
                run.Type(Keys.Space, Keys.Down, Keys.Enter);
                Assert.Equal(GAMESCREENTYPE.OPTIONS, run.Screen);
                run.Type(Keys.Escape);
                Assert.Equal(GAMESCREENTYPE.START, run.Screen);

                // Up from New Game wraps to Quit.
                run.Type(Keys.Up, Keys.Enter);
                Assert.Equal(GAMESCREENTYPE.QUITYESNO, run.Screen);
                run.Type(Keys.Enter);
                Assert.Equal(GAMESCREENTYPE.START, run.Screen);

                // Down from Quit wraps to New Game.
                run.Type(Keys.Down, Keys.Down, Keys.Down, Keys.Enter);
                Assert.Equal(GAMESCREENTYPE.NONE, run.Screen);
            }
        }

        [Fact]
        public void EscapeInPlayPausesAndEscapeResumesWithoutReopening()
        {
            using (var run = new GameRun())
            {
                run.StartNewGame();
                run.Type(Keys.Escape);
                Assert.Equal(GAMESCREENTYPE.PAUSE, run.Screen);

                // The key that closes pause is still held in play, and does not open it again.
                Keyboard.SetKey(Keys.Escape, true);
                run.Frames(5);
                Assert.Equal(GAMESCREENTYPE.NONE, run.Screen);
                Keyboard.SetKey(Keys.Escape, false);
                run.Frames(1);

                run.Type(Keys.Escape, Keys.Right, Keys.Enter);
                Assert.Equal(GAMESCREENTYPE.WEAPONS, run.Screen);
                run.Type(Keys.Escape, Keys.Down, Keys.Enter);
                Assert.Equal(GAMESCREENTYPE.OPTIONS, run.Screen);
                run.Type(Keys.Escape);
                Assert.Equal(GAMESCREENTYPE.PAUSE, run.Screen);
            }
        }

        [Fact]
        public void QuitYesEndsTheProgram()
        {
            using (var run = new GameRun())
            {
                run.Type(Keys.Enter, Keys.Up, Keys.Enter, Keys.Left, Keys.Enter);
                // The quit closed the window and ended the loop, so Run returns at once.
                Assert.Empty(System.Windows.Forms.Application.OpenForms);
                run.Game.Run();
            }
        }

        [Fact]
        public void QuitNoReturnsToPauseAndFromPadBackToPlay()
        {
            using (var run = new GameRun())
            {
                run.StartNewGame();
                run.Type(Keys.Escape, Keys.Down, Keys.Right, Keys.Enter);
                Assert.Equal(GAMESCREENTYPE.QUITYESNO, run.Screen);
                run.Type(Keys.Left, Keys.Right, Keys.Enter);
                Assert.Equal(GAMESCREENTYPE.PAUSE, run.Screen);

                // Pad Back opens it from play; No goes back to play.
                run.Type(Keys.Escape);
                Assert.Equal(GAMESCREENTYPE.NONE, run.Screen);
                run.PressPad(Buttons.Back);
                run.Frames(8);
                Assert.Equal(GAMESCREENTYPE.QUITYESNO, run.Screen);
                run.Type(Keys.Enter);
                Assert.Equal(GAMESCREENTYPE.NONE, run.Screen);
            }
        }

        [Fact]
        public void OptionsRebindKeyAndSaveSettings()
        {
            using (var run = new GameRun())
            {
                run.Type(Keys.Enter, Keys.Down, Keys.Enter);
                // Forward is the first item; Enter edits it and the next key becomes the binding.
                run.Type(Keys.Enter, Keys.Z);
                Assert.Equal(Keys.Z, Settings.KeyForward);
                Assert.Contains("forward = 90\n", File.ReadAllText(GameRun.SettingsFile));

                // Escape cancels an edit; no key is bound.
                run.Type(Keys.Enter, Keys.Escape);
                Assert.Equal(Keys.Z, Settings.KeyForward);

                // Up from forward wraps to mouse sensitivity: Right raises it by 5, Enter confirms.
                run.Type(Keys.Up, Keys.Enter, Keys.Right, Keys.Enter);
                Assert.Equal(75, Settings.MOUSE_SENSITIVITY);
                Assert.Contains("mouse_sensitivity = 75\n", File.ReadAllText(GameRun.SettingsFile));

                // Escape while editing a value goes back to the last applied one.
                run.Type(Keys.Enter, Keys.Right, Keys.Right, Keys.Escape);
                Assert.Equal(75, Settings.MOUSE_SENSITIVITY);

                // Right of sensitivity is brightness, which applies at once.
                run.Type(Keys.Right, Keys.Enter, Keys.Right, Keys.Enter);
                Assert.Equal(40, Settings.BRIGHTNESS);

                run.Type(Keys.Escape);
                Assert.Equal(GAMESCREENTYPE.START, run.Screen);
            }
        }

        [Fact]
        public void ChangedQualityShowsRestartNoticeBeforeLeaving()
        {
            using (var run = new GameRun())
            {
                run.Type(Keys.Enter, Keys.Down, Keys.Enter);
                run.Type(Keys.Right, Keys.Enter, Keys.Right, Keys.Enter);
                Assert.Equal(QualitySetting.HIGH, Settings.Quality);
                run.Type(Keys.Escape);
                Assert.Equal(GAMESCREENTYPE.OPTIONSAPPLY, run.Screen);
                run.Type(Keys.Enter);
                Assert.Equal(GAMESCREENTYPE.START, run.Screen);
            }
        }

        [Fact]
        public void WeaponsScreenEquipsTheChosenWeaponAndResumes()
        {
            using (var run = new GameRun())
            {
                run.StartNewGame();
                // Up from the Froster wraps to the Pulsator.
                run.Type(Keys.Escape, Keys.Right, Keys.Enter, Keys.Up, Keys.Enter);
                Assert.Equal(GAMESCREENTYPE.NONE, run.Screen);
                Assert.Equal(Bash.HeroNS.WeaponType.PULSATOR, Main.GetWeapon().WeaponType);

                // Enter on the locked Inflaminator slot resumes with the weapon the hero had.
                run.Type(Keys.Escape, Keys.Right, Keys.Enter, Keys.Down, Keys.Enter);
                Assert.Equal(GAMESCREENTYPE.NONE, run.Screen);
                Assert.Equal(Bash.HeroNS.WeaponType.PULSATOR, Main.GetWeapon().WeaponType);
            }
        }

        [Fact]
        public void CreditsScrollThenStartMenuAndAFreshLevel()
        {
            using (var run = new GameRun())
            {
                run.StartNewGame();
                run.Frames(30);
                Assert.NotEqual(Vector3.Zero, Main.GetHero().Position);

                // The boss intro saves at the arena.
                Bash.Levels.Level.LastSavePosition = new Vector3(165, 17, -525);
                Bash.Levels.Level.LastSaveRotation = 1;
                GameScreenManager.ShowCredits(new GameTime(System.TimeSpan.Zero, System.TimeSpan.Zero));
                run.Frames(10);
                Assert.Equal(GAMESCREENTYPE.CREDITS, run.Screen);
                // Menu keys do nothing while the credits run.
                run.Type(Keys.Escape, Keys.Enter);
                Assert.Equal(GAMESCREENTYPE.CREDITS, run.Screen);

                run.Frames(400);
                Assert.Equal(GAMESCREENTYPE.START, run.Screen);
                Assert.Equal(Vector3.Zero, Main.GetHero().Position);
                Assert.Equal(Vector3.Zero, Bash.Levels.Level.LastSavePosition);
                Assert.Equal(0, Bash.Levels.Level.LastSaveRotation);
            }
        }
    }
}
