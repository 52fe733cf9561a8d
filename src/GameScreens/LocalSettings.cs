/*
 * Declares a mutable value struct for per-machine display, input and mouse settings; as a struct
 * it is copied on assignment, so changing a copy leaves the original untouched.
 */
using Xclna.Xna.Animation;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Content;
using Bash.Utils;
using Microsoft.Xna.Framework.Input;

namespace Bash.GameScreens
{
    /// <summary>
    /// Holds information about the local settings of this machine
    /// </summary>
    public struct LocalSettings 
    {
        public int SCREEN_WIDTH;
        public int SCREEN_HEIGHT;
        public bool FULLSCREEN;
        public int BRIGHTNESS;
        public bool AUTO_LOCK;
        public bool SHADOWS_ON;
        public QualitySetting Quality;
        /// <summary>
        /// One XNA Keys binding per movement or action, matching the key entries in ButtonType.
        /// </summary>
        public Keys KeyForward;
        public Keys KeyBackward;
        public Keys KeyStrafeLeft;
        public Keys KeyStrafeRight;
        public Keys KeyJump;
        public Keys KeyAction;

        public int MOUSE_SENSITIVITY;
        public bool INVERT_Y_AXIS;
        public bool INVERT_X_AXIS;
        
    }
}
