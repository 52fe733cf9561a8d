/*
 * Declares a void callback given GameTime, a Vector3 spawn point and a rotation.
 */
using Microsoft.Xna.Framework;

namespace Bash.Levels
{
    public delegate void SaveZoneCallBack(GameTime gameTime,Vector3 spawnPoint, float spawnRotation);
}
