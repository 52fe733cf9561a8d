/*
 * Renders an instant beam shot rather than a travelling projectile. GetBullet hands out one
 * shared, reconfigured instance. Init puts its hit sphere at the target distance along the
 * velocity and loads glow settings into the global shader. Draw stretches a billboard from the
 * hero's weapon along the velocity heading, and Update marks the beam dead. BulletInflaminator
 * reuses all of this with its own damage, offsets, model and shader values; both classes share the
 * static offsets, so the last GetBullet called decides where Draw puts the beam.
 */
using System;
using Microsoft.Xna.Framework;
using Xclna.Xna.Animation;
using Bash.Utils;
using Microsoft.Xna.Framework.Graphics;
using Bash.HeroNS;

namespace Bash.Bullets
{
    public class BulletPulsator : Bullet
    {
        /// <summary>
        /// One instance per class: every GetBullet call returns this same object after resetting
        /// its damage and the shared offsets.
        /// </summary>
        private static BulletPulsator m_Bullet = new BulletPulsator();
        protected static float m_DistanceFromWeapon;
        protected static float m_VerticalDistance;

        /// <summary>
        /// Only Init writes this, and only when a target is given, so a later Init without a target
        /// keeps the previous distance; while it is still null, 3 is used.
        /// </summary>
        private static float? m_DistanceFromEnemy = null;

        public static BulletPulsator GetBullet()
        {
            m_Bullet.Damage = 1;
            m_DistanceFromWeapon = 1.1f;
            m_VerticalDistance = -0.43f;
            return m_Bullet;
        }

        public override void Init(Vector3 position, Vector3 velocity, GameObjects.GameObject owner, Vector3? targetPos)
        {
            base.Init(position, velocity, owner, targetPos);

            if (targetPos != null)
                m_DistanceFromEnemy = Vector3.Distance(owner.Position, targetPos.Value);

            // With position (0,1,0), velocity (0,0,1) and a target 10 away, the center lands at
            // (0,1,10).
            this.BoundingSphere.Center = position + velocity * (m_DistanceFromEnemy != null ? (float) m_DistanceFromEnemy : 3f);
            // base.Init makes a new sphere of radius 0.5 on every Init, so the beam's radius is 2.
            BoundingSphere.Radius *= 4.0f;

            // These go into the shader shared through Main, so they stay in effect until another
            // Init overwrites them.
            Main.GetShader().Parameters["Speed"].SetValue(1.86f);
            Main.GetShader().Parameters["VertNoise"].SetValue(0.78f);
            Main.GetShader().Parameters["SampleDist"].SetValue(0.0076f);
            Main.GetShader().Parameters["AmbientGlow"].SetValue(0f);
            Main.GetShader().Parameters["AmbientGlowHeightScale"].SetValue(0f);
            Main.GetShader().Parameters["Height"].SetValue(0.44f);
            Main.GetShader().Parameters["GlowFallOff"].SetValue(0.024f);
            Main.GetShader().Parameters["GlowStrength"].SetValue(144f);
            Main.GetShader().Parameters["Color"].SetValue(new Vector4(0.687301f, 0.481203f, 1f, 1f));
        }

        public override void Draw(GameTime gameTime, Matrix? view, Matrix? projection)
        {
            float scale = 3f;
            if (m_DistanceFromEnemy != null) 
                scale = m_DistanceFromEnemy.Value / 2.5f;
            ModelAnimator animation = Main.GetHero().GetWeapon().Animator;

            // The billboard is stretched along Y, pushed out by its scale plus the weapon offset,
            // laid flat by the 90° X turn, yawed to the velocity heading plus half a turn, and
            // moved to the hero weapon animator's position, not the bullet's.
            m_World = Matrix.CreateScale(1, scale, 1) * Matrix.CreateTranslation(0, -scale - m_DistanceFromWeapon, m_VerticalDistance) *
                Matrix.CreateRotationX(MathHelper.ToRadians(90)) * Matrix.CreateRotationY((float)Math.Atan2(m_Velocity.X, m_Velocity.Z) + (float)Math.PI) *
                Matrix.CreateTranslation(animation.World.Translation);
            Billboard.Draw(15, 15, BillboardRotation.Zero, TECHNIQUE.HighVoltage, m_World);

            GraphicsDevice.RenderState.AlphaBlendEnable = false;
        }

        public override void Update(GameTime gameTime)
        {
            // The beam is dead after its first update.
            m_IsDead = true;
        }
    }

    public class BulletInflaminator : BulletPulsator 
    {
        private static BulletInflaminator m_Bullet = new BulletInflaminator();
        
        /// <summary>
        /// Hides rather than overrides the base GetBullet.
        /// </summary>
        public new static Bullet GetBullet()
        {
            m_Bullet.Damage = 5;
            m_DistanceFromWeapon = 1.3f;
            m_VerticalDistance = 0.2f; 
            return m_Bullet;
        }

        public override void Init(Vector3 position, Vector3 velocity, GameObjects.GameObject owner, Vector3? targetPos)
        {
            base.Init(position, velocity, owner, targetPos);

            // Runs after base.Init, and the shader values below overwrite the ones base.Init just
            // set.
            base.Load("Models/Weapons/bullet", m_Shader);

            Main.GetShader().Parameters["Speed"].SetValue(0.2f);
            Main.GetShader().Parameters["VertNoise"].SetValue(0.88f);
            Main.GetShader().Parameters["SampleDist"].SetValue(0.08f);
            Main.GetShader().Parameters["AmbientGlow"].SetValue(0f);
            Main.GetShader().Parameters["AmbientGlowHeightScale"].SetValue(0f);
            Main.GetShader().Parameters["Height"].SetValue(0.44f);
            Main.GetShader().Parameters["GlowFallOff"].SetValue(0.052f);
            Main.GetShader().Parameters["GlowStrength"].SetValue(70f);
            Main.GetShader().Parameters["Color"].SetValue(new Vector4(1f, 0.468f, 0f, 1f));
        }
    }
}
