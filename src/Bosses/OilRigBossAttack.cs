/*
 * Declares the OilRigBossAttack enum with two values, MINIGUN and CANON, numbered 0 and 1.
 */
using Xclna.Xna.Animation;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Content;
using Bash.Utils;

namespace Bash.Bosses
{
    public enum OilRigBossAttack
    {
        MINIGUN, CANON
    }
}
