using Microsoft.Xna.Framework;

namespace Bash.Minigames
{
    /// <summary>
    /// Callback wanneer een doelstelling succesvol is afgewerkt
    /// </summary>
    public delegate void SuccessAction();
}
