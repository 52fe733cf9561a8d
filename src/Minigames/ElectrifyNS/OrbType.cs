/*
 * Declares four orb kinds, XBOX_A, XBOX_B, XBOX_X and XBOX_Y, numbered 0 to 3.
 */
namespace Bash.Minigames.ElectrifyNS
{
    public enum OrbType
    {
        XBOX_A, XBOX_B, XBOX_X, XBOX_Y
    }
}
