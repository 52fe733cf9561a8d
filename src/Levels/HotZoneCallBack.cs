/*
 * Declares a void callback that receives the current frame's GameTime.
 */
using Microsoft.Xna.Framework;

namespace Bash.Levels
{
    public delegate void HotZoneCallBack(GameTime gameTime);
}
