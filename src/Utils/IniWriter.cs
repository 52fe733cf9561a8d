/*
 * Saves the current Settings to storage in the same key = value form that IniReader parses. Save
 * only opens the device selector; GetDevice writes once a connected device is chosen and ignores
 * Write's result. Write builds the whole text first, then creates or overwrites the file named by
 * Settings.Filename in the Bash container; IO failures give false.
 */
using System;
using System.IO;
using System.Text;

using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Storage;
using Microsoft.Xna.Framework.GamerServices;

namespace Bash.Utils
{
    // Used for making an ini file named settings.ini used for reading and writing options to file.

    public static class IniWriter
    {
        /// <summary>
        /// Set by each selection in GetDevice and used by Write.
        /// </summary>
        private static StorageDevice m_Device;

        private static void GetDevice(IAsyncResult result)
        {
            m_Device = Guide.EndShowStorageDeviceSelector(result);

            // A cancelled or disconnected selection writes nothing.
            if (m_Device != null && m_Device.IsConnected)
            {
                Write(Settings.Filename);
            }
        }

        // Write Special Methods --------------------------------------

        public static void Save()
        {
            Guide.BeginShowStorageDeviceSelector(PlayerIndex.One, GetDevice, null);    
        }

        private static bool Write(string filename)
        {
            try
            {
                StringBuilder sb = new StringBuilder();

                sb.Append("[screen]");
                sb.Append("\nscreen_width = ");      sb.Append(Settings.SCREEN_WIDTH);
                sb.Append("\nscreen_height = ");     sb.Append(Settings.SCREEN_HEIGHT);
                // Booleans go out as lowercase true or false, and IniReader treats only true as
                // set.
                sb.Append("\nfullscreen = ");        sb.Append((Settings.FULLSCREEN) ? "true" : "false");
                sb.Append("\nbrightness = ");        sb.Append(Settings.BRIGHTNESS);

                sb.Append("\n\n");
                // IniReader's pattern skips this ; comment line and the [section] headers.
                sb.Append("; off, low, medium, high");
                sb.Append("\n[quality]");
                sb.Append("\nshadows = ");
                    // With shadows off, the line reads off whatever Quality holds. Otherwise the
                    // Quality name is lower-cased with the invariant culture, so
                    // QualitySetting.HIGH becomes high.
                    if (!Settings.SHADOWS_ON)
                    {
                        sb.Append("off");
                    }
                    else
                    {
                        sb.Append(Settings.Quality.ToString().ToLower(System.Globalization.CultureInfo.InvariantCulture));
                    }

                sb.Append("\n\n");
                sb.Append("[keys]");
                // Keys go out as integer codes, which IniReader casts back to Keys.
                sb.Append("\nforward = ");           sb.Append((int)Settings.KeyForward);
                sb.Append("\nbackward = ");          sb.Append((int)Settings.KeyBackward);
                sb.Append("\nstrafe_left = ");       sb.Append((int)Settings.KeyStrafeLeft);
                sb.Append("\nstrafe_right = ");      sb.Append((int)Settings.KeyStrafeRight);
                sb.Append("\njump = ");              sb.Append((int)Settings.KeyJump);
                sb.Append("\naction = ");            sb.Append((int)Settings.KeyAction);
                
                sb.Append("\n\n");
                sb.Append("[other]");
                sb.Append("\nmouse_sensitivity = ");  sb.Append(Settings.MOUSE_SENSITIVITY);
                sb.Append("\ninvert_y_axis = ");      sb.Append((Settings.INVERT_Y_AXIS) ? "true" : "false");
                sb.Append("\ninvert_x_axis = ");      sb.Append((Settings.INVERT_X_AXIS) ? "true" : "false");

                sb.Append("\n");

                // The container is opened only after the text is built, and FileMode.Create below
                // replaces any existing file whole.
                using (StorageContainer container = m_Device.OpenContainer("Bash"))
                {
                    // Combine the container path and the filename
                    string filePath = Path.Combine(container.Path, filename);

                    // Open File
                    using (FileStream stream = File.Open(filePath, FileMode.Create))
                    {
                        // Write file
                        byte[] buffer = new UTF8Encoding(false).GetBytes(sb.ToString());

                        // Written as UTF-8 without a byte order mark, the same encoding IniReader
                        // decodes with.
                        stream.Write(buffer, 0, buffer.Length);
                    }
                }

                return true;
            }
            catch (DirectoryNotFoundException)
            {
                return false;
            }
            catch (FileNotFoundException)
            {
                return false;
            }
            catch (IOException)
            {
                // The two specific catches derive from IOException, so each IO failure returns
                // false; other exceptions propagate.
                return false;
            }
        }
    }
}
