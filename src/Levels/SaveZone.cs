/*
 * A hot zone that, when it fires, hands a stored spawn point and rotation to its own callback
 * along with the game time. It is built invisible with Keys.None and the self-destruction flag
 * set, so it fires on each Execute call.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.GamerServices;
using Bash.Utils;
using Bash.GameObjects;
using System.Timers;

namespace Bash.Levels {
    public class SaveZone : HotZone {

        private Vector3 m_SpawnPoint;
        private float m_SpawnRotation;

        public SaveZone(Effect shader, BoundingBox boundingBox, SaveZoneCallBack cb, Vector3 spawnPoint, float spawnRotation)
            : base(shader, boundingBox, null, true, false) {
                m_SpawnPoint = spawnPoint;
                m_SpawnRotation = spawnRotation;
                CB = cb;
        }

        #region Callbacks
        /// <summary>
        /// Separate from the base class's private event, which stays null here. The overridden
        /// Execute raises only this one.
        /// </summary>
        private event SaveZoneCallBack CB;
        #endregion

        public override bool Execute(GameTime gameTime) {
            KeyboardState keyState = Keyboard.GetState();

            if (Key == Keys.None || keyState.IsKeyDown(Key) || GamePad.GetState(PlayerIndex.One).Buttons.Y == ButtonState.Pressed) {

                // Execute delegate
                CB(gameTime, m_SpawnPoint, m_SpawnRotation);

                return true;
            }

            return false;
        }
    }
}
