/*
 * A bullet kind with damage 20; Init runs the base Bullet setup first, then loads the bullet model
 * with m_Shader and selects the BioBubblerBullet technique.
 */
using Bash.Utils;
using Microsoft.Xna.Framework;

namespace Bash.Bullets
{
    public class BulletBiobubbler : Bullet
    {
        public BulletBiobubbler()
        {
            m_Damage = 20;
        }

        public override void Init(Vector3 position, Vector3 velocity, GameObjects.GameObject owner, Vector3? targetPos)
        {
            base.Init(position, velocity, owner, targetPos);
            Load("Models/Weapons/bullet", m_Shader);
            Technique = TECHNIQUE.BioBubblerBullet;
        }
             
    }
}
