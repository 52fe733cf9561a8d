/*
 * Declares three enemy kinds, ENEMY_GUN, ENEMY_BOMB and OILRIG_BOSS, numbered 0 to 2.
 */
namespace Bash.Enemies
{
    public enum EnemyType { ENEMY_GUN, ENEMY_BOMB, OILRIG_BOSS }
}
