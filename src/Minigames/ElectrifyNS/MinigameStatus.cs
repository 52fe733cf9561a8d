/*
 * Declares four minigame statuses; INFO is value 0, followed by RUNNING, LOST and WON.
 */
namespace Bash.Minigames.ElectrifyNS
{
    public enum MinigameStatus
    {
        INFO,
        RUNNING,
        LOST,
        WON
    }
}
