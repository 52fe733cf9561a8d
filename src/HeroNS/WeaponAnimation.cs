/*
 * Declares two weapon animation contexts, GAMESCREEN and IN_GAME, numbered 0 and 1.
 */
using Xclna.Xna.Animation;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Content;
using Bash.Utils;

namespace Bash.HeroNS
{
    public enum WeaponAnimation { GAMESCREEN,IN_GAME }
}
