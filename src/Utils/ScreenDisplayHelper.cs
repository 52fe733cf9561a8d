/*
 * Pushes values from Settings onto the graphics device manager and the Sun lighting. Init must run
 * first to store the GraphicsDeviceManager, because the fullscreen and resolution methods use it.
 * Each Apply method handles one group of settings.
 */
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Content;
using Bash.GameScreens;
using Bash.CameraNS;
using Bash.Lighting;

namespace Bash.Utils
{
    /// <summary>
    /// Helper class that deals with changing {resolution, fullscreen/windowed, etc}.
    /// </summary>
    public static class ScreenDisplayHelper
    {
        private static GraphicsDeviceManager m_Graphics;

        public static void ApplyBrightness()
        {
            Sun.SetBrightness();
        }

        public static  void ApplyFullscreen()
        {
            // ToggleFullScreen flips the current state, so it is called only when the setting
            // differs from the device.
            if(Settings.FULLSCREEN != m_Graphics.IsFullScreen)
                m_Graphics.ToggleFullScreen();
        }
        
        public static void ApplyResolution()
        {
            // Runs only when a back-buffer dimension actually changes, which avoids needless
            // device resets.
            if (Settings.SCREEN_WIDTH != m_Graphics.PreferredBackBufferWidth || Settings.SCREEN_HEIGHT != m_Graphics.PreferredBackBufferHeight)
            {
                m_Graphics.PreferredBackBufferWidth = Settings.SCREEN_WIDTH;
                m_Graphics.PreferredBackBufferHeight = Settings.SCREEN_HEIGHT;

                // Scaling for all GameScreens that don't support a higher resolution than 1024x768
                Main.SCALE_FACTOR_WIDTH = Settings.SCREEN_WIDTH / Main.SCALE_BASE_WIDTH;
                // Scale factors are updated together with the back buffer, relative to Main's base
                // size.
                Main.SCALE_FACTOR_HEIGHT = Settings.SCREEN_HEIGHT / Main.SCALE_BASE_HEIGHT;

                // Commits the new preferred back-buffer size to the device.
                m_Graphics.ApplyChanges();
            }

        }

        public static void ApplyShadows()
        {
            
        }

        public static void ApplyQuality()
        {
            // Pushes shadow map size, split count and split-scheme lambda from Settings to Sun.
            Sun.SetShadowMapSize(Settings.SHADOW_MAP);
            Sun.SetNumSplits(Settings.SHADOW_SPLITS);
            Sun.SplitSchemeLambda = Settings.SHADOW_LAMBDA;

        }

        public static void Init(GraphicsDeviceManager graphics)
        {
            m_Graphics = graphics;
        }

    }
}
