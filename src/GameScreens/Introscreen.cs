/*
 * Shows a background, waits two seconds, then fades a logo in and out in timed steps before
 * starting an intro video; the screen reports done once the video's completion handler runs.
 * Update advances the timers and the fade state. Draw paints the background, the logo at the
 * current alpha and, while the video plays, the video frame. LoadContent must run first, because
 * it sets the device, sprite sheet and source rectangles that Draw reads.
 */
using System;

using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Graphics;

using Bash.Utils;
using Bash.Managers;

namespace Bash.GameScreens
{
    public class Introscreen : GameScreen
    {
        private Rectangle m_LogoChestnutRect;
        private Rectangle m_Background;

        // Chestnut logo fade.
        private int m_Alpha = 1;
        private int m_FadeIncrement = 15;
        /// <summary>
        /// Counts down seconds to the next fade step. It keeps falling during the first two
        /// seconds, so the first step comes on the first update past FADE_IN_MARK.
        /// </summary>
        private double m_FadeDelay = 0.035;
        private int FADE_IN_MARK = 2000;
        /// <summary>
        /// The fade only turns round once alpha has reached 255 and more than this many
        /// milliseconds have passed, so m_Alpha keeps growing past 255 until then while Draw holds
        /// the logo fully opaque.
        /// </summary>
        private int FADE_OUT_SECOND_MARK = 4000;

        private int m_ElapsedMilliSeconds;

        private bool m_bHasFadeIn = false;
        private bool m_IsDone = false;
        private bool m_IsPlayingVideo = false;
 
        public override void LoadContent(ContentManager content, GraphicsDevice graphicsDevice, Effect shader, GAMESCREENTYPE quitScreenType)
        {
            m_GraphicsDevice = graphicsDevice;

            m_SpriteSheet = content.Load<SpriteSheetRuntime.SpriteSheet>("Screens/SpriteSheet");
            
            // Set sourceRectangles for chestnut logo and background screen.
            m_LogoChestnutRect = m_SpriteSheet.SourceRectangle("intro-logo-chestnut");
            m_Background = m_SpriteSheet.SourceRectangle("intro-background-black");

            m_NextScreenType = GAMESCREENTYPE.START;
            m_QuitScreenType = quitScreenType;

            m_QuitKey = Keys.Space;
            m_QuitButton = Buttons.Start;
        }

        public override void Update(GameTime gameTime)
        {
            m_FadeDelay -= gameTime.ElapsedGameTime.TotalSeconds;
            m_ElapsedMilliSeconds += gameTime.ElapsedGameTime.Milliseconds;

            if (m_ElapsedMilliSeconds > FADE_IN_MARK && m_FadeDelay <= 0)
            {
                // The delay is reset rather than added to, so at most one step of 15 happens per
                // update however long the frame was. Starting from 1, the 17th step reaches 256.
                m_FadeDelay = 0.035;
                m_Alpha += m_FadeIncrement;

                // Fade in chestnut screen completed 
                if (m_Alpha >= 255 && m_ElapsedMilliSeconds > FADE_OUT_SECOND_MARK && !m_bHasFadeIn)
                {
                    // Fade-out starts from whatever m_Alpha grew to, so the higher it climbed
                    // before 4000 ms, the more steps it takes to get back to 0.
                    m_FadeIncrement *= -1;

                    m_bHasFadeIn = true;
                }

                // Fade out chestnut screen completed do the video stuff.
                if (m_Alpha <= 0 && m_bHasFadeIn && !m_IsPlayingVideo)
                {
                    // Set before PlayIntro so that later steps do not start the video again while
                    // it plays.
                    m_IsPlayingVideo = true;

                    Video.PlayIntro(SetVideoDone);
                }
            }

            if (m_IsPlayingVideo)
            {
                Video.UpdateIntro();
            }
        }

        /// <summary>
        /// Handler passed to PlayIntro; it ends the screen and stops the video.
        /// </summary>
        private void SetVideoDone(object sender, EventArgs e)
        {
            m_IsDone = true;
            m_IsPlayingVideo = false;

            Video.StopIntro();
        }

        public override void Draw(GameTime gameTime, SpriteBatch batch)
        {
            batch.Draw(m_SpriteSheet.Texture, new Rectangle(0, 0, 
                                                            m_GraphicsDevice.Viewport.Width,
                                                            m_GraphicsDevice.Viewport.Height),
                                                            m_Background,
                                                            Color.White);

            batch.Draw(m_SpriteSheet.Texture, new Vector2(m_GraphicsDevice.Viewport.Width / 2 - 125, m_GraphicsDevice.Viewport.Height / 2 - 135), m_LogoChestnutRect, new Color((byte)255, (byte)255, (byte)255, (byte)MathHelper.Clamp(m_Alpha, 0, 255)));

            if (m_IsPlayingVideo)
            {
                // The open batch is ended before the video draws and begun again afterwards, so
                // Draw leaves the batch open as it found it.
                batch.End();
                Video.DrawIntro(batch);
                batch.Begin(SpriteBlendMode.AlphaBlend, SpriteSortMode.Immediate, SaveStateMode.None);
            }
        }

        public override bool IsDone()
        {
            return m_IsDone;
        }

        public override void Reset()
        {
            Video.StopIntro();
            Sound.StopChestnutSound();
            Sound.Start();

            base.Reset();
        }
	}
}
