/*
 * A menu button drawn from regions of a sprite sheet, one region for the normal state and one for
 * the hovered state, which also carries the screen type it stands for. Callers set the hovered
 * flag and call Update every frame, which advances a pulsating alpha while Pulsate(true) is on.
 * Draw uses that alpha only for the hovered image. ActionIndices and CustomAttribute are public
 * slots that the button itself never reads.
 */
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework;
using Bash.Managers;

namespace Bash.GameScreens
{
    public class ScreenButton
    {
        #region Variables

        private const int ALPHA_MIN = 100;

        protected Texture2D m_SpriteSheet;

        protected Rectangle m_NormalRect;
        protected Rectangle m_HoverRect;

        private bool m_IsHovered;

        protected Vector2 m_Position;

        private bool m_Pulsate;

        private bool m_bHasFadeIn;

        private GAMESCREENTYPE m_ScreenType;

        public ButtonActionIndices ActionIndices;

        private int m_Alpha = 255;
        private int m_FadeIncrement = 15;

        private Color m_PulsateColor = Color.White;

        private object m_CustomAttribute;

        public object CustomAttribute
        {
            get { return m_CustomAttribute; }
            set { m_CustomAttribute = value; }
        }

        #endregion

        public ScreenButton(Texture2D spriteSheet, Rectangle normalRect, Rectangle hoverRect, GAMESCREENTYPE screenType, float x, float y)
        {
            m_SpriteSheet = spriteSheet;
            
            m_Position.X = x; 
            m_Position.Y = y;

            m_HoverRect = hoverRect;
            m_NormalRect = normalRect;

            m_ScreenType = screenType;

            ActionIndices.Left = ActionIndices.Right = ActionIndices.Up = ActionIndices.Down = -1;
        }

        public void Pulsate(bool doPulse)
        {
            m_Alpha = 0;
            m_Pulsate = doPulse;
        }

        public bool IsHovered()
        {
            return m_IsHovered;
        }

        public void SetHovered(bool hovered)
        {
            m_IsHovered = hovered;
        }

        public Vector2 GetPosition()
        {
            return m_Position;
        }

        public GAMESCREENTYPE GetScreenType()
        {
            return m_ScreenType;
        }

        public virtual void Update(GameTime gameTime)
        {
            //Makes the button give the "holographic" effect.
            if (m_Pulsate)
            {
                // Alpha steps by 15 from 0 up to exactly 255, where the increment turns negative.
                // It then falls to 15, the first value at or below 20, where it turns positive
                // again, so after the first rise it cycles between 15 and 255.
                m_Alpha += m_FadeIncrement;
                if (m_Alpha >= 255)
                {
                    m_FadeIncrement *= -1;
                    m_bHasFadeIn = true;
                }

                // m_bHasFadeIn stops the low bound from flipping the direction during the first
                // rise from 0, while alpha is still below 20.
                if (m_Alpha <= 20 && m_bHasFadeIn)
                {
                    m_FadeIncrement *= -1;
                    m_bHasFadeIn = false;
                }
            }
        }

        public void Draw(SpriteBatch batch)
        {
            if (IsHovered())
            {
                // The destination size is the source region scaled by the screen factors, but the
                // position is used unscaled. Alpha is clamped into the byte range before it builds
                // the colour.
                batch.Draw(
                    m_SpriteSheet,
                    new Rectangle((int)(m_Position.X), 
                                    (int)(m_Position.Y), 
                                    (int)(m_HoverRect.Width * Main.SCALE_FACTOR_WIDTH), 
                                    (int)(m_HoverRect.Height * Main.SCALE_FACTOR_HEIGHT)),
                    m_HoverRect,
                    new Color(m_PulsateColor.R, m_PulsateColor.G, m_PulsateColor.B, (byte)MathHelper.Clamp(m_Alpha, 0, 255)));
            }
            else
            {
                batch.Draw(
                    m_SpriteSheet,
                    new Rectangle((int)(m_Position.X), 
                                    (int)(m_Position.Y), 
                                    (int)(m_NormalRect.Width * Main.SCALE_FACTOR_WIDTH), 
                                    (int)(m_NormalRect.Height * Main.SCALE_FACTOR_HEIGHT)), 
                    m_NormalRect, 
                    Color.White);
            }
        }
    }
}
