using Bash.GameObjects;
using Bash.Utils;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Graphics;

namespace Bash.Bullets
{
    /// <summary>
    /// Questa classe rappreseta i proiettili del Boss.
    /// </summary>
    public class BulletBossCanon : BulletWithGravity
    {
        #region Methods
        /// <summary>
        /// Costruttore.
        /// </summary>
        /// <returns></returns>
        public BulletBossCanon() : base()
        {
            // Damage dealt by one boss cannon shot.
            m_Damage = 30;
        }
        /// <summary>
        /// Questa funzione inizializza i parametri principali del proiettile.
        /// </summary>
        /// <param name="position"></param>
        /// <param name="velocity"></param>
        /// <param name="owner"></param>
        /// <param name="targetPos"></param>
        /// <returns></returns>
        public override void Init(Vector3 position, Vector3 velocity, GameObject owner, Vector3? targetPos)
        {
            // The arc data is set before the model and technique are loaded.
            base.Init(position, velocity, owner, targetPos);
            Load("Models/Weapons/bullet", Bullet.m_Shader);
            Technique = TECHNIQUE.BossCanonBullet;
        }
        #endregion
    }
}
