/*
 * Declares twenty technique names, Basic through HeroShadow, numbered 0 to 19 in declaration
 * order.
 */
namespace Bash.Utils
{
    public enum TECHNIQUE
    {
        Basic, Ghost, BoundingBox, ShadowMap, Shadow, Skybox, AnimationShadowMap, Animation, AnimationSpecular, Water, FireBullet, BioBubblerBullet, FrosterBullet, EnemyGunBullet, BossCanonBullet, HotZone, FightFireWithFire, HighVoltage, HitAnimation, HeroShadow
    }
}
