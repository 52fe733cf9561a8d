/*
 * Declares five button box kinds, HELMET through AMMO, numbered 0 to 4 in declaration order.
 */
using Xclna.Xna.Animation;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Content;
using Bash.Utils;
using Microsoft.Xna.Framework.Input;

namespace Bash.GameScreens
{
    public enum ButtonBoxType
    {
        HELMET,ARMS,LEGS,TORSO,AMMO
    }

}
