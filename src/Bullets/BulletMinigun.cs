/*
 * Bullet worth 5 damage with its own minigun model, loaded in Init after the base flight setup. It
 * draws with the Shadow technique, the same value GameObject uses by default.
 */
using Microsoft.Xna.Framework;

using Bash.GameObjects;
using Bash.Utils;


namespace Bash.Bullets
{
    //===============================================================
    public class BulletMinigun : Bullet
    {
        //-----------------------------------------------------------
        public BulletMinigun() : base()
        {
            m_Damage = 5;
        }

        //-----------------------------------------------------------
        public override void Init( Vector3 position, Vector3 velocity , GameObject owner, Vector3? targetPos)
        {
            base.Init( position, velocity, owner, targetPos );

            base.Load( "Models/Weapons/bullet_minigun", m_Shader );

            Technique   = TECHNIQUE.Shadow;
        }
    }
}
