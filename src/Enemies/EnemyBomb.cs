/*
 * Drives a bomb-throwing enemy through three non-looping arm animations that hand control to each
 * other through their AnimationEnded handlers. Reload starts take_bomb. Its end starts throw_bomb
 * and pins the visible bomb to a finger bone, and the end of throw_bomb hides the bomb, calls Fire
 * and starts go_to_initial_pose, whose end calls FiringFinished. Every Update moves the visible
 * bomb, either to the finger bone or to a point above the b_rug bone. The two flags shared by the
 * handlers, Update and Draw decide where the bomb sits and whether it is drawn.
 */
using System;
using System.Linq;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Xclna.Xna.Animation;
using Bash.Bullets;
using Bash.GameObjects;
using Bash.Utils;

namespace Bash.Enemies
{
    public class EnemyBomb : Enemy
    {
        private AnimationController m_AnimationTakeBomb;
        private AnimationController m_AnimationThrowBomb;
        private AnimationController m_AnimationGoToInitalPose;

        /// <summary>
        /// Bomb that is only positioned and drawn by this class; GetNewBullet supplies separate
        /// BulletBomb instances.
        /// </summary>
        private Bullet m_Bullet;
        private bool m_AttachBulletToFinger;
        private bool m_ShowBullet;

        /// <summary>
        /// Model-space offset; GetBulletSpawningPoint converts it to world space through World.
        /// </summary>
        private static Vector3 BOMB_SPAWNING_POINT = new Vector3(-0.513f, 1.581f, 0.876f);

        public EnemyBomb(Effect shader)
            : base()
        {
            base.Load("Models/Enemies/enemy_bomb", shader);

            m_BonePoseCollector = new BonePoseCollector(this.Animator, BonePoseModelType.ENEMY_BOMB);

            // The controllers start disabled and non-looping, so each one plays exactly once per
            // throw, when the previous stage's AnimationEnded handler enables it.
            m_AnimationTakeBomb = new AnimationController(GameObject.Game, this.Animator.Animations["take_bomb"]);
            m_AnimationTakeBomb.IsLooping = false;
            m_AnimationTakeBomb.AnimationEnded += new EventHandler(m_AnimationTakeBomb_AnimationEnded);
            m_AnimationTakeBomb.Enabled = false;

            m_AnimationThrowBomb = new AnimationController(GameObject.Game, this.Animator.Animations["throw_bomb"]);
            m_AnimationThrowBomb.IsLooping = false;
            m_AnimationThrowBomb.AnimationEnded += new EventHandler(m_AnimationThrowBomb_AnimationEnded);
            m_AnimationThrowBomb.Enabled = false;

            m_AnimationGoToInitalPose = new AnimationController(GameObject.Game, this.Animator.Animations["go_to_initial_pose"]);
            m_AnimationGoToInitalPose.IsLooping = false;
            m_AnimationGoToInitalPose.AnimationEnded += new EventHandler(m_AnimationGoToInitalPose_AnimationEnded);
            m_AnimationGoToInitalPose.Enabled = false;

            m_Bullet = new BulletBomb();
            // Initialised with zero velocity, because this bomb only follows bones and is never
            // moved by its own motion.
            m_Bullet.Init(this.Position, Vector3.Zero, this, null);

            Health = 60;
            MaxHealth = 60;
            PointsWhenKilled = 325;

            m_WaitingTimeBetweenShots = 0.2f;
        }

        /// <summary>
        /// Resetting ElapsedTime to 0 makes throw_bomb play from its first frame on every cycle,
        /// not from where the previous throw stopped.
        /// </summary>
        private void m_AnimationTakeBomb_AnimationEnded(object sender, EventArgs e)
        {
            m_AnimationTakeBomb.Enabled = false;
            m_AnimationThrowBomb.ElapsedTime = 0;
            m_AnimationThrowBomb.Enabled = true;
            m_BonePoseCollector.AnimateArms(m_AnimationThrowBomb, null, 0);
            
            m_AttachBulletToFinger = true;
            m_ShowBullet = true;
        }

