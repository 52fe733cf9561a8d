/*
 * Marks a box-shaped level region that runs a callback on demand and can draw a marker model on
 * its floor. Each Execute call reads the keyboard and the first gamepad. It invokes the callback
 * and returns true when the zone's key is held, when Y is pressed, or when the key is Keys.None.
 * The second constructor hides the marker and sets the key to None, so that kind of zone fires on
 * every Execute call. IsCapableOfSelfDestruction only reports the flag given at construction.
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
    public class HotZone {

        private GameObject m_HotZoneIndicator;
        private bool m_CommitSuicide;
        private bool m_Visible = true;

        public Keys Key;
        public BoundingBox BoundingBox;
        public bool ShouldBeRemoved;

        public HotZone(Effect shader, BoundingBox boundingBox, HotZoneCallBack cb, bool commitSuicide){

            BoundingBox = boundingBox;
            CB = cb;
            // Copied when the zone is built, so rebinding Settings.KeyAction later does not change
            // zones that already exist.
            Key = Settings.KeyAction;
            m_CommitSuicide = commitSuicide;

            // The marker goes at the box's horizontal center on its lowest Y: for Min (0,0,0) and
            // Max (4,2,6) it lands at (2,0,3).
            Vector3 center = new Vector3(
                (boundingBox.Max.X + boundingBox.Min.X)/2,
                boundingBox.Min.Y, // Floor
                (boundingBox.Max.Z + boundingBox.Min.Z)/2 );

            m_HotZoneIndicator = new GameObject();
            m_HotZoneIndicator.Load("Models/Levels/OilRig/hotzoneindicator", shader);
            m_HotZoneIndicator.Position = center;
            m_HotZoneIndicator.Technique = TECHNIQUE.HotZone;
            m_HotZoneIndicator.Scale = 1.5f;
        }


        /**
         * A Hotzone that should be invisible
         */
        public HotZone(Effect shader, BoundingBox boundingBox, HotZoneCallBack cb, bool commitSuicide, bool visible) : this(shader, boundingBox, cb, commitSuicide){
            // Runs after the chained constructor, so it overrides the key that constructor copied
            // from Settings.
            m_Visible = visible;
            Key = Keys.None;
        }

        #region Callbacks
        private event HotZoneCallBack CB;
        #endregion
        

        #region Methods
        /*
         * Execute event
         */
        public virtual bool Execute(GameTime gameTime) {
            KeyboardState keyState = Keyboard.GetState();

            if (Key == Keys.None || keyState.IsKeyDown(Key) || GamePad.GetState(PlayerIndex.One).Buttons.Y == ButtonState.Pressed) {

                // Execute delegate
                CB(gameTime);

                return true;
            }

            return false;
        }
        public void Draw(GameTime gameTime) {
            if (!m_Visible) {
                return;
            }

            m_HotZoneIndicator.Draw(gameTime);
        }
        public bool IsCapableOfSelfDestruction() {
            return m_CommitSuicide;
        }
        #endregion
    }
}
