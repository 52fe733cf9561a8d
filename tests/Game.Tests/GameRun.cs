using System;
using Bash;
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
        public readonly Main Game = new Main();

        public GameRun()
        {
            Game.Tick();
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
