using Xclna.Xna.Animation;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Content;
using Bash.Utils;
using Microsoft.Xna.Framework.Input;

namespace Bash.GameScreens
{
    /// <summary>
    /// Helps to check either a key or joystick button is pressed. Only one will be used but no need to look at 
    /// platform.
    /// </summary>
    public struct ButtonActionIndices
    {
        /// <summary>
        /// Each field holds the index of the input used for that direction.
        /// </summary>
        public int Left;
        public int Right;
        public int Up;
        public int Down;
    }
}
