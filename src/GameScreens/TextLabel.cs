using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace Bash.GameScreens
{
    /// <summary>
    /// Questa classe serve per scrivere delle stringhe a schermo.
    /// </summary>
    public class TextLabel
    {
        #region Fields
        /// <summary>
        /// All fields are public and set by the caller. Nothing here draws the label.
        /// </summary>
        public string Text;                 // Stringa da disegnare a schermo.
        public Vector2 Position;            // Punto in cui va disegnata.
        public Color Color;                 // Colore del testo.
        public SpriteFont Font;             // Font da utilizzare.
        #endregion
    }
}
