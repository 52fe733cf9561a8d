/*
 * Declares the menu option kinds; OptionScreenButton keeps one in its public ButtonType field to
 * tag which setting it shows.
 */
using Bash.Managers;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework;

namespace Bash.GameScreens
{
    /// <summary>
    /// Optie in het menu
    /// </summary>
    public enum ButtonType
    {
        FORWARD, BACKWARD, STRAFE_LEFT, STRAFE_RIGHT, JUMP, ACTION, QUALITY, SHADOWS, RESOLUTION, FULLSCREEN, BRIGHTNESS, MOUSE_SENSITIVITY,INVERT_Y_AXIS, INVERT_X_AXIS
    };
}