        /// <summary>
        /// Release point: detaching and hiding come before Fire, so the hand bomb is not drawn on
        /// the same frame the fired bomb appears.
        /// </summary>
        private void m_AnimationThrowBomb_AnimationEnded(object sender, EventArgs e)
        {
            m_AnimationThrowBomb.Enabled = false;
            m_AnimationGoToInitalPose.ElapsedTime = 0;
            m_AnimationGoToInitalPose.Enabled = true;
            m_BonePoseCollector.AnimateArms(m_AnimationGoToInitalPose, null, 0);

            m_AttachBulletToFinger = false;
            m_ShowBullet = false;

            Fire();
        }

        private void m_AnimationGoToInitalPose_AnimationEnded(object sender, EventArgs e)
        {
            m_AnimationGoToInitalPose.Enabled = false;
            // Closes the cycle; Reload starts the next one.
            FiringFinished();
        }

        public override void Draw(GameTime gameTime, Matrix? view, Matrix? projection)
        {
            base.Draw(gameTime, view, projection);

            // A dying enemy never draws the hand bomb, even when the flag is still set.
            if (m_ShowBullet && !Dying)
                m_Bullet.Draw(gameTime, view, projection);
        }

        public override void Update(GameTime gameTime)
        {
            base.Update(gameTime);

            if (m_AttachBulletToFinger)
            {
                // Absolute bone transform times Animator.World maps the bone's origin
                // (Vector3.Zero) to its world position.
                Matrix bonePoseTransform = this.Animator.GetAbsoluteTransform(this.Animator.BonePoses["b_vinger_onder_links"].Index) * this.Animator.World;
                Vector3 vector3BonePose = Vector3.Transform(Vector3.Zero, bonePoseTransform);
                m_Bullet.Position = vector3BonePose;
            }
            else
            {
                Matrix bonePoseTransform = this.Animator.GetAbsoluteTransform(this.Animator.BonePoses["b_rug"].Index) * this.Animator.World;
                Vector3 vector3BonePose = Vector3.Transform(Vector3.Zero, bonePoseTransform);
                
                // Lifts the resting bomb 0.4 units above the b_rug bone origin.
                vector3BonePose.Y += 0.4f;

                m_Bullet.Position = vector3BonePose;
            }

            // Shows the bomb halfway through take_bomb; for a 2-second take_bomb the bomb appears
            // once ElapsedTime reaches 1 second.
            if (m_AnimationTakeBomb.Enabled && m_AnimationTakeBomb.ElapsedTime >= m_AnimationTakeBomb.Duration / 2f)
            {
                m_ShowBullet = true;
            }
        }

        protected override Vector3 GetBulletSpawningPoint()
        {
            return Vector3.Transform(
                BOMB_SPAWNING_POINT,
                this.World);
        }

        protected override void Reload()
        {
            m_AnimationTakeBomb.ElapsedTime = 0;
            m_AnimationTakeBomb.Enabled = true;
            m_BonePoseCollector.AnimateArms(m_AnimationTakeBomb, null, 0);
            // Hidden until the halfway check in Update turns it back on.
            m_ShowBullet = false;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                m_AnimationTakeBomb.Dispose();
                m_AnimationThrowBomb.Dispose();
                m_AnimationGoToInitalPose.Dispose();
            }

            base.Dispose(disposing);
        }

        public override Vector3 GetEnemyHitPosition()
        {
            // Uses the same b_rug bone origin as the resting bomb, without the 0.4 lift.
            Matrix bonePoseTransform = this.Animator.GetAbsoluteTransform(this.Animator.BonePoses["b_rug"].Index) * this.Animator.World;
            return Vector3.Transform(Vector3.Zero, bonePoseTransform);
        }

        protected override Enemy GetNewInstance(Effect shader)
        {
            return new EnemyBomb(shader);
        }

        protected override Bullet GetNewBullet()
        {
            return new BulletBomb();
        }
    }
}
