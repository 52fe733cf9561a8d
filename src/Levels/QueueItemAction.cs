using Microsoft.Xna.Framework;

namespace Bash.Levels
{
    /// <summary>
    /// Callback voor queue item informatie
    /// </summary>
    public delegate bool QueueItemAction(GameTime gameTime);
}
