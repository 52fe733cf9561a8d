/*
 * A pickup of type AMMO_FLAMINATOR at a given position, drawn with its own diffuse texture and
 * worth an amount of 10; Init runs first, before the texture and values are set.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Content;
using Bash.GameObjects;

namespace Bash.Pickups
{
    class PickupAmmoFlaminator : Pickup
    {
        public PickupAmmoFlaminator(Vector3 position, Effect shader)
        {
            Init(position, shader);
            

            m_DiffuseTexture = GameObject.Content.Load<Texture2D>("Models/Pickups/pickup-ammo-flaminator");
            m_PickupType = PickupType.AMMO_FLAMINATOR;
            m_Amount = 10;
        }
    }
}
