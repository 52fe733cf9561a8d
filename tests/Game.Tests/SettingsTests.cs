/*
 * Writes settings.ini at GameRun.SettingsFile and checks the values that Settings holds once Main
 * has read it, then checks the reader and writer against each other. The first test checks how
 * each value is parsed. The second deletes the file, checks the defaults, and then sends one
 * changed key through IniWriter.Save and IniReader.Load. Both tests use the same file on disk, so
 * each one writes or deletes it before it reads.
 */
using System.IO;
using Bash.Utils;
using Microsoft.Xna.Framework.Input;
using Xunit;

namespace Bash.Tests
{
    /// <summary>settings.ini as IniReader reads it when Main is made.</summary>
    public class SettingsTests
    {
        [Fact]
        public void MainReadsSettingsWithTheReadersRules()
        {
            // Each value here probes one rule: a height of x, a brightness of 5, a sensitivity of
            // 150, an upper-case TRUE and a line ending in \r. The asserts below give what Main
            // makes of each.
            File.WriteAllText(GameRun.SettingsFile, "[screen]\nscreen_width = 800\nscreen_height = x\nfullscreen = false\n"
                + "brightness = 5\n[quality]\nshadows = off\n[keys]\nforward = 90\naction = 71\r\n"
                + "[other]\nmouse_sensitivity = 150\ninvert_y_axis = TRUE\ninvert_x_axis = true\n");
            using (new Main())
            {
                Assert.Equal(800, Settings.SCREEN_WIDTH);
                // The height x is not a number, so 768 is what Main is left with.
                Assert.Equal(768, Settings.SCREEN_HEIGHT);
                Assert.False(Settings.FULLSCREEN);
                // The brightness of 5 in the file comes out as 10.
                Assert.Equal(10, Settings.BRIGHTNESS);
                Assert.False(Settings.SHADOWS_ON);
                Assert.Equal(QualitySetting.MEDIUM, Settings.Quality);
                // forward = 90 is read as a Keys number, and 90 is Keys.Z.
                Assert.Equal(Keys.Z, Settings.KeyForward);
                // A line ending in \r does not parse and keeps the old value.
                Assert.Equal(Keys.F, Settings.KeyAction);
                // The sensitivity of 150 in the file comes out as 100.
                Assert.Equal(100, Settings.MOUSE_SENSITIVITY);
                // TRUE in capitals does not count as true, while the lower-case true on the next
                // line does.
                Assert.False(Settings.INVERT_Y_AXIS);
                Assert.True(Settings.INVERT_X_AXIS);
            }
        }

        [Fact]
        public void MissingFileKeepsDefaultsAndSaveWritesThemBack()
        {
            // With no file, Load leaves the built-in defaults: a sensitivity of 70 and W for
            // forward.
            File.Delete(GameRun.SettingsFile);
            IniReader.Load();
            Assert.Equal(70, Settings.MOUSE_SENSITIVITY);
            Assert.Equal(Keys.W, Settings.KeyForward);

            Settings.KeyJump = Keys.J;
            Settings.SHADOWS_ON = false;
            IniWriter.Save();
            // KeyJump is set back to Space before Load, so a J after the load can only have come
            // from the saved file.
            Settings.KeyJump = Keys.Space;
            IniReader.Load();
            Assert.Equal(Keys.J, Settings.KeyJump);
            // Shadows are written as the word off, on a line ending in \n.
            Assert.Contains("shadows = off\n", File.ReadAllText(GameRun.SettingsFile));
        }
    }
}
