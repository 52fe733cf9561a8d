/*
 * Maps each TECHNIQUE value to the name of the matching technique in the shader effect, and falls
 * back to a basic technique for values it does not list.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Xclna.Xna.Animation;

namespace Bash.Utils
{
    public static class EffectHelper
    {
        /// <summary>
        /// Converts the technique to the readable technique in the shader
        /// </summary>
        /// <param name="technique"></param>
        /// <returns></returns>
        public static string GetTechnique(TECHNIQUE technique)
        {
            // Each listed case returns the enum member's own name, so a technique added to the
            // enum needs a case here with the exact name used in the shader.
            switch (technique)
            {
                case TECHNIQUE.BoundingBox:
                    return "BoundingBox";
                case TECHNIQUE.ShadowMap:
                    return "ShadowMap";
                case TECHNIQUE.Shadow:
                    return "Shadow";
                case TECHNIQUE.Skybox:
                    return "Skybox";
                case TECHNIQUE.AnimationShadowMap:
                    return "AnimationShadowMap";
                case TECHNIQUE.Animation:
                    return "Animation";
                case TECHNIQUE.AnimationSpecular:
                    return "AnimationSpecular";
                case TECHNIQUE.Water:
                    return "Water";
                case TECHNIQUE.FireBullet:
                    return "FireBullet";
                case TECHNIQUE.BioBubblerBullet:
                    return "BioBubblerBullet";
                case TECHNIQUE.FrosterBullet:
                    return "FrosterBullet";
                case TECHNIQUE.EnemyGunBullet:
                    return "EnemyGunBullet";
                case TECHNIQUE.BossCanonBullet:
                    return "BossCanonBullet";
                case TECHNIQUE.HotZone:
                    return "HotZone";
                case TECHNIQUE.FightFireWithFire:
                    return "FightFireWithFire";
                case TECHNIQUE.HighVoltage:
                    return "HighVoltage";
                case TECHNIQUE.Ghost:
                    return "Ghost";
                case TECHNIQUE.HitAnimation:
                    return "HitAnimation";
                case TECHNIQUE.HeroShadow:
                    return "HeroShadow";
            }

            // Any value without a case, including newly added enum members, falls through to Basic
            // instead of failing.
            return "Basic";
        }
    }
}
