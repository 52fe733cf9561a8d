/*
 * Weapon pickup that skips Init: it sets its position, start point and sphere itself and loads the
 * flaminator weapon model. It therefore keeps GameObject's default Shadow technique and, having no
 * diffuse texture, the model's own texture.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Bash.GameObjects;

namespace Bash.Pickups
{
    //===============================================================
    public class PickupWeaponInflaminator : Pickup
    {
        //-----------------------------------------------------------
        public PickupWeaponInflaminator( Vector3 position, Effect shader ) : base()
        {
            Position                      = position;
            m_StartPosition               = position;

            BoundingSphere                = new BoundingSphere(position, 0.5f);

            base.Load("Models/Weapons/flaminator", shader);

            m_PickupType = PickupType.WEAPON_INFLAMINATOR;
            m_Amount     = 1;
        }
    }
}
