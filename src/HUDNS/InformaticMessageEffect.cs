using System;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;

namespace Bash.HUDNS
{
    /// <summary>
    /// Enum geeft het gedrag van het bericht aan
    /// </summary>
    public enum InformaticMessageEffect
    {
        /// <summary>
        /// Decides how a message updates and when HasFinished returns true.
        /// </summary>
        POP_UP_AND_REMAIN_FOR_A_WHILE,
        POP_UP_AND_REMAIN_FOREVER,
        POP_UP_AND_FADE_OUT
    }
}
