namespace Bash.Utils
{
    /// <summary>
    /// The quality setting
    /// </summary>
    public enum QualitySetting
    {
        /// <summary>
        /// The quality levels, from lowest to highest.
        /// </summary>
        LOW, MEDIUM, HIGH
    }
}
