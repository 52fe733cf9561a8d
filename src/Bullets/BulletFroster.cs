/*
 * Bullet worth 10 damage. After the base flight setup in Init, it reuses the plain bullet model
 * with the static shared shader and draws with the FrosterBullet technique.
 */
using Microsoft.Xna.Framework;

using Bash.GameObjects;
using Bash.Utils;

namespace Bash.Bullets
{
    //===============================================================
    public class BulletFroster : Bullet
    {
        //-----------------------------------------------------------
        public BulletFroster() : base()
        {
            m_Damage = 10;
        }

        //-----------------------------------------------------------
        public override void Init( Vector3 position, Vector3 velocity, GameObject owner, Vector3? targetPos )
        {
            base.Init( position, velocity, owner, targetPos );

            base.Load( "Models/Weapons/bullet", m_Shader );

            // Load leaves Technique untouched, so this choice holds.
            Technique   = TECHNIQUE.FrosterBullet;
        }
    }
}
