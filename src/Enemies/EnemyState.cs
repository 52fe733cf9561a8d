/*
 * Declares four enemy states; NONE is value 0 and so the default.
 */
using Bash.Utils;

namespace Bash.Enemies
{
	public enum EnemyState { NONE, CHECK_FIRE_POSIBILITY, RELOAD, WAITING}
}
