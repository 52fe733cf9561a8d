using System;
using System.IO;
using Bash;
using Bash.Managers;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Input;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Bash.Tests
{
    /// <summary>
    /// Runs the real Main on the stand-in one frame at a time, with keys pressed through the
    /// keyboard stand-in as the window's events would.
    /// </summary>
    public sealed class GameRun : IDisposable
    {
        /// <summary>The settings the game starts each test with, as IniWriter writes them.</summary>
        public const string DefaultSettings = "[screen]\nscreen_width = 1024\nscreen_height = 768\nfullscreen = false\nbrightness = 30\n"
            + "[quality]\nshadows = medium\n[keys]\nforward = 87\nbackward = 83\nstrafe_left = 65\nstrafe_right = 68\njump = 32\naction = 70\n"
            + "[other]\nmouse_sensitivity = 70\ninvert_y_axis = false\ninvert_x_axis = false\n";

        public readonly Main Game;

        public GameRun()
        {
            File.WriteAllText(SettingsFile, DefaultSettings);
            Game = new Main();
            Game.Tick();
        }

        /// <summary>settings.ini in the save-game container, found as IniReader finds it.</summary>
        public static string SettingsFile
        {
            get
            {
                var device = Guide.EndShowStorageDeviceSelector(Guide.BeginShowStorageDeviceSelector(PlayerIndex.One, null, null));
                using (var container = device.OpenContainer("Bash")) return Path.Combine(container.Path, "settings.ini");
            }
        }

        /// <summary>The current screen, or NONE while the game itself has control.</summary>
        public GAMESCREENTYPE Screen
        {
            get { return GameScreenManager.IsDrawing() ? GameScreenManager.GetCurrentScreenType() : GAMESCREENTYPE.NONE; }
        }

        /// <summary>From the intro, past the start menu, into play.</summary>
        public void StartNewGame()
        {
            Press(Keys.Enter);
            Press(Keys.Enter);
        }

        /// <summary>Presses each key in turn, with a pause of 150 ms after each so that a screen
        /// opened by one takes the next.</summary>
        public void Type(params Keys[] keys)
        {
            foreach (Keys key in keys)
            {
                Press(key);
                Frames(9);
            }
        }

        public void Frames(int count)
        {
            for (int i = 0; i < count; i++) Game.Tick();
        }

        /// <summary>Key down for one frame, then up for one frame.</summary>
        public void Press(Keys key)
        {
            Keyboard.SetKey(key, true);
            Game.Tick();
            Keyboard.SetKey(key, false);
            Game.Tick();
        }

        public void Dispose()
        {
            foreach (Keys key in Keyboard.GetState().GetPressedKeys()) Keyboard.SetKey(key, false);
            Main.Quit();
            Game.Tick();
            Game.Dispose();
        }
    }
}
