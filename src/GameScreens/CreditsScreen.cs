/*
 * Scrolls six credit images upward, stacked top to bottom, then waits and returns to the start
 * screen with the level reset. Update moves the shared offset m_Y and counts seconds. Draw lays
 * the images out from that offset and decides when scrolling stops. The two methods share m_Stop
 * and m_ElapsedTime, so the pause begins only after Draw has flagged the stop and zeroed the
 * timer, and it ends once more than TIME_BEFORE_QUIT seconds have passed.
 */
using System;
using System.Collections.Generic;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework;
using Bash.Managers;
using Microsoft.Xna.Framework.Content;
using Bash.Utils;

namespace Bash.GameScreens
{
    class CreditsScreen : GameScreen
    {
        private const float MOVE_SPEED = 5.0f;
        private const float TIME_BEFORE_QUIT = 3.0f;

        List<Texture2D> m_CreditTextures = new List<Texture2D>();
        int m_Y = 1;
        float m_ElapsedTime;
        bool m_Stop;

        public override void LoadContent(ContentManager content, GraphicsDevice graphicsDevice, Effect shader, GAMESCREENTYPE quitScreenType)
        {
            m_GraphicsDevice = graphicsDevice;
            m_CreditTextures.Add(content.Load<Texture2D>("Screens/credits-0"));
            m_CreditTextures.Add(content.Load<Texture2D>("Screens/credits-1"));
            m_CreditTextures.Add(content.Load<Texture2D>("Screens/credits-2"));
            m_CreditTextures.Add(content.Load<Texture2D>("Screens/credits-3"));
            m_CreditTextures.Add(content.Load<Texture2D>("Screens/credits-4"));
            m_CreditTextures.Add(content.Load<Texture2D>("Screens/credits-5"));

            m_ScreenType = GAMESCREENTYPE.CREDITS;
            m_QuitScreenType = quitScreenType;

            m_ElapsedTime = 0;

            m_Y = 1;
            m_Stop = false;
        }

        public override void Update(GameTime gameTime)
        {
            m_ElapsedTime += gameTime.ElapsedGameTime.Milliseconds / 1000.0f;

            if (!m_Stop)
            {
                // Moves up 5 pixels per 50 ms, truncated each frame: a 16 ms frame gives 5*16/50 =
                // 1.6, so the images move 1 pixel.
                m_Y -= (int)(MOVE_SPEED * gameTime.ElapsedGameTime.Milliseconds / 50.0f);
            }
            
            if (m_Stop && m_ElapsedTime > TIME_BEFORE_QUIT)
            {
                GameScreenManager.ShowScreen(GAMESCREENTYPE.START);
                Main.ResetLevels();
            }
        }

        public override void Draw(GameTime gameTime, SpriteBatch batch)
        {            
            int currentY = m_Y;
            foreach (var texture in m_CreditTextures)
            {
                //Rescale textures
                int width = (int)(texture.Width * Main.SCALE_FACTOR_WIDTH);
                // Height is scaled by the width factor too, so each image keeps its aspect ratio
                // while filling the scaled width.
                int height = (int)(texture.Height * Main.SCALE_FACTOR_WIDTH);

                int x = 0;
                int y = currentY;
                batch.Draw(texture, new Rectangle(x, y, width, height), Color.White);
                currentY += height;

                //Stop scrolling
                if (!m_Stop && m_CreditTextures.IndexOf(texture) == m_CreditTextures.Count - 1)
                {
                    // The last image stops once its top passes -(height - viewport height)/2,
                    // which leaves it vertically centred. With a height of 1000 and a 768 viewport
                    // the limit is -116, and the image then spans -116 to 884.
                    if (y < -(height - m_GraphicsDevice.Viewport.Height) / 2)
                    {
                        m_Stop = true;
                        m_ElapsedTime = 0;
                    }
                }
            }
        }

        public override bool IsDone()
        {
            return true;
        }
    }
}
