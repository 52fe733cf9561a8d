/*
 * An options screen with three settings in one row: invert Y, invert X and brightness, all drawn
 * over a full-screen background. LoadContent builds the buttons, then the text labels, then sets
 * each button from the global Settings. Each Update runs keyboard handling and then gamepad
 * handling. Both read the shared previous input states in GameScreenManager and change the same
 * selection and edit state. In browse mode, left and right move between buttons, and confirm puts
 * the hovered button into edit mode, where left and right cycle its options. After editing ends,
 * the next browse pass hands the button to ApplySettings, which writes Settings, reloads it and
 * saves it.
 */
using System;
using System.Globalization;
using System.Collections.Generic;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Bash.Managers;
using Bash.Utils;

namespace Bash.GameScreens
{
    public class OptionXBoxScreen : GameScreen
    {
        /// <summary>
        /// Horizontal anchors in unscaled layout units; every use multiplies them by
        /// Main.SCALE_FACTOR_WIDTH, and vertical values by Main.SCALE_FACTOR_HEIGHT.
        /// </summary>
        const float LABELS_LEFT = 70;
        const float VALUES_LEFT = 370;
        const float LABELS_RIGHT = 650;
        const float VALUES_RIGHT = 750;
        const float LABELS_RIGHT_START_Y = 230;
        const float LABELS_LEFT_START_Y = 230;
        const float LABELS_SPACING_Y = 55;
        const int LABEL_COUNT_LEFT = 3;

        private Texture2D m_OptionsMenuTexture;
        private SpriteFont m_Font16;

        /// <summary>
        /// Parallel lists filled by SetupLabels. Entry i of each list together describes label i,
        /// so the texts, positions and colours must stay in the same order.
        /// </summary>
        private List<TextLabel> m_TextLabels;
        private List < string > m_LabelTexts;
        private List<Color> m_LabelColours;
        private List<Vector2> m_LabelPositions;
        /// <summary>
        /// Sprite-sheet regions for the idle and hovered look, shared by all three buttons.
        /// </summary>
        private Rectangle m_NormalRect;
        private Rectangle m_SmallHoverRect;
        /// <summary>
        /// Green is used for labels, blue for a button's normal text and yellow for its active
        /// text.
        /// </summary>
        private Color m_Green;
        private Color m_Blue;
        private Color m_Yellow;
        private List<OptionScreenButton> m_Buttons;
        /// <summary>
        /// Index into m_Buttons of the hovered button. It starts at 0 (the Y-axis button) and
        /// changes only through a button's ActionIndices.
        /// </summary>
        private int m_CurrentActiveItem;
        /// <summary>
        /// True while the hovered button is in edit mode. Input then changes its option instead of
        /// moving between buttons.
        /// </summary>
        private bool m_ButtonActivated;
        /// <summary>
        /// The button whose edited value waits to be committed; the next browse-mode pass passes it
        /// to ApplySettings and clears it.
        /// </summary>
        private OptionScreenButton m_ActivatedButton; 
        /// <summary>
        /// Copy of the settings values read in LoadSettings.
        /// </summary>
        private LocalSettings m_StoredSettings; 


        /// <summary>
        /// Order matters: the sprite sheet and font must be loaded before SetupButtons uses them,
        /// and the colours must be set before buttons and labels copy them.
        /// </summary>
        public override void LoadContent(ContentManager content, GraphicsDevice graphicsDevice, Effect shader, GAMESCREENTYPE quitScreenType)
        { 
            // Stored first because SetupButtons and SetupPositions read Viewport.Width to centre
            // the middle column.
            this.m_GraphicsDevice = graphicsDevice;
            m_OptionsMenuTexture = content.Load<Texture2D>("Screens/menu-options-xbox");
            m_ScreenType = GAMESCREENTYPE.OPTIONS;
            m_QuitScreenType = quitScreenType;
            m_SpriteSheet = content.Load<SpriteSheetRuntime.SpriteSheet>("Screens/SpriteSheet");

            m_Font16 = content.Load<SpriteFont>("Fonts/BashFont16");

            m_Green = new Color(168, 255, 0);
            m_Blue = new Color(0, 179, 255);
            m_Yellow = new Color(255, 180, 0);

            SetupButtons();
            SetupLabels();
            // Runs after SetupButtons, because it walks m_Buttons to select each button's current
            // option.
            LoadSettings();
        }

