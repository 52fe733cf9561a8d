/*
 * Gun enemy that fires from alternating wrists. Each Reload from Enemy's state machine plays fire1
 * or fire2 on the arms only, fires one bullet from a wrist bone and switches arms. When that clip
 * ends, its handler disables it and calls FiringFinished, which starts the 0.2-second wait before
 * the next line-of-sight check. The constructor loads the model and stats itself, so
 * GetNewInstance can make a ghost from just a shader.
 */
using System;
using System.Linq;
using Xclna.Xna.Animation;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Bash.Bullets;
using Bash.GameObjects;
using Bash.Utils;

namespace Bash.Enemies
{
    public class EnemyGun : Enemy
    {
                        
        private int m_CurrentBulletSpawningPoint;
        private AnimationController m_AnimationFire1;
        private AnimationController m_AnimationFire2;

        public EnemyGun(Effect shader)
        {
            // The model must have Enemy's clips plus fire1 and fire2.
            base.Load("Models/Enemies/enemy_gun", shader);

            m_BonePoseCollector = new BonePoseCollector(this.Animator, BonePoseModelType.ENEMY_GUN);
            m_AnimationFire1 = new AnimationController(GameObject.Game, Animator.Animations["fire1"]);
            // Non-looping, so AnimationEnded fires and ends the firing cycle.
            m_AnimationFire1.IsLooping = false;
            m_AnimationFire1.AnimationEnded += new EventHandler(m_AnimationFire1_AnimationEnded);
            this.m_AnimationFire1.Enabled = false;
            m_AnimationFire2 = new AnimationController(GameObject.Game, Animator.Animations["fire2"]);
            m_AnimationFire2.IsLooping = false;
            m_AnimationFire2.AnimationEnded += new EventHandler(m_AnimationFire2_AnimationEnded);
            this.m_AnimationFire2.Enabled = false;

            Health = 90;
            MaxHealth = 90;
            PointsWhenKilled = 500;
            m_WaitingTimeBetweenShots = 0.2f;
        }

        void m_AnimationFire1_AnimationEnded(object sender, EventArgs e)
        {
            this.m_AnimationFire1.Enabled = false;
            FiringFinished();
        }

        void m_AnimationFire2_AnimationEnded(object sender, EventArgs e)
        {
            this.m_AnimationFire2.Enabled = false;
            FiringFinished();
        }        
               
        protected override Vector3 GetBulletSpawningPoint()
        {
            // Index 1 fires from b_pols_rechts, anything else from b_pols_links. The bone's origin
            // is taken to world space through its absolute transform and the animator world.
            if (m_CurrentBulletSpawningPoint == 1)
                return Vector3.Transform(Vector3.Zero, Animator.GetAbsoluteTransform(Animator.BonePoses["b_pols_rechts"].Index) * Animator.World);
            else
                return Vector3.Transform(Vector3.Zero, Animator.GetAbsoluteTransform(Animator.BonePoses["b_pols_links"].Index) * Animator.World);
        }

        protected override void Reload()
        {
            if (m_CurrentBulletSpawningPoint == 0)
            {
                // Rewinding to 0 makes each shot replay the whole clip.
                this.m_AnimationFire1.ElapsedTime = 0;
                this.m_AnimationFire1.Enabled = true;
                m_BonePoseCollector.AnimateArms(this.m_AnimationFire1, null, 0);
            }
            else
            {
                this.m_AnimationFire2.ElapsedTime = 0;
                this.m_AnimationFire2.Enabled = true;
                m_BonePoseCollector.AnimateArms(this.m_AnimationFire2, null, 0);
            }

            // The index is toggled after Fire, so the shot leaves the wrist of the arm animated
            // here: fire1 plays while the shot leaves b_pols_links.
            Fire();

            // Pre-increment then modulo: 0 becomes 1, and 1 becomes 2 % 2 = 0.
            m_CurrentBulletSpawningPoint = ++m_CurrentBulletSpawningPoint % 2;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                this.m_AnimationFire1.Dispose();
                this.m_AnimationFire2.Dispose();
            }
            base.Dispose(disposing);
        }

        public override Vector3 GetEnemyHitPosition()
        {
            // The b_rug bone's world position, where Enemy.GetGhost puts the ghost.
            return Vector3.Transform(Vector3.Zero, Animator.GetAbsoluteTransform(Animator.BonePoses["b_rug"].Index) * Animator.World);
        }

        protected override Enemy GetNewInstance(Effect shader)
        {
            return new EnemyGun(shader);
        }

        protected override Bullet GetNewBullet()
        {
            // A new bullet for each shot, unlike the shared beam instances.
            return new BulletEnemyGun();
        }
    }
}
