/*
 * Repair pickup on the common pickup model. Init places and loads it, then the repair texture, the
 * REPAIR type and a fixed amount of 30 are set for collectors to read.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Bash.GameObjects;

namespace Bash.Pickups
{
    //===============================================================
    class PickupRepair : Pickup
    {
        //-----------------------------------------------------------
        public PickupRepair( Vector3 position, Effect shader ) : base()
        {            
            Init( position, shader );

            m_DiffuseTexture = GameObject.Content.Load<Texture2D>("Models/Pickups/pickup-repair");
            m_PickupType     = PickupType.REPAIR;
            m_Amount         = 30;
        }
    }
}
