using System;

namespace Bash.GameScreens
{
    /// <summary>
    /// Questa classe rappresenta una risoluzione dello schermo.
    /// </summary>
    public struct ScreenResolution : IComparable
    {
        public int Width;
        public int Height;

        /// <summary>
        /// Resolutions are ordered by width only, so two with equal width compare as equal. The
        /// argument must be a boxed ScreenResolution or the cast throws.
        /// </summary>
        public int CompareTo(object obj)
        {
            return Width.CompareTo(((ScreenResolution)obj).Width);
        }
    }
}
