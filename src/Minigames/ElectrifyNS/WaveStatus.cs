/*
 * Declares three wave statuses; RUNNING is value 0 and so the default.
 */
namespace Bash.Minigames.ElectrifyNS
{
    public enum WaveStatus
    {
        RUNNING,
        FAILED,
        SUCCEEDED
    }
}
