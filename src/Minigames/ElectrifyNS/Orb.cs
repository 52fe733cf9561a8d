/*
 * Represents one falling orb in the Electrify minigame, showing an A, B, X or Y sprite chosen by
 * its column. Update moves it down until FadeIn or FadeOut is called. A fade-in always runs into a
 * fade-out, and once the fade-out finishes MayOrbBeKilled returns true. Draw renders it with
 * additive blending, using the alpha as transparency.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using SpriteSheetRuntime;


namespace Bash.Minigames.ElectrifyNS
{
public class Orb
    {
        private const int ORB_HEIGHT = 128;
        private const int FADE_IN_SPEED = 10;
        private const int FADE_OUT_SPEED = 30;

        private int m_X;
        private int m_Y;

        private OrbType m_Type;

        /// <summary>
        /// Starts partly transparent at 150; fades change it in steps scaled by frame time.
        /// </summary>
        private byte m_Alpha = 150;
        private int m_MoveSpeed = 2;
        private bool m_HasPassedHotzone;
        private bool m_FadeMeIn;
        private bool m_FadeMeOut;
        private bool m_OrbMayBeDestroyed;
        private bool m_IsFading;

        private SpriteSheet m_SpriteSheet;
        private Rectangle m_XBoxRect;


        public bool IsFading
        {
            get { return m_IsFading; }
            set { m_IsFading = value; }
        }

        public bool PassedHotzone
        {
            get { return m_HasPassedHotzone; }
            set { m_HasPassedHotzone = value; }
        }

        public Orb(int column, int x, int y, ContentManager content, int moveSpeed)
        {
            m_Type = GetTypeFromColumn(column);
            m_X = x;
            m_Y = y;
            m_MoveSpeed = moveSpeed;
            Init(content);

        }

        /// <summary>
        /// Columns 1 to 4 map to A, B, X and Y; any other column falls back to XBOX_A.
        /// </summary>
        private static OrbType GetTypeFromColumn(int column)
        {
            OrbType type = OrbType.XBOX_A;
            switch (column)
            {
                case 1:
                    type = OrbType.XBOX_A;
                    break;
                case 2:
                    type = OrbType.XBOX_B;
                    break;
                case 3:
                    type = OrbType.XBOX_X;
                    break;
                case 4:
                    type = OrbType.XBOX_Y;
                    break;
            }

            return type;
        }

        private void Init(ContentManager content)
        {
            m_SpriteSheet = content.Load<SpriteSheet>(@"Minigames/Electrify/SpriteSheet");
            switch (m_Type)
            {
                case OrbType.XBOX_A:
                    m_XBoxRect = m_SpriteSheet.SourceRectangle("orb-xbox-a");
                    break;
                case OrbType.XBOX_B:
                    m_XBoxRect = m_SpriteSheet.SourceRectangle("orb-xbox-b"); break;
                case OrbType.XBOX_Y:
                    m_XBoxRect = m_SpriteSheet.SourceRectangle("orb-xbox-y");
                    break;
                case OrbType.XBOX_X:
                    m_XBoxRect = m_SpriteSheet.SourceRectangle("orb-xbox-x");
                    break;
            }
        }

        public void Update(GameTime gameTime)
        {
            // The frame's Milliseconds divided by 15 scales every step: a 16 ms frame gives 1.07,
            // so speed 2 moves 2 pixels after truncation.
            float elapsedInMS = gameTime.ElapsedGameTime.Milliseconds/15f;
            
            // The orb stops moving while either fade is active.
            if(!m_FadeMeIn && !m_FadeMeOut)
                m_Y += (int)(m_MoveSpeed*elapsedInMS);
            
            if (m_FadeMeIn)
            {
                m_Alpha += (byte)(FADE_IN_SPEED * elapsedInMS);
                // Fade-in ends once alpha is within one step of 255 and hands over to fade-out in
                // the same call; at step 10 that means alpha 245 or more.
                if (m_Alpha >= (byte)255 - (byte)(FADE_IN_SPEED * elapsedInMS))
                {
                    m_FadeMeIn = false;
                    m_FadeMeOut = true;
                }
            }
            if (m_FadeMeOut)
            {
                m_Alpha -= (byte)(FADE_OUT_SPEED * elapsedInMS);
                // Fade-out ends within one step of zero: at a 16 ms frame the step is 32, so any
                // alpha up to 32 marks the orb for removal and clears IsFading.
                if (m_Alpha <= (byte) (FADE_OUT_SPEED*elapsedInMS))
                {
                    m_OrbMayBeDestroyed = true;
                    IsFading = false;
                }
            }
        }


        public void Draw(SpriteBatch batch)
        {
            // Each orb opens and closes its own additive batch.
            batch.Begin(SpriteBlendMode.Additive, SpriteSortMode.Texture, SaveStateMode.None);
            // The orb is centered horizontally on m_X using the scaled width, with its top edge at
            // m_Y.
            batch.Draw(m_SpriteSheet.Texture, new Rectangle(
                (int)(m_X - (m_XBoxRect.Width/2)*Main.SCALE_FACTOR_WIDTH), m_Y,
                (int)(m_XBoxRect.Width*Main.SCALE_FACTOR_WIDTH), (int)(m_XBoxRect.Height*Main.SCALE_FACTOR_HEIGHT)),
                       m_XBoxRect, new Color(255, 255, 255, m_Alpha));
            batch.End();
        }

        public Point GetPosition()
        {
            // Returns the center, which is m_X and m_Y plus half the scaled height.
            return new Point
                       {
                           X = m_X,
                           Y = m_Y + (int)(m_XBoxRect.Height*Main.SCALE_FACTOR_HEIGHT/2f)
                       };
        }

        public OrbType GetOrbType()
        {
            return m_Type;
        }

        public bool MayOrbBeKilled()
        {
            return m_OrbMayBeDestroyed;
        }

        public void FadeIn()
        {
            IsFading = true;
            m_FadeMeIn = true;
        }

        public void FadeOut()
        {
            IsFading = true;
            m_FadeMeOut = true;
        }

    }
}