        /// <summary>
        /// Fills the three parallel lists, then builds one TextLabel per text using the same index
        /// into positions and colours, all with m_Font16.
        /// </summary>
        private void SetupLabels()
        {
            SetupPositions();
            SetupLabelText();
            SetupLabelColours();
         
            m_TextLabels = new List<TextLabel>();
            // The loop is bounded by the text count, so positions and colours need at least as
            // many entries as there are texts.
            for(int i = 0; i < m_LabelTexts.Count; i++)
            {
                TextLabel label = new TextLabel();
                label.Text = m_LabelTexts[i];
                label.Position = m_LabelPositions[i];
                label.Color = m_LabelColours[i];
                label.Font = m_Font16;
              
                m_TextLabels.Add(label);
            }
        }

        /// <summary>
        /// All labels share the scaled row y = 580. The middle label is placed relative to the
        /// screen centre; with a 1280-wide viewport its x is 640 - 150 * SCALE_FACTOR_WIDTH.
        /// Viewport.Width / 2 is integer division.
        /// </summary>
        private void SetupPositions()
        {
            m_LabelPositions = new List<Vector2>();  
            m_LabelPositions.Add(new Vector2(LABELS_LEFT * Main.SCALE_FACTOR_WIDTH, 580 * Main.SCALE_FACTOR_HEIGHT)); //Labels Left
            m_LabelPositions.Add(new Vector2((m_GraphicsDevice.Viewport.Width / 2) - 150 * Main.SCALE_FACTOR_WIDTH, 580 * Main.SCALE_FACTOR_HEIGHT));
            m_LabelPositions.Add(new Vector2(LABELS_RIGHT * Main.SCALE_FACTOR_WIDTH, 580 * Main.SCALE_FACTOR_HEIGHT)); //Labels Right
          
            
        }

        private void SetupLabelText()
        {
            m_LabelTexts = new List<string>();
            m_LabelTexts.Add("INVERT Y-AXIS");
            m_LabelTexts.Add("INVERT X-AXIS");
            m_LabelTexts.Add("BRIGHTNESS");
            
        }

        private void SetupLabelColours()
        {
            m_LabelColours = new List<Color>();
            m_LabelColours.Add(m_Green);
            m_LabelColours.Add(m_Green);
            m_LabelColours.Add(m_Green);
            
        }

