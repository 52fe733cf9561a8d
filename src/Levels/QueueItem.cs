using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework;

using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;

using Bash.GameObjects;
using System.Timers;

namespace Bash.Levels {
    /// <summary>
    /// Runs an action each frame for up to Duration seconds, or until the action reports it is
    /// done.
    /// </summary>
    public class QueueItem {

        private float m_ElapsedTime = 0; // part of the queue item's lifecircle that passed already
        private bool m_Finished = false; // if the action indicated it's own finiture


        public float Duration; // the duration of an instance in the queue

        // Constructor
        public QueueItem(float duration, QueueItemAction action) {
            Duration = duration;
            m_Action = action;
        }

        #region Callbacks
        private event QueueItemAction m_Action;
        #endregion


        /**
         * Calls methods and assigns variables.
         */
        public void Execute(GameTime gameTime) {

            // Uses <= so the action can also run on the frame where elapsed time equals Duration.
            // With Duration 1 at 60 fps, it runs about 61 times.
            if (m_ElapsedTime <= Duration) {
                m_Finished = m_Action(gameTime); // execute
            }

            // Elapsed time is counted in seconds, so Duration is in seconds too.
            m_ElapsedTime += (float)gameTime.ElapsedGameTime.TotalMilliseconds / 1000f; // calculate the time this instance has already been active
        }

        /**
         * Indicates if the processing of this item has finished, or if the entire method has result in an erroneous behaviour.
         */
        public bool HasFinished() {
            // Finished is overwritten by every call to the action, so the caller should drop the
            // item once this returns true.
            return m_Finished || m_ElapsedTime > Duration;
        }
    }
}
