/*
 * Defines a pickup that is set up through the base Init, uses its own diffuse texture, and is
 * typed AMMO_PULSATOR with an amount of 10.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Bash.GameObjects;
using Bash.Utils;

namespace Bash.Pickups
{
    class PickupAmmoPulsator : Pickup
    {
        public PickupAmmoPulsator(Vector3 position, Effect shader)
        {
            Init(position, shader);
            m_DiffuseTexture = Content.Load<Texture2D>("Models/Pickups/pickup-ammo-pulsator");
            m_PickupType = PickupType.AMMO_PULSATOR;

            m_Amount = 10;
        }
    }
}
