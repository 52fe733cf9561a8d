using Microsoft.Xna.Framework;

namespace Bash.Minigames
{
    /// <summary>
    /// Callback voor het einde van de minigame
    /// </summary>
    /// <param name="won">indicatie gewonnen</param>
    public delegate void FinishAction(bool won);
}
