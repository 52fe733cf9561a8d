using System;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;

namespace Bash.HUDNS
{
    /// <summary>
    /// Enum geeft het positie van de informatieve berichten aan
    /// </summary>
    public enum InformaticMessagePositioning
    {
        /// <summary>
        /// Where a message is drawn vertically. Horizontally it is always centred.
        /// </summary>
        TOP,
        MIDDLE,
        BOTTOM
    }
}