        /// <summary>
        /// Builds the three option buttons in index order 0 = Y axis, 1 = X axis, 2 = brightness.
        /// The ActionIndices and m_CurrentActiveItem rely on these indices.
        /// </summary>
        private void SetupButtons()
        {
            m_Buttons = new List<OptionScreenButton>();
            m_NormalRect = m_SpriteSheet.SourceRectangle("menu-options-normal");
            m_SmallHoverRect = m_SpriteSheet.SourceRectangle("menu-options-smallhover");

            OptionScreenButton button;

            // Offsets in layout units: VALUE_OFFSET places a button's value text to the right of
            // its label, and VALUE_OFFSET2 (negative) is subtracted, which moves the button itself
            // right.
            const int VALUE_OFFSET = 190;
            const int VALUE_OFFSET2 = -150;

            //Invert Y Axis
            button = new OptionScreenButton(m_SpriteSheet.Texture, m_NormalRect, m_SmallHoverRect, GAMESCREENTYPE.NONE, (int)((LABELS_LEFT - VALUE_OFFSET2) * Main.SCALE_FACTOR_WIDTH - 20 * Main.SCALE_FACTOR_WIDTH), (int)(572 * Main.SCALE_FACTOR_HEIGHT), m_Font16, 0.7f);
            // Worked numbers: the button x is (70 + 150) * w - 20 * w = 200 * w and its text x is
            // (70 + 190 - 28) * w = 232 * w, where w is SCALE_FACTOR_WIDTH.
            button.SetTextPosition(new Vector2((LABELS_LEFT + VALUE_OFFSET)* Main.SCALE_FACTOR_WIDTH - 28 * Main.SCALE_FACTOR_WIDTH, 580 * Main.SCALE_FACTOR_HEIGHT));
            button.ActiveColor = m_Yellow;
            button.NormalColor = m_Blue;
            // Left and right form a ring across the row: right goes 0 to 1 to 2 and back to 0, and
            // left goes the other way, so neither end is a dead stop.
            button.ActionIndices.Left = 2;
            button.ActionIndices.Right = 1;
            button.IsKeyButton = false;
            button.AddOption("NORMAL");
            button.AddOption("INVERTED");
            button.ButtonType = ButtonType.INVERT_Y_AXIS;
            m_Buttons.Add(button);

            //Invert X Axis
            button = new OptionScreenButton(m_SpriteSheet.Texture, m_NormalRect, m_SmallHoverRect, GAMESCREENTYPE.NONE, (int)((m_GraphicsDevice.Viewport.Width / 2) - (25 * Main.SCALE_FACTOR_WIDTH)), (int)(572 * Main.SCALE_FACTOR_HEIGHT), m_Font16, 0.7f);
            // The middle button starts 25 scaled units left of the screen centre, and its text
            // starts 5 units right of it.
            button.SetTextPosition(new Vector2((m_GraphicsDevice.Viewport.Width / 2) + 5 * Main.SCALE_FACTOR_WIDTH, 580 * Main.SCALE_FACTOR_HEIGHT));
            button.ActiveColor = m_Yellow;
            button.NormalColor = m_Blue;
            button.ActionIndices.Left = 0;
            button.ActionIndices.Right = 2;
            button.IsKeyButton = false;
            button.AddOption("NORMAL");
            button.AddOption("INVERTED");
            button.ButtonType = ButtonType.INVERT_X_AXIS;
            m_Buttons.Add(button);

            //Brightness
            button = new OptionScreenButton(m_SpriteSheet.Texture, m_NormalRect, m_SmallHoverRect, GAMESCREENTYPE.NONE, (int)((LABELS_RIGHT - VALUE_OFFSET2 - 40) * Main.SCALE_FACTOR_WIDTH), (int)(572 * Main.SCALE_FACTOR_HEIGHT), m_Font16, 0.7f);
            // The button x is (650 + 150 - 40) * w = 760 * w and its text x is (650 + 190 - 30) *
            // w = 810 * w.
            button.SetTextPosition(new Vector2((LABELS_RIGHT + VALUE_OFFSET - 30) * Main.SCALE_FACTOR_WIDTH, 580 * Main.SCALE_FACTOR_HEIGHT));
            button.ActionIndices.Left = 1;
            button.ActionIndices.Right = 0;
            button.ActiveColor = m_Yellow;
            button.NormalColor = m_Blue;
            button.IsKeyButton = false;
            // These strings must match Settings.BRIGHTNESS.ToString in LoadSettings, and
            // ApplySettings parses them back with Int32.Parse, so each option has to be a plain
            // invariant-culture integer.
            button.AddOption("10");
            button.AddOption("20");
            button.AddOption("30");
            button.AddOption("40");
            button.AddOption("50");
            button.AddOption("60");
            button.AddOption("70");
            button.AddOption("80");
            button.AddOption("90");
            button.ButtonType = ButtonType.BRIGHTNESS;
            m_Buttons.Add(button);
            // Marks the starting button (index 0 by default) as hovered, so one button is
            // highlighted before any input arrives.
            m_Buttons[m_CurrentActiveItem].SetHovered(true);
        }
        
      
              
