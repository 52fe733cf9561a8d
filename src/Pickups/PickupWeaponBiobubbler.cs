/*
 * Defines a pickup that sets its position, start position and a 0.5-radius bounding sphere
 * directly, loads the biobubbler model, and is typed WEAPON_BIOBUBBLER with amount 1.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Bash.GameObjects;

namespace Bash.Pickups
{
    public class PickupWeaponBiobubbler : Pickup
    {
        public PickupWeaponBiobubbler(Vector3 position, Effect shader)
        {
            this.Position = position;
            this.m_StartPosition = position;
            base.BoundingSphere = new BoundingSphere(position, 0.5f);

            base.Load("Models/Weapons/biobubbler", shader);
            m_PickupType = PickupType.WEAPON_BIOBUBBLER;

            m_Amount = 1;
        }
    }
}
