/*
 * Holds game-wide configuration as mutable static fields with defaults, and derives shadow
 * parameters from the Quality level.
 */
using Microsoft.Xna.Framework.Input;

namespace Bash.Utils {
    public static class Settings {

        public const string Filename = "settings.ini";

        // Config
        public static QualitySetting Quality = QualitySetting.MEDIUM;
        public static int SCREEN_WIDTH = 1024;
        public static int SCREEN_HEIGHT = 768;
        public static bool FULLSCREEN = true;
        public static bool SHADOWS_ON = true;
        public static int BRIGHTNESS = 30;
        public static bool AUTO_LOCK = true;

        // Control
        public static int MOUSE_SENSITIVITY = 70;
        public static bool INVERT_Y_AXIS = false;
        public static bool INVERT_X_AXIS = false;

        // Should the game reboot to effect the changes ?
        public static bool HasToReboot = false;

        /// <summary>
        /// Shadow map size per quality: LOW 512, MEDIUM 1024, HIGH 2048. Any other enum value falls
        /// back to the MEDIUM size.
        /// </summary>
        public static int SHADOW_MAP {
            get {
                switch (Quality) {
                    case QualitySetting.LOW: return 512;
                    case QualitySetting.MEDIUM: return 1024;
                    case QualitySetting.HIGH: return 2048;
                    default: return 1024;
                }
            }
        }

        /// <summary>
        /// LOW gives 0.95; every other quality, known or not, gives 0.9.
        /// </summary>
        public static float SHADOW_LAMBDA {
            get {
                switch (Quality) {
                    case QualitySetting.LOW: return 0.95f;
                    case QualitySetting.MEDIUM: return 0.9f;
                    case QualitySetting.HIGH: return 0.9f;
                    default: return 0.9f;
                }
            }
        }

        /// <summary>
        /// Shadow split count per quality is 2, 3 or 5, and an unknown value gets the MEDIUM count
        /// of 3.
        /// </summary>
        public static byte SHADOW_SPLITS {
            get {
                switch (Quality) {
                    case QualitySetting.LOW: return 2;
                    case QualitySetting.MEDIUM: return 3;
                    case QualitySetting.HIGH: return 5;
                    default: return 3;
                }
            }
        }


        /// <summary>
        /// Default key bindings. HotZone reads KeyAction only in its constructor, so a new action
        /// binding applies only to zones created afterwards.
        /// </summary>
        public static Keys KeyForward = Keys.W;
        public static Keys KeyBackward = Keys.S;
        public static Keys KeyStrafeLeft = Keys.A;
        public static Keys KeyStrafeRight = Keys.D;
        public static Keys KeyJump = Keys.Space;
        public static Keys KeyAction = Keys.F;
 }
}
