/*
 * Scrap pickup on the common model with its own texture. The amount comes from the caller, which
 * for dropped scrap is the killed enemy's PointsWhenKilled.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Bash.GameObjects;

namespace Bash.Pickups
{
    //===============================================================
    class PickupScrap : Pickup
    {
        //-----------------------------------------------------------
        public PickupScrap( Vector3 position, Effect shader, int amount ) : base()
        {            
            Init( position, shader );
            
            m_DiffuseTexture = GameObject.Content.Load<Texture2D>("Models/Pickups/pickup-scrap");
            m_PickupType     = PickupType.SCRAP;
            m_Amount         = amount;
        }
    }
}
