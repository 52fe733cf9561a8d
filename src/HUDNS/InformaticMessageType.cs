/*
 * Declares the ten message kinds that InformaticMessage turns into sprite regions.
 */
using System;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;

namespace Bash.HUDNS
{
    /// <summary>
    /// Enum geeft de verschillende soorten informatieve berichten aan
    /// </summary>
    public enum InformaticMessageType
    {
        /// <summary>
        /// Each value has its own case in the InformaticMessage constructor; a new value needs one
        /// there too, or its region stays empty.
        /// </summary>
        FORGOT_TO_KILL_SOME_ENEMIES,

        ELEVATOR_WON,
        ELEVATOR_LOST,

        KRAAN_WON,
        KRAAN_LOST,

        ELECTRIFY_PERFECT,
        ELECTRIFY_INFO,

        PICKED_UP_INFLAMINATOR,
        PICKED_UP_BIOBUBBLER,

        SAVE_CHECKPOINT
    }
}