        /// <summary>
        /// Selects each button's option from the current global Settings and records the same
        /// values in m_StoredSettings. The axis flags map true to "INVERTED" and false to "NORMAL".
        /// </summary>
        private void LoadSettings()
        {
            foreach(OptionScreenButton button in m_Buttons)
            {
                switch (button.ButtonType)
                {
                    case ButtonType.INVERT_Y_AXIS:
                        button.ChangeToOption(Settings.INVERT_Y_AXIS ? "INVERTED" : "NORMAL");
                        m_StoredSettings.INVERT_Y_AXIS = Settings.INVERT_Y_AXIS;
                        break;
                    case ButtonType.INVERT_X_AXIS:
                        button.ChangeToOption(Settings.INVERT_X_AXIS ? "INVERTED" : "NORMAL");
                        m_StoredSettings.INVERT_X_AXIS = Settings.INVERT_X_AXIS;
                        break;
                    case ButtonType.BRIGHTNESS:
                        // Invariant culture keeps the number text the same as the option strings,
                        // whatever the system locale; for example 50 gives "50".
                        button.ChangeToOption(Settings.BRIGHTNESS.ToString(CultureInfo.InvariantCulture));
                        m_StoredSettings.BRIGHTNESS = Settings.BRIGHTNESS;
                        break;         
                }
            }

        }


        /// <summary>
        /// Commits one button's chosen option to the global Settings. The axis buttons compare
        /// against "INVERTED", and brightness parses the number.
        /// </summary>
        private static void ApplySettings(OptionScreenButton button)
        {
            switch (button.ButtonType)
            {
                case ButtonType.INVERT_Y_AXIS:
                    Settings.INVERT_Y_AXIS = button.GetCurrentOption() == "INVERTED";
                    break;
                case ButtonType.INVERT_X_AXIS:
                    Settings.INVERT_X_AXIS = button.GetCurrentOption() == "INVERTED";
                    break;
                case ButtonType.BRIGHTNESS:
                    Settings.BRIGHTNESS = Int32.Parse(button.GetCurrentOption(),CultureInfo.InvariantCulture);
                    // Called after the new brightness is stored, so it reads the updated
                    // Settings.BRIGHTNESS.
                    Lighting.Sun.SetBrightness();
                    break;   
            }
            // Makes the committed value the button's new baseline, so a later cancel goes back to
            // this value rather than the one from load time.
            button.SetInitialValue();
            // Reloads the game from the changed Settings, then IniWriter.Save writes them out;
            // this runs on every commit, even if the value did not change.
            Main.ReloadSettings();
            IniWriter.Save();
        }

      

        /// <summary>
        /// Keyboard first, then gamepad. Both change m_ButtonActivated and m_CurrentActiveItem, so
        /// in one frame the gamepad sees any state the keyboard just changed.
        /// </summary>
        public override void Update(GameTime gameTime)
        {
            CheckKeyboard(gameTime);
            CheckGamePad(gameTime);

            // The buttons here are built with GAMESCREENTYPE.NONE, and the hovered button's screen
            // type is passed on to the screen manager each frame.
            m_NextScreenType = m_Buttons[m_CurrentActiveItem].GetScreenType();
        }

        /// <summary>
        /// Keyboard handling in two modes chosen by m_ButtonActivated: browse (move between
        /// buttons, commit pending edits, quit) or edit (cycle or cancel). After that comes the
        /// Enter handling, which enters or leaves edit mode.
        /// </summary>
        private void CheckKeyboard(GameTime gameTime)
        {
            KeyboardState kbState = Keyboard.GetState();

            //Down
            if (!m_ButtonActivated)
            {
                // A key acts only on the frame it goes from up to down against the shared previous
                // state, so holding a key moves one step.
                if (kbState.IsKeyDown(Keys.Down) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Down))
                {
                    if (m_Buttons[m_CurrentActiveItem].ActionIndices.Down != -1)
                    {
                        Sound.MenuClick();
                        // The target comes from the current button's ActionIndices; -1 means no
                        // neighbour in that direction, and then no sound plays and nothing moves.
                        m_CurrentActiveItem = m_Buttons[m_CurrentActiveItem].ActionIndices.Down;
                    }
                }

                //Up
                if (kbState.IsKeyDown(Keys.Up) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Up))
                {
                    if (m_Buttons[m_CurrentActiveItem].ActionIndices.Up != -1)
                    {
                        Sound.MenuClick();
                        m_CurrentActiveItem = m_Buttons[m_CurrentActiveItem].ActionIndices.Up;
                    }
                }

                //Right
                if (kbState.IsKeyDown(Keys.Right) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Right))
                {
                    if (m_Buttons[m_CurrentActiveItem].ActionIndices.Right != -1)
                    {
                        Sound.MenuClick();
                        m_CurrentActiveItem = m_Buttons[m_CurrentActiveItem].ActionIndices.Right;
                    }
                }

