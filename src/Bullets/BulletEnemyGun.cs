/*
 * Enemy-fired bullet worth 5 damage. Init runs the base flight setup, then loads the shared bullet
 * model with the static shader and selects the EnemyGunBullet technique.
 */
using Microsoft.Xna.Framework;

using Bash.GameObjects;
using Bash.Utils;

namespace Bash.Bullets
{
    //===============================================================
    public class BulletEnemyGun : Bullet
    {
        //-----------------------------------------------------------
        public BulletEnemyGun() : base()
        {
            m_Damage = 5;
        }

        //-----------------------------------------------------------
        public override void Init( Vector3 position, Vector3 velocity, GameObject owner, Vector3? targetPos )
        {
            // Base setup fixes position, owner and range before the model loads.
            base.Init( position, velocity, owner, targetPos );

            base.Load( "Models/Weapons/bullet", m_Shader );

            Technique   = TECHNIQUE.EnemyGunBullet;
        }
    }
}
