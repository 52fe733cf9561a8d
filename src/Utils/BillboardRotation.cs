namespace Bash.Utils
{
    /// <summary>
    /// Degrees for rotation
    /// </summary>
    public enum BillboardRotation
    {
        /// <summary>
        /// Rotations in 90-degree steps.
        /// </summary>
        Zero, Ninety, OneEighty, TwoSeventy
    }
}
