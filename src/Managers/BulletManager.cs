/*
 * Keeps one static list of live bullets and drives them as a group: Init binds the shared bullet
 * textures to the effect, Add registers a bullet, and Update advances each bullet and drops
 * expired ones. Draw renders the bullets, using the shadow-map flag set by
 * EnableShadowMapRendering. CheckCollision lets another object consume the first bullet it
 * touches.
 */
using System.Collections.Generic;
using Bash.Bullets;
using Bash.GameObjects;
using Bash.Utils;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Graphics;

namespace Bash.Managers
{
    public static class BulletManager
    {
        private static List<Bullet> m_Bullets = new List<Bullet>();
        private static bool m_RenderShadowMap = false;

        /// <summary>
        /// Binds a 3D noise volume and one fire texture per bullet kind to named parameters of the
        /// given effect.
        /// </summary>
        public static void Init(ContentManager Content, Effect shader)
        { 
            Texture3D tex = Content.Load<Texture3D>("Shaders/NoiseVolume");
            Texture flameTexture = Content.Load<Texture>("Shaders/FireBase2");
            Texture FrosterTexture = Content.Load<Texture>("Shaders/FireBaseIceBlue");
            Texture BioBubblerTexture = Content.Load<Texture>("Shaders/FireBaseGreen");
            Texture EnemyGunTexture = Content.Load<Texture>("Shaders/FireBaseBlue");
            Texture BossCanonTexture = Content.Load<Texture>("Shaders/FireBaseBlack");

            shader.Parameters["BulletNoiseTexture"].SetValue(tex);
            shader.Parameters["FlameTexture"].SetValue(flameTexture);
            shader.Parameters["BioBubblerTexture"].SetValue(BioBubblerTexture);
            shader.Parameters["FrosterTexture"].SetValue(FrosterTexture);
            shader.Parameters["EnemyGunBulletTexture"].SetValue(EnemyGunTexture);
            shader.Parameters["BossCanonBulletTexture"].SetValue(BossCanonTexture);
        }

        public static void Add(Bullet bullet)
        {
            // The Contains check keeps the same bullet from being registered twice.
            if (!m_Bullets.Contains(bullet))
                m_Bullets.Add(bullet);
        }

        public static void Draw(GameTime gameTime)
        {
            foreach (var bullet in m_Bullets)
            {
                // The flag is pushed to each bullet just before it draws, so
                // EnableShadowMapRendering must be called before Draw for a given pass.
                bullet.EnableShadowMapRendering(m_RenderShadowMap);
                bullet.Draw(gameTime);
            }
        }

        public static void Update(GameTime gameTime)
        {
            foreach (var bullet in m_Bullets)
            {
                bullet.Update(gameTime);

                //Collision detection
                if (EnemyGroupManager.CheckCollision(bullet) || Main.GetHero().CheckCollision(bullet))
                    bullet.SetEndOfLife();

                if (bullet.IsEndOfLife())
                {
                    // Removing inside foreach invalidates the enumerator, so the loop stops at
                    // once. At most one expired bullet is removed per call; the others stay until
                    // later frames.
                    m_Bullets.Remove(bullet);
                    break;
                }
            }
        }

        public static void EnableShadowMapRendering(bool enable)
        {
            m_RenderShadowMap = enable;
        }

        public static bool CheckCollision(GameObject obj)
        {
            BoundingBox box = obj.BoundingBox;

            foreach (Bullet bullet in m_Bullets)
            {
                if (bullet.BoundingSphere.Intersects(box))
                {
                    // Takes the first intersecting bullet and returns at once, since removing
                    // inside foreach would break the loop; each call consumes at most one bullet.
                    m_Bullets.Remove(bullet);
                    return true;
                }
            }
            return false;
        }
    }
}
