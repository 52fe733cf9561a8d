namespace Bash.Minigames
{
    /// <summary>
    /// De typen minigames
    /// </summary>
    public enum MinigameType { ELECTRIFY }
}