                //Left
                if (kbState.IsKeyDown(Keys.Left) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Left))
                {
                    if (m_Buttons[m_CurrentActiveItem].ActionIndices.Left != -1)
                    {
                        Sound.MenuClick();
                        m_CurrentActiveItem = m_Buttons[m_CurrentActiveItem].ActionIndices.Left;
                    }
                }


                //apply settings
                if (m_ActivatedButton != null)
                {
                    // Pending edits are committed here, on the first browse-mode frame after edit
                    // mode ends, rather than in the frame where the confirm key is pressed.
                    ApplySettings(m_ActivatedButton);
                    m_ActivatedButton = null;
                }

                // Clears activation and hover on every button; the line after the quit check
                // hovers only the current one again, so at most one button shows as hovered.
                foreach (OptionScreenButton button in m_Buttons)
                {
                    button.Update(gameTime);
                    button.Activated = false;
                    button.SetHovered(false);
                }

                //Quit
                if (kbState.IsKeyDown(Keys.Escape) == true && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Escape))
                {
                    GameScreenManager.ShowScreen(GetQuitScreen());
                    // Marks Escape as already down in the shared previous state, so later checks
                    // against that state do not treat this press as a new one.
                    GameScreenManager.PREVIOUS_KEYBOARD_STATE = kbState; 
                }

                m_Buttons[m_CurrentActiveItem].SetHovered(true);
            }
            else
            {

                // In edit mode, right and left step through the hovered button's options. The
                // choice is only shown on the button until it is committed.
                if (!m_Buttons[m_CurrentActiveItem].IsKeyButton)
                {
                    if (kbState.IsKeyDown(Keys.Right) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Right))
                    {
                        m_Buttons[m_CurrentActiveItem].ShowNextOption();
                    }

                    if (kbState.IsKeyDown(Keys.Left) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Left))
                    {
                        m_Buttons[m_CurrentActiveItem].ShowPreviousOption();
                    }
                }

                // Escape cancels the edit: the button goes back to its baseline value and edit
                // mode ends. m_ActivatedButton stays set, so the next browse frame runs
                // ApplySettings with the restored value.
                if (kbState.IsKeyDown(Keys.Escape) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Escape) && m_ButtonActivated == true)
                {
                    m_Buttons[m_CurrentActiveItem].Activated = false;
                    m_Buttons[m_CurrentActiveItem].Update(gameTime);
                    m_Buttons[m_CurrentActiveItem].ResetToInitialValue();
                    m_ButtonActivated = !m_ButtonActivated;
                }
            }

            // For key buttons in edit mode, only Escape is handled, and the method returns early
            // so Enter is not processed.
            if (m_ButtonActivated && kbState != GameScreenManager.PREVIOUS_KEYBOARD_STATE && m_Buttons[m_CurrentActiveItem].IsKeyButton)
            {
                //Dead of the Back to go back to options.
                if (kbState.IsKeyDown(Keys.Escape) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Escape))
                {
                    m_Buttons[m_CurrentActiveItem].Activated = false;
                    m_Buttons[m_CurrentActiveItem].Update(gameTime);
                    m_ButtonActivated = !m_ButtonActivated;
                }
                return;
            }
            else
            {
                // Enter toggles edit mode. Turning it on activates the hovered button; turning it
                // off ends editing, and the commit follows on the next browse-mode frame.
                if (kbState.IsKeyDown(Keys.Enter) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Enter))
                {
                    m_ButtonActivated = !m_ButtonActivated;

                    if (m_ButtonActivated == true)
                    {
                        Sound.MenuOptionEnter();
                        m_Buttons[m_CurrentActiveItem].Activated = true;
                        m_Buttons[m_CurrentActiveItem].Update(gameTime);
                        m_Buttons[m_CurrentActiveItem].SetHovered(false);
                        // Remembered so that the commit after editing applies to this button, even
                        // if m_CurrentActiveItem is read again later.
                        m_ActivatedButton = m_Buttons[m_CurrentActiveItem];      
                        m_ButtonActivated = true;
                    }
                    
                }
            }
        }

        /// <summary>
        /// Mirrors CheckKeyboard for gamepad one: the D-pad or left stick moves and cycles, A
        /// confirms and B quits or cancels.
        /// </summary>
        private void CheckGamePad(GameTime gameTime)
        {
            GamePadState padState = GamePad.GetState(PlayerIndex.One);

            //Down
            if (!m_ButtonActivated)
            {
                // The stick counts only when it crosses the 0.5 threshold. For example, previous Y
                // = 0.2 and current Y = -0.7 moves down once; the next frame, with previous -0.7,
                // does not repeat. The && parts bind before ||, so each button test and each stick
                // test is grouped as a pair.
                if (padState.IsButtonDown(Buttons.DPadDown) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadDown) ||
                    padState.ThumbSticks.Left.Y < -0.5 && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.Y > -0.5)
                {
                    if (m_Buttons[m_CurrentActiveItem].ActionIndices.Down != -1)
                    {
                        Sound.MenuClick();
                        m_CurrentActiveItem = m_Buttons[m_CurrentActiveItem].ActionIndices.Down;
                    }
                }

                //Up
                if (padState.IsButtonDown(Buttons.DPadUp) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadUp) ||
                    padState.ThumbSticks.Left.Y > 0.5 && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.Y < 0.5)
                {
                    if (m_Buttons[m_CurrentActiveItem].ActionIndices.Up != -1)
                    {
                        Sound.MenuClick();
                        m_CurrentActiveItem = m_Buttons[m_CurrentActiveItem].ActionIndices.Up;
                    }
                }

                //Right
                if (padState.IsButtonDown(Buttons.DPadRight) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadRight) ||
                    padState.ThumbSticks.Left.X > 0.5 && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.X < 0.5)
                {
                    if (m_Buttons[m_CurrentActiveItem].ActionIndices.Right != -1)
                    {
                        Sound.MenuClick();
                        m_CurrentActiveItem = m_Buttons[m_CurrentActiveItem].ActionIndices.Right;
                    }
                }

                //Left
                if (padState.IsButtonDown(Buttons.DPadLeft) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadLeft) ||
                    padState.ThumbSticks.Left.X < -0.5 && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.X > -0.5)
                {
                    if (m_Buttons[m_CurrentActiveItem].ActionIndices.Left != -1)
                    {
                        Sound.MenuClick();
                        m_CurrentActiveItem = m_Buttons[m_CurrentActiveItem].ActionIndices.Left;
                    }
                }


                //apply settings
                if (m_ActivatedButton != null)
                {
                    ApplySettings(m_ActivatedButton);
                    m_ActivatedButton = null;
                }

                foreach (OptionScreenButton button in m_Buttons)
                {
                    button.Update(gameTime);
                    button.Activated = false;
                    button.SetHovered(false);
                }

                //Quit
                if (padState.IsButtonDown(Buttons.B) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.B))
                {
                    GameScreenManager.ShowScreen(GetQuitScreen());
                    // Stores the current pad state as previous, so B is not treated as a new press
                    // by later checks against the shared state.
                    GameScreenManager.PREVIOUS_GAMEPAD_STATE = padState; 
                }

                m_Buttons[m_CurrentActiveItem].SetHovered(true);
            }
            else
            {

                if (!m_Buttons[m_CurrentActiveItem].IsKeyButton)
                {
                    if (padState.IsButtonDown(Buttons.DPadRight) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadRight) ||
                        padState.ThumbSticks.Left.X > 0.5 && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.X < 0.5)
                    {
                        m_Buttons[m_CurrentActiveItem].ShowNextOption();
                    }

                    if (padState.IsButtonDown(Buttons.DPadLeft) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadLeft) ||
                        padState.ThumbSticks.Left.X < -0.5 && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.X > -0.5)
                    {
                        m_Buttons[m_CurrentActiveItem].ShowPreviousOption();
                    }
                }

                // B cancels editing like Escape: the button goes back to its baseline and
                // m_ActivatedButton stays set. The pad state is then stored as previous, so an A
                // held in the same frame is not seen as a new press below.
                if (padState.IsButtonDown(Buttons.B) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.B) && m_ButtonActivated == true)
                {
                    m_Buttons[m_CurrentActiveItem].Activated = false;
                    m_Buttons[m_CurrentActiveItem].Update(gameTime);
                    m_Buttons[m_CurrentActiveItem].ResetToInitialValue();
                    m_ButtonActivated = !m_ButtonActivated;
                    GameScreenManager.PREVIOUS_GAMEPAD_STATE = padState; 
                }
            }

            if (m_ButtonActivated && padState != GameScreenManager.PREVIOUS_GAMEPAD_STATE && m_Buttons[m_CurrentActiveItem].IsKeyButton)
            {
                //Dead of the Back to go back to options.
                if (padState.IsButtonDown(Buttons.B) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.B))
                {
                    m_Buttons[m_CurrentActiveItem].Activated = false;
                    m_Buttons[m_CurrentActiveItem].Update(gameTime);
                    m_ButtonActivated = !m_ButtonActivated;
                }
                return;
            }
            else
            {
                // A toggles edit mode just as Enter does for the keyboard.
                if (padState.IsButtonDown(Buttons.A) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.A) )
                {
                    m_ButtonActivated = !m_ButtonActivated;
                    
                    if (m_ButtonActivated == true)
                    {                     
                        Sound.MenuOptionEnter();                  
                        m_Buttons[m_CurrentActiveItem].Activated = true;
                        m_Buttons[m_CurrentActiveItem].Update(gameTime);
                        m_Buttons[m_CurrentActiveItem].SetHovered(false);
                        m_ActivatedButton = m_Buttons[m_CurrentActiveItem];
                        m_ButtonActivated = true;
                    }
                }
            }
        }

        /// <summary>
        /// The background is stretched to the full viewport first, then the buttons, then the
        /// labels, so label text draws on top.
        /// </summary>
        public override void Draw(GameTime gameTime, SpriteBatch batch)
        {
            batch.Draw(m_OptionsMenuTexture, new Rectangle(0, 0, m_GraphicsDevice.Viewport.Width, m_GraphicsDevice.Viewport.Height), Color.White);
            DrawButtons(batch);
            DrawLabels(batch);
        }

        #region Drasing Methods

        public void DrawLabels(SpriteBatch batch)
        {
            foreach(TextLabel label in m_TextLabels)
            {
                // Scales the text uniformly by SCALE_FACTOR_WIDTH from a top-left origin, so glyph
                // height also follows the horizontal scale factor.
                batch.DrawString(label.Font, label.Text, label.Position, label.Color, 0.0f, new Vector2(0.0f, 0.0f), Main.SCALE_FACTOR_WIDTH, SpriteEffects.None, 0.0f);
            }
        }

        public void DrawButtons(SpriteBatch batch)
        {
            foreach (OptionScreenButton button in m_Buttons)
            {
                button.Draw(batch);
            }
        }

        #endregion

        /// <summary>
        /// Always reports the screen as done.
        /// </summary>
        public override bool IsDone()
        {
            return true;
        }

        #region static methods

        /// <summary>
        /// Lists the default adapter's display modes as "W x H" strings after sorting. Modes with
        /// the same width and height appear once, because Contains is checked before each add; for
        /// example, 1280 and 720 become "1280 x 720".
        /// </summary>
        public static List<String> GetAvailableScreenResolutions()
        {
            List<String> result = new List<String>();
            List<ScreenResolution> resolutions = new List<ScreenResolution>();

            ScreenResolution res;

            foreach (DisplayMode mode in GraphicsAdapter.DefaultAdapter.SupportedDisplayModes)
            {
                res.Width = mode.Width;
                res.Height = mode.Height;
                if (!resolutions.Contains(res))
                    resolutions.Add(res);
            }
            resolutions.Sort();
            foreach (ScreenResolution val in resolutions)
            {
                result.Add(val.Width + " x " + val.Height);
            }
            return result;
        }
        #endregion

        /// <summary>
        /// Plays the menu fade-out sound before the base reset.
        /// </summary>
        public override void Reset()
        {
            Sound.MenuFadeOut();
            base.Reset();
        }

    }
}
