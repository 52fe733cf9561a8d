/*
 * Loads saved options from a storage device into the static Settings fields. Load only opens the
 * device selector; its callback, GetDevice, calls Read when a connected device was chosen, so
 * settings change some time after Load returns. Read opens the file named by Settings.Filename in
 * the Bash container, reads it whole, splits it into lines and applies each key = value line it
 * recognises. Unknown keys, section headers, comment lines and values that fail to parse leave the
 * current Settings unchanged.
 */
using System;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;

using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Storage;
using Microsoft.Xna.Framework.GamerServices;

using Bash.HeroNS;

namespace Bash.Utils
{
    public static class IniReader
    {
        /// <summary>
        /// Set by GetDevice and read by Read; it holds the device from the latest selection.
        /// </summary>
        private static StorageDevice m_Device;

        private static void GetDevice(IAsyncResult result)
        {
            m_Device = Guide.EndShowStorageDeviceSelector(result);

            // A cancelled selection gives no device, and the defaults stay.
            if (m_Device != null && m_Device.IsConnected)
            {
                // Read's result is not used, so a failed read simply leaves the present values.
                Read(Settings.Filename);
            }
        }

        // Load Methods -----------------------------------------------

        public static void Load()
        {
            Guide.BeginShowStorageDeviceSelector(PlayerIndex.One, GetDevice, null);
        }

        private static bool Read(string filename)
        {
            try
            {
                using (StorageContainer container = m_Device.OpenContainer("Bash"))
                {
                    // Combine the container path and the filename
                    string filePath = Path.Combine(container.Path, filename);

                    // Check if settings exist.
                    if (!File.Exists(filePath))
                    {
                        System.Console.WriteLine("settings file doesn't exists");
                        // With no file, Read stops here and Settings keep their present values.
                        return false;
                    }


                    string[] lines = null;

                    using (FileStream stream = File.Open(filePath, FileMode.Open, FileAccess.Read))
                    {
                        byte[] buffer = new byte[1024];

                        UTF8Encoding encoding = new UTF8Encoding(false);

                        string fileContent = "";

                        int bytesRead;

                        // Reads 1024 bytes at a time until Read returns 0 at end of file, decoding
                        // each chunk as UTF-8 and appending it.
                        while ((bytesRead = stream.Read(buffer, 0, buffer.Length)) > 0)
                        {
                            fileContent += encoding.GetString(buffer, 0, bytesRead);
                        }

                        lines = fileContent.Split('\n');
                    }

                    // setter,value
                    Regex exercise = new Regex("^([^;\\[]\\w*)\\s*=\\s*((?:\\w|\\d|\\.)*)$");

                    // The pattern needs a first character other than ; or [, so comment lines and
                    // [section] headers never match, and the value may hold only word characters
                    // and dots. For example, screen_width = 1280 gives setter screen_width and
                    // value 1280, while a value such as -5 fails to match and the line is ignored.
                    foreach (string line in lines)
                    {
                        Match match = exercise.Match(line);

                        if (match.Success)
                        {
                            string setter = match.Groups[1].Value;
                            string value  = match.Groups[2].Value;

                            switch (setter)
                            {
                                case "screen_width": 
                                    int screenWidth = 0;  

                                    // A value that is not an integer skips to the next line;
                                    // continue here applies to the foreach, not the switch.
                                    if (!Int32.TryParse(value, out screenWidth))
                                    {
                                        continue;
                                    }

                                    Settings.SCREEN_WIDTH = screenWidth;

                                    break;
                                case "screen_height": 
                                    int screenHeight = 0;

                                    if (!Int32.TryParse(value, out screenHeight))
                                    {
                                        continue;
                                    }

                                    Settings.SCREEN_HEIGHT = screenHeight;

                                    break;
                                case "mouse_sensitivity": 
                                    int mouseSensitivity = 0;  
                                
                                    if (!Int32.TryParse(value, out mouseSensitivity))
                                    {
                                        continue;
                                    }

                                    // Clamped to 0–100, so 150 becomes 100.
                                    Settings.MOUSE_SENSITIVITY = (int)MathHelper.Clamp((float)mouseSensitivity, 0, 100);

                                    break;
                                case "invert_y_axis": 
                                    // Only the exact lowercase text true gives true; any other
                                    // value, an empty one included, gives false.
                                    Settings.INVERT_Y_AXIS = (value == "true");  

                                    break;
                                case "invert_x_axis": 
                                    Settings.INVERT_X_AXIS = (value == "true");  
                            
                                    break;
                                case "brightness":    
                                    int brightness = 0;

                                    // Parsed with the invariant culture, then clamped to 10–90, so
                                    // 5 becomes 10 and 95 becomes 90.
                                    if (!Int32.TryParse(value, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, out brightness))
                                    {
                                        continue;
                                    }
                            
                                    Settings.BRIGHTNESS = (int)MathHelper.Clamp((float)brightness, 10, 90);

                                    break;     
                                case "fullscreen": 
                                    Settings.FULLSCREEN = (value == "true");  

                                    break;
                                case "shadows":
                                    // The value off only clears SHADOWS_ON and leaves Quality as
                                    // it was. The values low and high set Quality without setting
                                    // SHADOWS_ON back to true. Any other value, medium or empty
                                    // included, gives MEDIUM.
                                    switch (value)
                                    {
                                        case "off":
                                            Settings.SHADOWS_ON = false;

                                            break;
                                        case "low":
                                            Settings.Quality = QualitySetting.LOW;

                                            break;
                                        case "high":
                                            Settings.Quality = QualitySetting.HIGH;

                                            break;
                                        default:
                                            Settings.Quality = QualitySetting.MEDIUM;

                                            break;
                                    }

                                    break;
                                case "forward":
                                    // Key bindings are stored as integer key codes; see
                                    // ConvertStringToKeys.
                                    Settings.KeyForward     = ConvertStringToKeys(value);  

                                    break;
                                case "backward":
                                    Settings.KeyBackward    = ConvertStringToKeys(value); 
 
                                    break;
                                case "strafe_left": 
                                    Settings.KeyStrafeLeft  = ConvertStringToKeys(value);   
  
                                    break;
                                case "strafe_right": 
                                    Settings.KeyStrafeRight = ConvertStringToKeys(value);    
   
                                    break;
                                case "jump": 
                                    Settings.KeyJump = ConvertStringToKeys(value);       
    
                                    break;
                                case "action": 
                                    Settings.KeyAction = ConvertStringToKeys(value);     
     
                                    break;
                            }
                        }
                    }
                }

                // Returns true once the file was read, even if no line matched.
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
                // DirectoryNotFoundException and FileNotFoundException both derive from
                // IOException, so every IO failure here gives false; other exception types are not
                // caught.
                return false;
            }
        }

        // Private special methods (Helpers) --------------------------

        private static Keys ConvertStringToKeys(string input)
        {
            int num;

            // A number is cast straight to Keys, matching the integer codes IniWriter writes. Text
            // that is not a number, a key name included, gives Keys.None.
            if (Int32.TryParse(input, out num))
            {
                return (Keys)num;
            }

            return Keys.None;
        }
    }
}
