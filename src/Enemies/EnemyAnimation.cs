/*
 * Declares four enemy animation values; IDLE is value 0 and so the default.
 */
using Bash.Utils;

namespace Bash.Enemies
{
    public enum EnemyAnimation { IDLE, MOVING_FORWARD,MOVING_BACKWARD,PARTY }
}
