using Microsoft.Xna.Framework;

namespace Bash.Minigames
{
    /// <summary>
    /// Callback wanneer er iets is mislukt
    /// </summary>
    public delegate void FailAction();
}
