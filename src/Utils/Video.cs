/*
 * Wraps a single intro video player behind static calls. Init must store the graphics device
 * before PlayIntro creates the player. If creating or starting it throws, the player is dropped
 * and the callback runs at once with null arguments, so the caller still moves on. UpdateIntro and
 * DrawIntro do nothing while no player exists, and StopIntro stops and disposes it.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using SeeSharp.Xna.Video;
using System;

namespace Bash.Utils
{
    public static class Video
    {
        private static VideoPlayer m_Intro;
        private static GraphicsDevice m_GraphicsDevice;

        public static void Init(GraphicsDevice graphicsDevice)
        {
            m_GraphicsDevice = graphicsDevice;
        }

        public static void UpdateIntro()
        {
            if (m_Intro != null)
            {
                m_Intro.Update();
            }
        }

        public static void PlayIntro(EventHandler callback)
        {
            // A second call while a player exists does nothing, and its callback is not
            // registered.
            if (m_Intro == null)
            {
                try
                {
                    m_Intro = new VideoPlayer("Content/Video/intro.avi", m_GraphicsDevice);
                    m_Intro.Play();
                    m_Intro.OnVideoComplete += callback;
                }
                catch (Exception) { m_Intro = null; callback(null, null); }
            }
        }

        public static void DrawIntro(SpriteBatch batch)
        {
            if (m_Intro == null)
            {
                return;
            }

            int width = m_Intro.VideoWidth;
            int height = m_Intro.VideoHeight;

            int y = 0;
            int x = 0;

            // Fits the video inside the viewport while keeping its aspect ratio. A 640 by 480
            // video on a 1280 by 720 viewport takes the else branch: width = 640 / 480 * 720 = 960
            // and x = (1280 - 960) / 2 = 160.
            if (m_GraphicsDevice.Viewport.Height > m_GraphicsDevice.Viewport.Width)
            {
                height = (int)(((float)height / (float)width) * m_GraphicsDevice.Viewport.Width);
                width = m_GraphicsDevice.Viewport.Width;
                y = (int)((m_GraphicsDevice.Viewport.Height - height) / 2f);
            }
            else
            {
                width = (int)(((float)width / (float)height) * m_GraphicsDevice.Viewport.Height);
                height = m_GraphicsDevice.Viewport.Height;
                x = (int)((m_GraphicsDevice.Viewport.Width - width) / (float)2);
            }

            // Blend mode None draws the frame opaque, and SaveState restores the device state
            // after End.
            batch.Begin(SpriteBlendMode.None, SpriteSortMode.Deferred, SaveStateMode.SaveState);
            batch.Draw(m_Intro.OutputFrame, new Rectangle(x, y, width, height), Color.White);
            batch.End();
        }

        public static void StopIntro()
        {
            if (m_Intro != null)
            {
                m_Intro.Stop();
                m_Intro.Dispose();
                m_Intro = null;
            }
        }

        public static void StopAll()
        {
            StopIntro();
        }
    }
}
