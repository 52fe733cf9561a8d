/*
 * Declares five model kinds, HERO first and GARAGE_POORTEN last, numbered 0 to 4.
 */
namespace Bash.Utils
{
    public enum BonePoseModelType { HERO, ENEMY_BOMB, ENEMY_GUN, OILRIG_BOSS, GARAGE_POORTEN }
}
