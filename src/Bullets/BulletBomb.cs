/*
 * Defines a gravity-affected bullet with fixed damage that, after the base setup, loads the shared
 * bullet model and switches to the FireBullet shader technique.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Bash.HeroNS;
using Bash.GameObjects;
using Bash.Utils;

namespace Bash.Bullets
{
    public class BulletBomb : BulletWithGravity
    {
        public BulletBomb()
        {
            // Damage is fixed when the bomb is constructed, and Init does not change it.
            m_Damage = 15;
        }

        public override void Init(Vector3 position, Vector3 velocity, GameObject owner, Vector3? targetPos)
        {
            //Load the bullet model and shader
            base.Init(position, velocity, owner, targetPos);
            base.Load("Models/Weapons/bullet", m_Shader);
            Technique = TECHNIQUE.FireBullet;
        }
    }
}
