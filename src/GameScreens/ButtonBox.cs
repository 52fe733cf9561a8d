/*
 * Plain data holder pairing a texture, source and destination rectangles, tint and text position
 * with two integers and a button kind.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace Bash.GameScreens
{
    public class ButtonBox
    {
        public Texture2D Texture;
        public Rectangle SourceRect;
        public Color Color;
        public Rectangle DestRect;
        public Vector2 Textpos;
        public int Value;
        public int ExtraValue;
        public ButtonBoxType ButtonBoxType;
        
    }
}
