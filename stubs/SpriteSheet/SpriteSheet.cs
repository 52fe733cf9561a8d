// Stand-in for SpriteSheetRuntime: a blank placeholder sheet has a blank texture, and every name
// gives an empty rectangle.
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace SpriteSheetRuntime
{
    public class SpriteSheet
    {
        public SpriteSheet()
        {
            Texture = new Texture2D(null, 1, 1);
        }

        public Texture2D Texture { get; private set; }

        public Rectangle SourceRectangle(string spriteName)
        {
            return new Rectangle();
        }
    }
}
