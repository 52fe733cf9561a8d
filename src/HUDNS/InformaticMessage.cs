/*
 * Shows one HUD message taken from a shared sprite sheet. The message grows to full size and then
 * stays for a fixed time, stays until closed, or fades out, and it reports when it is done. Init
 * must run once before any message is built, because the constructor reads the static sprite sheet
 * and Draw uses the static graphics device's viewport. Each frame, Update advances scale, timer
 * and fade according to the effect, Draw sizes and places the region, and HasFinished tells when
 * the message is done. Without SetEffect the effect is POP_UP_AND_REMAIN_FOR_A_WHILE, value 0, and
 * the position is BOTTOM.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using SpriteSheetRuntime;
using Bash.Managers;

namespace Bash.HUDNS
{
    /// <summary>
    /// Klasse die het informatieve bericht representeert
    /// </summary>
    public class InformaticMessage
    {
    	/// <summary>
    	/// Margin in unscaled pixels from the top or bottom edge; Draw multiplies it by
    	/// Main.SCALE_FACTOR_HEIGHT.
    	/// </summary>
    	private const int BORDER_OFFSET = 30;

        private static ContentManager m_Content;
        private static GraphicsDevice m_GraphicsDevice;

        private Rectangle m_MessageRectangle;

        private InformaticMessageType m_Type;
        private InformaticMessagePositioning m_Positioning = InformaticMessagePositioning.BOTTOM;
        private InformaticMessageEffect m_Effect;

        /// <summary>
        /// Milliseconds spent at full size, counted only once the pop-up has reached scale 1.
        /// </summary>
        private float m_Time;
        /// <summary>
        /// Grows from 0 to 1 during the pop-up and scales the drawn size.
        /// </summary>
        private float m_ScaleFactor;
        /// <summary>
        /// Zero means no fade. Once started, it runs upward from 0.001 and sets both the size
        /// multiplier and the alpha in Draw.
        /// </summary>
        private float m_FadeOutFactor;

        /// <summary>
        /// Set only by Remove, and it ends a POP_UP_AND_REMAIN_FOREVER message.
        /// </summary>
        private bool m_ManualClose;

        private static SpriteSheet m_SpriteSheet;

        /// <summary>
        /// Initialiseert de het bericht
        /// </summary>
        public static void Init(ContentManager content, GraphicsDevice graphicsDevice)
        {
            m_Content = content;
            m_GraphicsDevice = graphicsDevice;
            m_SpriteSheet = m_Content.Load<SpriteSheet>("InformaticMessages/SpriteSheet");
        }

        /// <summary>
        /// Looks up the sprite region for the type, so Init must already have loaded the sheet.
        /// </summary>
        public InformaticMessage(InformaticMessageType type)
        {
            m_Type = type;
            switch (m_Type)
            {
                #region FORGOT_TO_KILL_SOME_ENEMIES
                case InformaticMessageType.FORGOT_TO_KILL_SOME_ENEMIES:
                    m_MessageRectangle = m_SpriteSheet.SourceRectangle("info-killallenemies-elevator");
                    break;
                #endregion

                #region ELEVATOR_WON
                case InformaticMessageType.ELEVATOR_WON:
                    m_MessageRectangle = m_SpriteSheet.SourceRectangle("info-elevator-won");
                    break;
                #endregion

                #region ELEVATOR_LOST
                case InformaticMessageType.ELEVATOR_LOST:
                    m_MessageRectangle = m_SpriteSheet.SourceRectangle("info-elevator-lost");
                    break;
                #endregion

                #region KRAAN_WON
                case InformaticMessageType.KRAAN_WON:
                    m_MessageRectangle = m_SpriteSheet.SourceRectangle("info-crane-won");
                    break;
                #endregion

                #region KRAAN_LOST
                case InformaticMessageType.KRAAN_LOST:
                    m_MessageRectangle = m_SpriteSheet.SourceRectangle("info-crane-lost");
                    break;
                #endregion

                #region ELECTRIFY_PERFECT
                case InformaticMessageType.ELECTRIFY_PERFECT:
                    m_MessageRectangle = m_SpriteSheet.SourceRectangle("electrify-perfect");
                    break;
                #endregion

                #region ELECTRIFY_INFO
                case InformaticMessageType.ELECTRIFY_INFO:
                    m_MessageRectangle = m_SpriteSheet.SourceRectangle("info-electrify-start-pc");
                    break;
                #endregion
                #region PICKED_UP_INFLAMINATOR
                case InformaticMessageType.PICKED_UP_INFLAMINATOR:
                    m_MessageRectangle = m_SpriteSheet.SourceRectangle("info-found-inflaminator");
                    break;
                #endregion

                #region PICKED_UP_BIOBUBBLER
                case InformaticMessageType.PICKED_UP_BIOBUBBLER:
                    m_MessageRectangle = m_SpriteSheet.SourceRectangle("info-found-biobubbler");
                    break;
                #endregion
                #region SAVE_CHECKPOINT
                case InformaticMessageType.SAVE_CHECKPOINT:
                    m_MessageRectangle = m_SpriteSheet.SourceRectangle("info-checkpoint");
                    break;
                #endregion
            }
        }

        public void Update(GameTime gameTime)
        {
            // All three effects share the pop-up step. Only the fade-out effect adds a fade step
            // after it, so the fade starts in the frame the scale reaches 1.
            switch (m_Effect)
            {
                case InformaticMessageEffect.POP_UP_AND_REMAIN_FOR_A_WHILE:
                    UpdatePopUp(gameTime);
                    break;

                case InformaticMessageEffect.POP_UP_AND_REMAIN_FOREVER:
                    UpdatePopUp(gameTime);
                    break;

                case InformaticMessageEffect.POP_UP_AND_FADE_OUT:
                    UpdatePopUp(gameTime);
                    UpdateFadeOut(gameTime);
                    break;
            }
        }

        private void UpdatePopUp(GameTime gameTime)
        {
            if (m_ScaleFactor < 1)
            {
                // Takes about 150 ms to go from 0 to 1. At 16 ms a frame this adds about 0.107, so
                // the tenth frame passes 1 and the next frame clamps the scale and starts the
                // timer.
                m_ScaleFactor += (gameTime.ElapsedGameTime.Milliseconds / 150.0f);
            }
            else
            {
                m_ScaleFactor = 1;
                m_Time += (int)gameTime.ElapsedGameTime.Milliseconds;
            }
        }

        private void UpdateFadeOut(GameTime gameTime)
        {
            // The tiny start value marks the fade as begun, so this branch runs once and later
            // frames take the growth branch.
            if (m_ScaleFactor >= 1 && m_FadeOutFactor == 0)
            {
                m_FadeOutFactor = 0.001f;
            }
            else if (m_FadeOutFactor < 1)
            {
                // Adds 1 per 500 ms, so the fade lasts about half a second.
                m_FadeOutFactor += gameTime.ElapsedGameTime.Milliseconds / 500.0f;
            }
        }

        public void Draw(SpriteBatch batch)
        {
            Rectangle rect = new Rectangle();
            rect.Width = (int)(m_MessageRectangle.Width * Main.SCALE_FACTOR_WIDTH * m_ScaleFactor);
            rect.Height = (int)(m_MessageRectangle.Height * Main.SCALE_FACTOR_HEIGHT * m_ScaleFactor);

            if (m_FadeOutFactor > 0)
            {
                // While fading, the size is multiplied by factor × 3, so the message shrinks at
                // first and then grows to about three times its size. At factor 0.5 the multiplier
                // is 1.5; the screen scale is already in the size.
                rect.Width = (int)(rect.Width * m_FadeOutFactor * 3.0f);
                rect.Height = (int)(rect.Height * m_FadeOutFactor * 3.0f);
            }

            // Centred horizontally: a 400-pixel-wide message in a 1280-pixel viewport gets X =
            // 440.
            rect.X = (int)((m_GraphicsDevice.Viewport.Width - rect.Width) / 2.0f);

            switch (m_Positioning)
            {
                case InformaticMessagePositioning.TOP:
                    rect.Y = (int)(BORDER_OFFSET * Main.SCALE_FACTOR_HEIGHT);
                    break;

                case InformaticMessagePositioning.MIDDLE:
                    rect.Y = (int)((m_GraphicsDevice.Viewport.Height - rect.Height) / 2.0f);
                    break;

                // BOTTOM, the default: a 100-pixel-high message in a 720-pixel viewport with
                // height scale 1 gets Y = 720 - 100 - 30 = 590.
                default:
                    rect.Y = (int)(m_GraphicsDevice.Viewport.Height - rect.Height - (BORDER_OFFSET * Main.SCALE_FACTOR_HEIGHT));
                    break;
            }

            // Alpha falls as the fade grows: a factor of 0.5 gives 255 - 127.5, which is cast to
            // 127. Without a fade the alpha stays 255.
            batch.Draw(m_SpriteSheet.Texture,
                            rect,
                            m_MessageRectangle,
                            new Color((byte)255, (byte)255, (byte)255, (byte)(255 - (m_FadeOutFactor * 255))));
        }

        /// <summary>
        /// Geeft weer of het bericht klaar is
        /// </summary>
        public bool HasFinished()
        {
            // A timed message ends after 3000 ms at full size, a permanent one only after Remove,
            // and a fading one once the fade factor passes 1.
            switch (m_Effect)
            {
                case InformaticMessageEffect.POP_UP_AND_REMAIN_FOR_A_WHILE:
                    return m_Time > 3000;

                case InformaticMessageEffect.POP_UP_AND_REMAIN_FOREVER:
                    return m_ManualClose;

                case InformaticMessageEffect.POP_UP_AND_FADE_OUT:
                    return m_FadeOutFactor > 1.0f;

                default:
                    return true;
            }
        }


        /// <summary>
        /// Geeft het type van het bericht
        /// </summary>
        public InformaticMessageType GetInformaticMessageType()
        {
            return m_Type;
        }

        /// <summary>
        /// Zet de locatie waar het informatieve bericht moet verschijnen
        /// </summary>
        public void SetPositioning(InformaticMessagePositioning positioning)
        {
            m_Positioning = positioning;
        }

        /// <summary>
        /// Zet het gedrag van het informatieve bericht
        /// </summary>
        public void SetEffect(InformaticMessageEffect effect)
        {
            m_Effect = effect;
        }

        /// <summary>
        /// Verwijdert manueel het bericht
        /// </summary>
        public void Remove()
        {
            m_ManualClose = true;
        }

    }
}
