/*
 * Draws text from a one-row strip texture whose equal-width glyphs follow the order of the
 * characters string. Each glyph's source rectangle starts at its index times that width.
 */
using System;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework;


namespace Bash.Utils
{
    class BitmapFontHelper
    {
        private Texture2D m_FontBitmap;
        private String m_Characters;
        private int m_CharacterSize;
        
        public BitmapFontHelper(string characters, Texture2D fontBitmap)
        {
            this.m_FontBitmap = fontBitmap;
            this.m_Characters = characters;
            // Integer division: a 320-pixel strip with 32 characters gives 10-pixel glyphs.
            m_CharacterSize = m_FontBitmap.Width / m_Characters.Length;
        }

        public void DrawLeftToRight(string text, float x, float y, int spacing, SpriteBatch batch) 
        {
            this.DrawLeftToRight(text, x, y, spacing, batch, Color.White);
        }
    
        public void DrawLeftToRight(string text, float x, float y, int spacing, SpriteBatch batch, Color color) 
        {
            int step = 0;
            foreach (char character in text.ToCharArray())
            {
                // step rises before drawing, so the first glyph lands at x + size + spacing; with
                // 10-pixel glyphs and spacing 2, that is x + 12.
                step++;
                // A character not in the set gives -1, so its source rectangle starts one glyph
                // left of the strip.
                int charIndex = m_Characters.IndexOf(character);
                batch.Draw(m_FontBitmap, new Vector2(x + step * (m_CharacterSize + spacing), y),
                        new Rectangle(charIndex * m_CharacterSize, 0, m_CharacterSize, m_FontBitmap.Height), color);
            }
        }

        public void DrawRightToLeft(string text, float x, float y, int spacing, SpriteBatch batch) 
        {
            this.DrawRightToLeft(text, x, y, spacing, batch, Color.White);
        }
        
        public void DrawRightToLeft(string text, float x, float y, int spacing, SpriteBatch batch, Color color) 
        {
            int step = 0;
            // Walks from the last character back, so the text ends at x. Size and spacing are each
            // scaled by SCALE_FACTOR_WIDTH and truncated: 10 and 2 at 1.5 give 15 + 3 = 18 pixels
            // per glyph.
            for (int i = text.Length; i > 0; i--)
            {
                step++;
                int charIndex = m_Characters.IndexOf(text.ToCharArray()[i-1]);
                batch.Draw(m_FontBitmap, new Vector2(x + step * ((int)(m_CharacterSize * Main.SCALE_FACTOR_WIDTH) + (int)(spacing * Main.SCALE_FACTOR_WIDTH)) * -1, y),
                        new Rectangle(charIndex * m_CharacterSize, 0, m_CharacterSize, m_FontBitmap.Height), color, 0.0f, new Vector2(0f, 0f), Main.SCALE_FACTOR_WIDTH, SpriteEffects.None, 0.0f);
            }
        }
    }
}
