/*
 * Declares four weapon kinds plus NONE, which is the last value, 4.
 */
namespace Bash.HeroNS
{
    public enum WeaponType { BIOBUBBLER, FROSTER, INFLAMINATOR, PULSATOR, NONE }
}
