/*
 * Defines a pickup that, after Init at the given position with the shader, uses its own diffuse
 * texture and grants 10 froster ammo.
 */
using Bash.GameObjects;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework;

namespace Bash.Pickups
{
    class PickupAmmoFroster : Pickup
    {
        public PickupAmmoFroster(Vector3 position, Effect shader)
        {
            Init(position, shader);

            m_DiffuseTexture = Content.Load<Texture2D>(@"Models/Pickups/pickup-ammo-froster");

            m_PickupType = PickupType.AMMO_FROSTER;
            m_Amount = 10;
        }
    }
}
