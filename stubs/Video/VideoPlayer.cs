// Stand-in for SeeSharp.Xna.Video: opens the file (a missing one throws) and plays no frames; the
// blank placeholder video has none, so playing ends on the first Update.
using System;
using System.IO;
using Microsoft.Xna.Framework.Graphics;

namespace SeeSharp.Xna.Video
{
    public class VideoPlayer : IDisposable
    {
        bool m_Playing;

        public VideoPlayer(string fileName, GraphicsDevice graphicsDevice)
        {
            File.ReadAllBytes(fileName);
            OutputFrame = new Texture2D(graphicsDevice, 1, 1);
        }

        public event EventHandler OnVideoComplete;

        public int VideoWidth { get { return OutputFrame.Width; } }
        public int VideoHeight { get { return OutputFrame.Height; } }
        public Texture2D OutputFrame { get; private set; }

        public void Play() { m_Playing = true; }
        public void Stop() { m_Playing = false; }

        /// <summary>With no frames left, a playing video completes here.</summary>
        public void Update()
        {
            if (!m_Playing) return;
            m_Playing = false;
            if (OnVideoComplete != null) OnVideoComplete(this, EventArgs.Empty);
        }

        public void Dispose() { Stop(); }
    }
}
