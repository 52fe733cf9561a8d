using Bash.Utils;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;

namespace Bash {
    static class Program {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        static void Main() {
            // Disposing the game releases its graphics and content resources when Run returns
            // after the window closes.
            using (Main game = new Main()) game.Run();
        }
    }
}
