/*
 * Builds and runs the options menu as twelve editable buttons in two columns, with fixed text
 * labels beside them. The left column holds six key bindings and mouse sensitivity; the right
 * column holds quality, shadows, resolution, fullscreen and brightness. LoadContent loads the
 * textures and fonts, then builds the buttons, then the labels, then reads the current Settings
 * into the buttons and into the m_StoredSettings snapshot. Each Update polls the keyboard and then
 * the gamepad. In navigation mode the arrows or D-pad move m_CurrentActiveItem along each button's
 * ActionIndices, and Enter or A switches to edit mode for that button. On the first navigation
 * frame after a button leaves edit mode, its value is written to Settings and saved, and the
 * screen to show after leaving the menu is chosen.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Storage;
using Bash;
using Bash.Managers;
using Bash.Utils;
using Bash.Lighting;

namespace Bash.GameScreens
{
    /// <summary>
    /// m_Buttons indices are fixed by the order SetupButtons adds them: 0 to 6 are forward,
    /// backward, strafe left, strafe right, jump, action and mouse sensitivity; 7 to 11 are
    /// quality, shadows, resolution, fullscreen and brightness. Every ActionIndices value refers to
    /// these positions.
    /// </summary>
    public class OptionScreen : GameScreen
    {
        #region Constants

        // Constants for placing the labels.
        private const float LABELS_LEFT = 60;
        /// <summary>
        /// Values are in an unscaled layout space; each use multiplies them by
        /// Main.SCALE_FACTOR_WIDTH or SCALE_FACTOR_HEIGHT to get screen pixels.
        /// </summary>
        private const float VALUES_LEFT = 370;
        private const float LABELS_RIGHT = 585;
        private const float VALUES_RIGHT = 800;
        private const float LABELS_RIGHT_START_Y = 230;
        private const float LABELS_LEFT_START_Y = 230;
        /// <summary>
        /// Vertical distance between rows, so row i of either column sits at its start Y plus i *
        /// 55, for example row 2 at 230 + 110 = 340.
        /// </summary>
        private const float LABELS_SPACING_Y = 55;
        /// <summary>
        /// Besides the left row count, this also locates the right-hand header in m_LabelTexts: the
        /// left side fills indices 0 to 7, so index LABEL_COUNT_LEFT + 1 = 8 is the right header.
        /// </summary>
        private const int LABEL_COUNT_LEFT = 7;
        private const int LABEL_COUNT_RIGHT = 6;

        #endregion

        #region Fields
        /// <summary>
        /// Background image, stretched over the whole viewport in Draw.
        /// </summary>
        Texture2D m_OptionsMenuTexture;
        SpriteFont m_Font24;
        SpriteFont m_Font18;
        /// <summary>
        /// Built once in SetupLabels from the three parallel lists below, which must hold texts,
        /// positions and colours in the same left-then-right order.
        /// </summary>
        List<TextLabel> m_TextLabels;
        List<string> m_LabelTexts;
        List<Color> m_LabelColours;
        List<Vector2> m_LabelPositions;
        /// <summary>
        /// Source rectangles in m_SpriteSheet. Key-binding buttons use the huge hover rectangle;
        /// the value buttons use the small one.
        /// </summary>
        Rectangle m_HugeHoverRect;
        Rectangle m_NormalRect;
        Rectangle m_SmallHoverRect;
        Color m_Green;
        Color m_Blue;
        Color m_Yellow;
        List<OptionScreenButton> m_Buttons;
        /// <summary>
        /// Index into m_Buttons of the highlighted button. It starts at 0, so the forward button is
        /// hovered when the screen first opens.
        /// </summary>
        int m_CurrentActiveItem;
        /// <summary>
        /// True while the current button is in edit mode. In that mode arrows change its value, or
        /// the next key press becomes its binding, instead of moving the highlight.
        /// </summary>
        bool m_ButtonActivated;
        /// <summary>
        /// Set when a button enters edit mode. The next navigation-mode frame passes it to
        /// ApplySettings and then clears it, so each edit is applied once.
        /// </summary>
        OptionScreenButton m_ActivatedButton;
        /// <summary>
        /// Snapshot of Settings taken in LoadSettings. CheckForChangedSettings compares against it,
        /// so changing a value and then changing it back counts as no change.
        /// </summary>
        LocalSettings m_StoredSettings;

        #endregion

        /// <summary>
        /// m_SpriteSheet and m_Font18 are loaded before SetupButtons because every button is built
        /// from the sheet's texture and rectangles. SetupButtons must also run before LoadSettings,
        /// which selects values on the buttons it created.
        /// </summary>
        public override void LoadContent(ContentManager content, GraphicsDevice graphicsDevice, Effect shader, GAMESCREENTYPE quitScreenType)
        {
            m_GraphicsDevice = graphicsDevice;
            m_OptionsMenuTexture = content.Load<Texture2D>("Screens/menu-options");
            m_ScreenType = GAMESCREENTYPE.OPTIONS;
            m_QuitScreenType = quitScreenType;

            m_SpriteSheet = content.Load<SpriteSheetRuntime.SpriteSheet>("Screens/SpriteSheet");

            m_Font24 = content.Load<SpriteFont>("Fonts/BashFont24");
            m_Font18 = content.Load<SpriteFont>("Fonts/BashFont18");

            // Blue marks the column headers and the normal button colour, green the right-hand
            // labels, and yellow the colour of the active button.
            m_Green = new Color(168, 255, 0);
            m_Blue = new Color(0, 179, 255);
            m_Yellow = new Color(255, 180, 0);

            SetupButtons();
            SetupLabels();
            LoadSettings();
        }

        /// <summary>
        /// Combines the parallel lists into TextLabel objects. The loop length comes from
        /// m_LabelTexts, and position i and colour i must belong to text i.
        /// </summary>
        void SetupLabels()
        {
            SetupPositions();
            SetupLabelText();
            SetupLabelColours();

            m_TextLabels = new List<TextLabel>();

            for (int i = 0; i < m_LabelTexts.Count; i++)
            {
                TextLabel tmpLabel = new TextLabel();
                tmpLabel.Text = m_LabelTexts[i];
                tmpLabel.Position = m_LabelPositions[i];
                tmpLabel.Color = m_LabelColours[i];

                // First items of each side are headers, i.e. bigger text.
                tmpLabel.Font = m_Font18;
                // Index 0 is "CONTROLS" and index 8 is "DISPLAY OPTIONS"; every other label uses
                // the 18-point font.
                if (i == 0 || i == (LABEL_COUNT_LEFT + 1)) tmpLabel.Font = m_Font24;

                m_TextLabels.Add(tmpLabel);
            }
        }

        /// <summary>
        /// The left positions are added first so that index order matches SetupLabelText, which
        /// also adds the left texts before the right ones.
        /// </summary>
        void SetupPositions()
        {
            m_LabelPositions = new List<Vector2>();

            SetupPositionsLeft();
            SetupPositionsRight();
        }

        void SetupPositionsRight()
        {
            const float headerPosY = 160f;
            // Header row at y 160, above the first option row at 230. On the right it sits at x
            // 585 before scaling.
            m_LabelPositions.Add(new Vector2(LABELS_RIGHT * Main.SCALE_FACTOR_WIDTH, headerPosY * Main.SCALE_FACTOR_HEIGHT));

            for (int i = 0; i < LABEL_COUNT_RIGHT; i++)
            {
                // Row i is placed at y = 230 + i * 55 before scaling, level with the matching
                // button row on the left.
                m_LabelPositions.Add(new Vector2(LABELS_RIGHT * Main.SCALE_FACTOR_WIDTH, (LABELS_RIGHT_START_Y + i * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT));
            }
        }

        void SetupPositionsLeft()
        {
            const float headerPosY = 160;
            // Left header at unscaled (60, 160), followed by seven rows at 230, 285 and so on up
            // to 560.
            m_LabelPositions.Add(new Vector2(LABELS_LEFT * Main.SCALE_FACTOR_WIDTH, headerPosY * Main.SCALE_FACTOR_HEIGHT));

            for (int i = 0; i < LABEL_COUNT_LEFT; i++)
            {
                m_LabelPositions.Add(new Vector2(LABELS_LEFT * Main.SCALE_FACTOR_WIDTH, (LABELS_LEFT_START_Y + i * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT));
            }
        }

        /// <summary>
        /// Left texts come first: one header plus seven entries, followed by the right header and
        /// five entries, fourteen strings in total.
        /// </summary>
        void SetupLabelText()
        {
            m_LabelTexts = new List<string>();
            SetupLabelTextLeft();
            SetupLabelTextRight();
        }

        void SetupLabelTextLeft()
        {
            m_LabelTexts.Add("CONTROLS");

            m_LabelTexts.Add("FORWARD");
            m_LabelTexts.Add("BACKWARD");
            m_LabelTexts.Add("STRAFE LEFT");
            m_LabelTexts.Add("STRAFE RIGHT");
            m_LabelTexts.Add("JUMP");
            m_LabelTexts.Add("ACTION BUTTON");
            // Row 6 lines up with the mouse sensitivity button, the last button in the left
            // column.
            m_LabelTexts.Add("MOUSE SENSITIVY");
        }

        void SetupLabelTextRight()
        {
            // Index 8, which SetupLabels draws with the 24-point font.
            m_LabelTexts.Add("DISPLAY OPTIONS");

            m_LabelTexts.Add("QUALITY");
            m_LabelTexts.Add("SHADOWS");
            m_LabelTexts.Add("RESOLUTION");
            m_LabelTexts.Add("FULLSCREEN");
            m_LabelTexts.Add("BRIGHTNESS");
        }

        /// <summary>
        /// Colours are added in the same order as the texts: blue header and seven white entries on
        /// the left, then blue header and five green entries on the right.
        /// </summary>
        void SetupLabelColours()
        {
            m_LabelColours = new List<Color>();

            m_LabelColours.Add(m_Blue);

            m_LabelColours.Add(Color.White);

            m_LabelColours.Add(Color.White);
            m_LabelColours.Add(Color.White);
            m_LabelColours.Add(Color.White);
            m_LabelColours.Add(Color.White);
            m_LabelColours.Add(Color.White);
            m_LabelColours.Add(Color.White);

            m_LabelColours.Add(m_Blue);

            m_LabelColours.Add(m_Green);
            m_LabelColours.Add(m_Green);
            m_LabelColours.Add(m_Green);
            m_LabelColours.Add(m_Green);
            m_LabelColours.Add(m_Green);
        }

        /// <summary>
        /// Creates the twelve buttons in the fixed index order and wires the up/down/left/right
        /// neighbour graph between them. Ends by hovering the button at m_CurrentActiveItem.
        /// </summary>
        void SetupButtons()
        {
            // Buttons list.
            m_Buttons = new List<OptionScreenButton>();

            // Grab the rectangles from the spritesheet.
            m_HugeHoverRect = m_SpriteSheet.SourceRectangle("menu-options-hugehover");
            m_NormalRect = m_SpriteSheet.SourceRectangle("menu-options-normal");
            m_SmallHoverRect = m_SpriteSheet.SourceRectangle("menu-options-smallhover");

            // helpers
            OptionScreenButton tmpButton;
            // Unscaled layout offsets. Each value text is drawn at LABELS_LEFT + 310 = 370 on the
            // left and at LABELS_RIGHT + 220 = 805 on the right.
            int onOffButtonWidth = 310;
            int qualityButtonWidth = 220;
            int mouseSensivityButtonXOffset = 25;
            int buttonXSpacing = 20;

            #region Buttons Left

            // Left key buttons start 20 units left of their label (x 40) and 10 units above its
            // row: row 0 at y 220, row 1 at 275, and so on.
            tmpButton = new OptionScreenButton(
                m_SpriteSheet.Texture,
                m_NormalRect,
                m_HugeHoverRect,
                GAMESCREENTYPE.NONE,
                (int)((LABELS_LEFT - buttonXSpacing) * Main.SCALE_FACTOR_WIDTH),
                (int)(((LABELS_LEFT_START_Y - 10) + 0 * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT),
                m_Font18);

            tmpButton.SetTextPosition(new Vector2((LABELS_LEFT + onOffButtonWidth) * Main.SCALE_FACTOR_WIDTH, LABELS_LEFT_START_Y * Main.SCALE_FACTOR_HEIGHT));
            tmpButton.ActionIndices.Down = 1;
            // Up from the first row wraps to index 6 (mouse sensitivity), and row 6's Down wraps
            // back to 0, so the left column forms a loop.
            tmpButton.ActionIndices.Up = 6;
            // Right moves to the right-hand button in the same row; for row 0 that is index 7
            // (quality).
            tmpButton.ActionIndices.Right = 7;
            tmpButton.ActiveColor = m_Yellow;
            tmpButton.NormalColor = m_Blue;
            // Marks this as a key-binding button. In edit mode it waits for a key press instead of
            // cycling options with the arrows.
            tmpButton.IsKeyButton = true;
            // The binding starts as its only option, the key name upper-cased with the invariant
            // culture. LoadSettings later sets the shown text the same way.
            tmpButton.AddOption(Settings.KeyForward.ToString().ToUpper(CultureInfo.InvariantCulture));
            tmpButton.ButtonType = ButtonType.FORWARD;

            m_Buttons.Add(tmpButton);

            tmpButton = new OptionScreenButton(
                m_SpriteSheet.Texture,
                m_NormalRect,
                m_HugeHoverRect,
                GAMESCREENTYPE.NONE,
                (int)((LABELS_LEFT - buttonXSpacing) * Main.SCALE_FACTOR_WIDTH),
                (int)(((LABELS_LEFT_START_Y - 10) + 1 * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT),
                m_Font18);

            tmpButton.SetTextPosition(new Vector2((LABELS_LEFT + onOffButtonWidth) * Main.SCALE_FACTOR_WIDTH, (LABELS_LEFT_START_Y + 1 * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT));
            tmpButton.ActionIndices.Up = 0;
            tmpButton.ActionIndices.Down = 2;
            tmpButton.ActionIndices.Right = 8;
            tmpButton.ActiveColor = m_Yellow;
            tmpButton.NormalColor = m_Blue;
            tmpButton.IsKeyButton = true;
            tmpButton.ButtonType = ButtonType.BACKWARD;
            tmpButton.AddOption(Settings.KeyBackward.ToString().ToUpper(CultureInfo.InvariantCulture));

            m_Buttons.Add(tmpButton);

            tmpButton = new OptionScreenButton(
                m_SpriteSheet.Texture,
                m_NormalRect,
                m_HugeHoverRect,
                GAMESCREENTYPE.NONE,
                (int)((LABELS_LEFT - buttonXSpacing) * Main.SCALE_FACTOR_WIDTH),
                (int)(((LABELS_LEFT_START_Y - 10) + 2 * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT),
                m_Font18);

            tmpButton.SetTextPosition(new Vector2((LABELS_LEFT + onOffButtonWidth) * Main.SCALE_FACTOR_WIDTH, (LABELS_LEFT_START_Y + 2 * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT));
            tmpButton.ActionIndices.Up = 1;
            tmpButton.ActionIndices.Down = 3;
            tmpButton.ActionIndices.Right = 9;
            tmpButton.ActiveColor = m_Yellow;
            tmpButton.NormalColor = m_Blue;
            tmpButton.IsKeyButton = true;
            tmpButton.AddOption(Settings.KeyStrafeLeft.ToString().ToUpper(CultureInfo.InvariantCulture));
            tmpButton.ButtonType = ButtonType.STRAFE_LEFT;
            m_Buttons.Add(tmpButton);

            tmpButton = new OptionScreenButton(
                m_SpriteSheet.Texture,
                m_NormalRect,
                m_HugeHoverRect,
                GAMESCREENTYPE.NONE,
                (int)((LABELS_LEFT - buttonXSpacing) * Main.SCALE_FACTOR_WIDTH),
                (int)(((LABELS_LEFT_START_Y - 10) + 3 * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT),
                m_Font18);

            tmpButton.SetTextPosition(new Vector2((LABELS_LEFT + onOffButtonWidth) * Main.SCALE_FACTOR_WIDTH, (LABELS_LEFT_START_Y + 3 * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT));
            tmpButton.ActionIndices.Up = 2;
            tmpButton.ActionIndices.Down = 4;
            tmpButton.ActionIndices.Right = 10;
            tmpButton.ActiveColor = m_Yellow;
            tmpButton.NormalColor = m_Blue;
            tmpButton.IsKeyButton = true;
            tmpButton.AddOption(Settings.KeyStrafeRight.ToString().ToUpper(CultureInfo.InvariantCulture));
            tmpButton.ButtonType = ButtonType.STRAFE_RIGHT;

            m_Buttons.Add(tmpButton);

            tmpButton = new OptionScreenButton(
                m_SpriteSheet.Texture,
                m_NormalRect,
                m_HugeHoverRect,
                GAMESCREENTYPE.NONE,
                (int)((LABELS_LEFT - buttonXSpacing) * Main.SCALE_FACTOR_WIDTH),
                (int)(((LABELS_LEFT_START_Y - 10) + 4 * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT),
                m_Font18);

            tmpButton.SetTextPosition(new Vector2((LABELS_LEFT + onOffButtonWidth) * Main.SCALE_FACTOR_WIDTH, (LABELS_LEFT_START_Y + 4 * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT));
            tmpButton.ActionIndices.Up = 3;
            tmpButton.ActionIndices.Down = 5;
            tmpButton.ActionIndices.Right = 11;
            tmpButton.ActiveColor = m_Yellow;
            tmpButton.NormalColor = m_Blue;
            tmpButton.IsKeyButton = true;
            tmpButton.AddOption(Settings.KeyJump.ToString().ToUpper(CultureInfo.InvariantCulture));
            tmpButton.ButtonType = ButtonType.JUMP;
            m_Buttons.Add(tmpButton);

            tmpButton = new OptionScreenButton(
                m_SpriteSheet.Texture,
                m_NormalRect,
                m_HugeHoverRect,
                GAMESCREENTYPE.NONE,
                (int)((LABELS_LEFT - buttonXSpacing) * Main.SCALE_FACTOR_WIDTH),
                (int)(((LABELS_LEFT_START_Y - 10) + 5 * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT),
                m_Font18);

            tmpButton.SetTextPosition(new Vector2((LABELS_LEFT + onOffButtonWidth) * Main.SCALE_FACTOR_WIDTH, (LABELS_LEFT_START_Y + 5 * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT));
            tmpButton.ActionIndices.Up = 4;
            tmpButton.ActionIndices.Down = 6;
            // The left column has seven rows and the right only five, so rows 5 and 6 both point
            // Right to index 11 (brightness).
            tmpButton.ActionIndices.Right = 11;
            tmpButton.ActiveColor = m_Yellow;
            tmpButton.NormalColor = m_Blue;
            tmpButton.IsKeyButton = true;
            tmpButton.AddOption(Settings.KeyAction.ToString().ToUpper(CultureInfo.InvariantCulture));
            tmpButton.ButtonType = ButtonType.ACTION;
            m_Buttons.Add(tmpButton);

            // Mouse sensitivity is a value button. It sits beside its value text at unscaled x 60
            // + 310 - 20 - 5 = 345 and y 218 + 330 = 548, and uses the small hover rectangle.
            tmpButton = new OptionScreenButton(
                m_SpriteSheet.Texture,
                m_NormalRect,
                m_SmallHoverRect,
                GAMESCREENTYPE.NONE,
                (int)((LABELS_LEFT + onOffButtonWidth - buttonXSpacing - 5) * Main.SCALE_FACTOR_WIDTH),
                (int)(((LABELS_LEFT_START_Y - 12) + 6 * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT),
                m_Font18);

            tmpButton.SetTextPosition(new Vector2((LABELS_LEFT + onOffButtonWidth) * Main.SCALE_FACTOR_WIDTH, (LABELS_LEFT_START_Y + 6 * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT));
            tmpButton.ActionIndices.Up = 5;
            tmpButton.ActionIndices.Down = 0;
            tmpButton.ActionIndices.Right = 11;
            tmpButton.ActiveColor = m_Yellow;
            tmpButton.NormalColor = m_Blue;
            tmpButton.IsKeyButton = false;
            // Adds 21 options, "0", "5", …, "100", in steps of 5. A saved sensitivity that is not
            // a multiple of 5 matches none of them.
            for (int i = 0; i <= 100; i += 5)
            {
                tmpButton.AddOption(i.ToString(CultureInfo.InvariantCulture));
            }
            tmpButton.ButtonType = ButtonType.MOUSE_SENSITIVITY;
            m_Buttons.Add(tmpButton);

            #endregion

            #region Buttons Right

            // Right-column buttons sit at unscaled x 585 + 220 - 25 = 780, with rows at y 220 + i
            // * 55 like the left column.
            tmpButton = new OptionScreenButton(
                m_SpriteSheet.Texture,
                m_NormalRect,
                m_SmallHoverRect,
                GAMESCREENTYPE.NONE,
                (int)((LABELS_RIGHT + qualityButtonWidth - mouseSensivityButtonXOffset) * Main.SCALE_FACTOR_WIDTH),
                (int)(((LABELS_LEFT_START_Y - 10) + 0 * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT),
                m_Font18);

            tmpButton.SetTextPosition(new Vector2((LABELS_RIGHT + qualityButtonWidth) * Main.SCALE_FACTOR_WIDTH, LABELS_LEFT_START_Y * Main.SCALE_FACTOR_HEIGHT));
            // Up wraps to 11 and brightness's Down wraps back to 7, so the right column is also a
            // loop. Left from each right row returns to the left button in the same row.
            tmpButton.ActionIndices.Up = 11;
            tmpButton.ActionIndices.Down = 8;
            tmpButton.ActionIndices.Left = 0;
            tmpButton.ActiveColor = m_Yellow;
            tmpButton.NormalColor = m_Blue;
            tmpButton.IsKeyButton = false;
            // These strings match the QualitySetting enum names that LoadSettings passes to
            // ChangeToOption and that ApplySettings compares without regard to case.
            tmpButton.AddOption("LOW");
            tmpButton.AddOption("MEDIUM");
            tmpButton.AddOption("HIGH");
            tmpButton.ButtonType = ButtonType.QUALITY;
            m_Buttons.Add(tmpButton);

            tmpButton = new OptionScreenButton(
                m_SpriteSheet.Texture,
                m_NormalRect,
                m_SmallHoverRect,
                GAMESCREENTYPE.NONE,
                (int)((LABELS_RIGHT + qualityButtonWidth - mouseSensivityButtonXOffset) * Main.SCALE_FACTOR_WIDTH),
                (int)(((LABELS_LEFT_START_Y - 10) + 1 * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT),
                m_Font18);

            tmpButton.SetTextPosition(new Vector2((LABELS_RIGHT + qualityButtonWidth) * Main.SCALE_FACTOR_WIDTH, (LABELS_LEFT_START_Y + 1 * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT));
            tmpButton.ActionIndices.Up = 7;
            tmpButton.ActionIndices.Down = 9;
            tmpButton.ActionIndices.Left = 1;
            tmpButton.ActiveColor = m_Yellow;
            tmpButton.NormalColor = m_Blue;
            tmpButton.IsKeyButton = false;
            tmpButton.AddOption("ON");
            tmpButton.AddOption("OFF");
            tmpButton.ButtonType = ButtonType.SHADOWS;
            m_Buttons.Add(tmpButton);

            tmpButton = new OptionScreenButton(
                m_SpriteSheet.Texture,
                m_NormalRect,
                m_SmallHoverRect,
                GAMESCREENTYPE.NONE,
                (int)((LABELS_RIGHT + qualityButtonWidth - mouseSensivityButtonXOffset) * Main.SCALE_FACTOR_WIDTH),
                (int)(((LABELS_LEFT_START_Y - 10) + 2 * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT),
                m_Font18);

            tmpButton.SetTextPosition(new Vector2((LABELS_RIGHT + qualityButtonWidth) * Main.SCALE_FACTOR_WIDTH, (LABELS_LEFT_START_Y + 2 * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT));
            tmpButton.ActionIndices.Up = 8;
            tmpButton.ActionIndices.Down = 10;
            tmpButton.ActionIndices.Left = 2;
            tmpButton.ActiveColor = m_Yellow;
            tmpButton.NormalColor = m_Blue;
            tmpButton.ButtonType = ButtonType.RESOLUTION;
            tmpButton.IsKeyButton = false;
            // Options come from the adapter's supported modes, formatted "W x H". ApplySettings
            // relies on that format when it splits the text at the 'x'.
            List<string> resolutions = GetAvailableScreenResolutions();

            foreach (string s in resolutions)
            {
                tmpButton.AddOption(s);
            }

            m_Buttons.Add(tmpButton);

            tmpButton = new OptionScreenButton(
                m_SpriteSheet.Texture,
                m_NormalRect,
                m_SmallHoverRect,
                GAMESCREENTYPE.NONE,
                (int)((LABELS_RIGHT + qualityButtonWidth - mouseSensivityButtonXOffset) * Main.SCALE_FACTOR_WIDTH),
                (int)(((LABELS_LEFT_START_Y - 10) + 3 * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT),
                m_Font18);

            tmpButton.SetTextPosition(new Vector2((LABELS_RIGHT + qualityButtonWidth) * Main.SCALE_FACTOR_WIDTH, (LABELS_LEFT_START_Y + 3 * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT));
            tmpButton.ActionIndices.Up = 9;
            tmpButton.ActionIndices.Down = 11;
            tmpButton.ActionIndices.Left = 3;
            tmpButton.ActiveColor = m_Yellow;
            tmpButton.NormalColor = m_Blue;
            tmpButton.IsKeyButton = false;
            tmpButton.AddOption("ON");
            tmpButton.AddOption("OFF");
            tmpButton.ButtonType = ButtonType.FULLSCREEN;
            m_Buttons.Add(tmpButton);

            tmpButton = new OptionScreenButton(
                m_SpriteSheet.Texture,
                m_NormalRect,
                m_SmallHoverRect,
                GAMESCREENTYPE.NONE,
                (int)((LABELS_RIGHT + qualityButtonWidth - mouseSensivityButtonXOffset) * Main.SCALE_FACTOR_WIDTH),
                (int)(((LABELS_LEFT_START_Y - 10) + 4 * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT),
                m_Font18);

            tmpButton.SetTextPosition(new Vector2((LABELS_RIGHT + qualityButtonWidth) * Main.SCALE_FACTOR_WIDTH, (LABELS_LEFT_START_Y + 4 * LABELS_SPACING_Y) * Main.SCALE_FACTOR_HEIGHT));
            tmpButton.ActionIndices.Up = 10;
            tmpButton.ActionIndices.Down = 7;
            // Both Right and Left from brightness lead to index 4 (jump), the left button in the
            // same row.
            tmpButton.ActionIndices.Right = 4;
            tmpButton.ActionIndices.Left = 4;
            tmpButton.ActiveColor = m_Yellow;
            tmpButton.NormalColor = m_Blue;
            tmpButton.IsKeyButton = false;
            // Nine steps from "10" to "90". ApplySettings parses the chosen text back into
            // Settings.BRIGHTNESS with int.Parse.
            tmpButton.AddOption("10");
            tmpButton.AddOption("20");
            tmpButton.AddOption("30");
            tmpButton.AddOption("40");
            tmpButton.AddOption("50");
            tmpButton.AddOption("60");
            tmpButton.AddOption("70");
            tmpButton.AddOption("80");
            tmpButton.AddOption("90");
            tmpButton.ButtonType = ButtonType.BRIGHTNESS;

            m_Buttons.Add(tmpButton);
            #endregion

            // Only the button at m_CurrentActiveItem is hovered; on the first load that is index
            // 0.
            m_Buttons[m_CurrentActiveItem].SetHovered(true);
        }

        /// <summary>
        /// Selects each button's shown value from Settings and copies the same value into
        /// m_StoredSettings. That copy is the baseline CheckForChangedSettings compares against.
        /// </summary>
        void LoadSettings()
        {
            foreach (OptionScreenButton button in m_Buttons)
            {
                switch (button.ButtonType)
                {
                    case ButtonType.FORWARD:
                        // Key buttons get their text through SetCurrentOption; the value buttons
                        // below pick one of their existing options through ChangeToOption.
                        button.SetCurrentOption(Settings.KeyForward.ToString().ToUpper(CultureInfo.InvariantCulture));
                        m_StoredSettings.KeyForward = Settings.KeyForward;
                        break;

                    case ButtonType.BACKWARD:
                        button.SetCurrentOption(Settings.KeyBackward.ToString().ToUpper(CultureInfo.InvariantCulture));
                        m_StoredSettings.KeyBackward = Settings.KeyBackward;
                        break;

                    case ButtonType.STRAFE_LEFT:
                        button.SetCurrentOption(Settings.KeyStrafeLeft.ToString().ToUpper(CultureInfo.InvariantCulture));
                        m_StoredSettings.KeyStrafeLeft = Settings.KeyStrafeLeft;
                        break;

                    case ButtonType.STRAFE_RIGHT:
                        button.SetCurrentOption(Settings.KeyStrafeRight.ToString().ToUpper(CultureInfo.InvariantCulture));
                        m_StoredSettings.KeyStrafeRight = Settings.KeyStrafeRight;
                        break;

                    case ButtonType.ACTION:
                        button.SetCurrentOption(Settings.KeyAction.ToString().ToUpper(CultureInfo.InvariantCulture));
                        m_StoredSettings.KeyAction = Settings.KeyAction;
                        break;

                    case ButtonType.JUMP:
                        button.SetCurrentOption(Settings.KeyJump.ToString().ToUpper(CultureInfo.InvariantCulture));
                        m_StoredSettings.KeyJump = Settings.KeyJump;
                        break;

                    case ButtonType.QUALITY:
                        // Enum ToString gives "LOW", "MEDIUM" or "HIGH", which match the option
                        // texts added in SetupButtons.
                        button.ChangeToOption(Settings.Quality.ToString());
                        m_StoredSettings.Quality = Settings.Quality;
                        break;

                    case ButtonType.SHADOWS:
                        button.ChangeToOption(Settings.SHADOWS_ON ? "ON" : "OFF");
                        m_StoredSettings.SHADOWS_ON = Settings.SHADOWS_ON;
                        break;

                    case ButtonType.RESOLUTION:
                        // Builds the same "W x H" text as GetAvailableScreenResolutions, for
                        // example "1280 x 720", so it can match a listed option.
                        button.ChangeToOption(string.Concat(Settings.SCREEN_WIDTH, " x ", Settings.SCREEN_HEIGHT));
                        m_StoredSettings.SCREEN_HEIGHT = Settings.SCREEN_HEIGHT;
                        m_StoredSettings.SCREEN_WIDTH = Settings.SCREEN_WIDTH;
                        break;

                    case ButtonType.FULLSCREEN:
                        button.ChangeToOption(Settings.FULLSCREEN ? "ON" : "OFF");
                        m_StoredSettings.FULLSCREEN = Settings.FULLSCREEN;
                        break;

                    case ButtonType.BRIGHTNESS:
                        button.ChangeToOption(Settings.BRIGHTNESS.ToString(CultureInfo.InvariantCulture));
                        m_StoredSettings.BRIGHTNESS = Settings.BRIGHTNESS;
                        break;

                    case ButtonType.MOUSE_SENSITIVITY:
                        button.ChangeToOption(Settings.MOUSE_SENSITIVITY.ToString(CultureInfo.InvariantCulture));
                        m_StoredSettings.MOUSE_SENSITIVITY = Settings.MOUSE_SENSITIVITY;
                        break;
                }
            }
        }

        /// <summary>
        /// Converts the button's chosen option text back into the matching Settings field.
        /// Key-binding types have no case here, because SetNewKey has already stored their key.
        /// After the switch it records the value on the button, reloads settings, saves them, and
        /// chooses the next screen.
        /// </summary>
        void ApplySettings(OptionScreenButton button)
        {
            switch (button.ButtonType)
            {
                case ButtonType.QUALITY:
                    // The text is lower-cased so the match does not depend on case; any other text
                    // falls back to LOW.
                    if (button.GetCurrentOption().ToLower(CultureInfo.InvariantCulture) == "low")
                    {
                        Settings.Quality = QualitySetting.LOW;
                    }
                    else if (button.GetCurrentOption().ToLower(CultureInfo.InvariantCulture) == "medium")
                    {
                        Settings.Quality = QualitySetting.MEDIUM;
                    }
                    else if (button.GetCurrentOption().ToLower(CultureInfo.InvariantCulture) == "high")
                    {
                        Settings.Quality = QualitySetting.HIGH;
                    }
                    else
                    {
                        Settings.Quality = QualitySetting.LOW;
                    }

                    break;
                case ButtonType.SHADOWS:
                    // The shadows and fullscreen flags become true only for the exact text "ON".
                    Settings.SHADOWS_ON = button.GetCurrentOption() == "ON";

                    break;
                case ButtonType.RESOLUTION:
                    int width;
                    int height;

                    // For "1024 x 768", IndexOf('x') is 5, so Substring(0, 4) gives "1024". If
                    // parsing fails, the width falls back to 1024.
                    if (!int.TryParse(button.GetCurrentOption().Substring(0, button.GetCurrentOption().IndexOf('x') - 1), out width))
                    {
                        width = 1024;
                    }

                    // The text after the 'x' is " 768". int.TryParse accepts the leading space by
                    // default, giving 768; a failed parse falls back to 768.
                    if (!int.TryParse(button.GetCurrentOption().Substring(button.GetCurrentOption().IndexOf('x') + 1, button.GetCurrentOption().Length - button.GetCurrentOption().IndexOf('x') - 1), out height))
                    {
                        height = 768;
                    }

                    Settings.SCREEN_WIDTH = width;
                    Settings.SCREEN_HEIGHT = height;

                    break;
                case ButtonType.FULLSCREEN:
                    Settings.FULLSCREEN = button.GetCurrentOption() == "ON";

                    break;
                case ButtonType.BRIGHTNESS:
                    // Brightness options are all plain integers, so Parse is used directly.
                    // Sun.SetBrightness then runs after the new value is stored.
                    Settings.BRIGHTNESS = int.Parse(button.GetCurrentOption(), CultureInfo.InvariantCulture);
                    Sun.SetBrightness();

                    break;
                case ButtonType.MOUSE_SENSITIVITY:
                    int mouseSensitivity;

                    // 70 is used if the option text is not an integer.
                    if (!int.TryParse(button.GetCurrentOption(), out mouseSensitivity))
                    {
                        mouseSensitivity = 70;
                    }

                    Settings.MOUSE_SENSITIVITY = mouseSensitivity;

                    break;
            }

            // Settings must be updated before these calls: ReloadSettings and IniWriter.Save act
            // on the new values, and CheckForChangedSettings compares them with m_StoredSettings.
            button.SetInitialValue();
            Main.ReloadSettings();
            IniWriter.Save();
            CheckForChangedSettings();
        }

        /// <summary>
        /// Depending on which settings where changed, decide what screen to go to next
        /// when closing the option menu.
        /// </summary>
        private void CheckForChangedSettings()
        {
            // Only quality, shadows, width, height and fullscreen count here. Brightness, mouse
            // sensitivity and key bindings never trigger this branch.
            if (m_StoredSettings.Quality != Settings.Quality
                || m_StoredSettings.SHADOWS_ON != Settings.SHADOWS_ON
                || m_StoredSettings.SCREEN_WIDTH != Settings.SCREEN_WIDTH
                || m_StoredSettings.SCREEN_HEIGHT != Settings.SCREEN_HEIGHT
                || m_StoredSettings.FULLSCREEN != Settings.FULLSCREEN)
            {
                // Leaving the menu now goes to the OPTIONSAPPLY screen instead of the screen
                // passed to LoadContent, and the start screen is requested next.
                m_QuitScreenType = GAMESCREENTYPE.OPTIONSAPPLY;
                GameScreenManager.ShowStartscreenNext(true);
            }
            else
            {
                // Even when the values now match the snapshot, a pending Settings.HasToReboot
                // still routes through OPTIONSAPPLY, for example after a change was made and then
                // reverted.
                if (Settings.HasToReboot)
                {
                    // Hack to have the right next screen when the Apply button is clicked.
                    m_QuitScreenType = GAMESCREENTYPE.OPTIONSAPPLY;
                    GameScreenManager.ShowStartscreenNext(true);
                }
                else
                {
                    GameScreenManager.ShowStartscreenNext(false);
                }
            }
        }

        /// <summary>
        /// Both input sources are read every frame, keyboard first, so one device can change
        /// m_ButtonActivated before the other reads it.
        /// </summary>
        public override void Update(GameTime gameTime)
        {
            CheckKeyboard(gameTime);
            CheckGamePad(gameTime);
            // Every button was built with GAMESCREENTYPE.NONE, so this reads NONE unless a button
            // changes its own screen type.
            m_NextScreenType = m_Buttons[m_CurrentActiveItem].GetScreenType();
        }

        /// <summary>
        /// Works in two modes set by m_ButtonActivated. A press counts only on the frame a key goes
        /// from up in PREVIOUS_KEYBOARD_STATE to down now, so holding a key repeats nothing.
        /// </summary>
        private void CheckKeyboard(GameTime gameTime)
        {
            KeyboardState keyboardState = Keyboard.GetState();

            if (m_ButtonActivated == false)
            {
                // An ActionIndices value of -1 means there is no neighbour in that direction, and
                // the highlight stays put.
                if (keyboardState.IsKeyDown(Keys.Down) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Down))
                {
                    if (m_Buttons[m_CurrentActiveItem].ActionIndices.Down != -1)
                    {
                        Sound.MenuClick();
                        m_CurrentActiveItem = m_Buttons[m_CurrentActiveItem].ActionIndices.Down;
                    }
                }

                if (keyboardState.IsKeyDown(Keys.Up) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Up))
                {
                    if (m_Buttons[m_CurrentActiveItem].ActionIndices.Up != -1)
                    {
                        Sound.MenuClick();
                        m_CurrentActiveItem = m_Buttons[m_CurrentActiveItem].ActionIndices.Up;
                    }
                }

                if (keyboardState.IsKeyDown(Keys.Right) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Right))
                {
                    if (m_Buttons[m_CurrentActiveItem].ActionIndices.Right != -1)
                    {
                        Sound.MenuClick();
                        m_CurrentActiveItem = m_Buttons[m_CurrentActiveItem].ActionIndices.Right;
                    }
                }

                if (keyboardState.IsKeyDown(Keys.Left) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Left))
                {
                    if (m_Buttons[m_CurrentActiveItem].ActionIndices.Left != -1)
                    {
                        Sound.MenuClick();
                        m_CurrentActiveItem = m_Buttons[m_CurrentActiveItem].ActionIndices.Left;
                    }
                }

                // Reaching navigation mode with a pending button means its edit just ended, either
                // confirmed with Enter or reset by Escape, so its current option is applied once
                // here.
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

                // Jump back.
                if (keyboardState.IsKeyDown(Keys.Escape) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Escape))
                {
                    // Escape leaves only in navigation mode; in edit mode it cancels the edit
                    // instead.
                    GameScreenManager.ShowScreen(this.GetQuitScreen());
                    // To prevent escape press on the quitted screen to have an effect.
                    GameScreenManager.PREVIOUS_KEYBOARD_STATE = keyboardState;
                }

                m_Buttons[m_CurrentActiveItem].SetHovered(true);
            }
            // Here we change the value of our buttons.
            else
            {
                // Change the options of the button.
                if (m_Buttons[m_CurrentActiveItem].IsKeyButton == false)
                {
                    // Only value buttons cycle with the arrows. For key buttons an arrow press is
                    // taken as the new binding further below.
                    if (keyboardState.IsKeyDown(Keys.Right) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Right))
                    {
                        m_Buttons[m_CurrentActiveItem].ShowNextOption();
                    }

                    if (keyboardState.IsKeyDown(Keys.Left) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Left))
                    {
                        m_Buttons[m_CurrentActiveItem].ShowPreviousOption();
                    }
                }

                // Cancels the edit: the button's starting value is restored before leaving edit
                // mode. The next navigation frame still passes it through ApplySettings.
                if (keyboardState.IsKeyDown(Keys.Escape) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Escape) && m_ButtonActivated)
                {
                    m_Buttons[m_CurrentActiveItem].Activated = false;
                    m_Buttons[m_CurrentActiveItem].Update(gameTime);
                    m_Buttons[m_CurrentActiveItem].ResetToInitialValue();
                    m_ButtonActivated = !m_ButtonActivated;
                }
            }

            // While a key button is in edit mode, any change in keyboard state is treated as a
            // binding attempt.
            if (m_ButtonActivated && keyboardState != GameScreenManager.PREVIOUS_KEYBOARD_STATE && m_Buttons[m_CurrentActiveItem].IsKeyButton)
            {
                if (keyboardState.IsKeyDown(Keys.Escape) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Escape))
                {
                    m_Buttons[m_CurrentActiveItem].Activated = false;
                    m_Buttons[m_CurrentActiveItem].Update(gameTime);
                    m_ButtonActivated = !m_ButtonActivated;
                }
                else if (keyboardState.GetPressedKeys().Length > 0)
                {
                    // Only the first entry of GetPressedKeys is used when several keys are down.
                    // SetNewKey stores it in Settings and saves right away.
                    SetNewKey(keyboardState.GetPressedKeys()[0]);
                    m_Buttons[m_CurrentActiveItem].Activated = false;
                    m_Buttons[m_CurrentActiveItem].Update(gameTime);
                    m_ButtonActivated = !m_ButtonActivated;
                }
            }
            else
            {
                // Enter toggles edit mode. When entering it, the button is marked active and
                // unhovered, and remembered in m_ActivatedButton for applying later.
                if (keyboardState.IsKeyDown(Keys.Enter) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Enter))
                {
                    m_ButtonActivated = !m_ButtonActivated;

                    if (m_ButtonActivated)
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
        /// Mirrors CheckKeyboard for the first gamepad: A enters edit mode and B cancels or leaves
        /// the screen. Pushing the left thumbstick past ±0.5 counts as a D-pad press, but only on
        /// the frame it crosses that threshold.
        /// </summary>
        private void CheckGamePad(GameTime gameTime)
        {
            GamePadState gamePadState = GamePad.GetState(PlayerIndex.One);

            if (m_ButtonActivated == false)
            {
                // The stick's Y axis is negative when pushed down, so a drop from above -0.5 to
                // below it counts as Down.
                if ((gamePadState.IsButtonDown(Buttons.DPadDown) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadDown)) ||
                    (gamePadState.ThumbSticks.Left.Y < -0.5f && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.Y > -0.5f))
                {
                    if (m_Buttons[m_CurrentActiveItem].ActionIndices.Down != -1)
                    {
                        Sound.MenuClick();
                        m_CurrentActiveItem = m_Buttons[m_CurrentActiveItem].ActionIndices.Down;
                    }
                }

                if ((gamePadState.IsButtonDown(Buttons.DPadUp) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadUp)) ||
                    (gamePadState.ThumbSticks.Left.Y > 0.5f && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.Y < 0.5f))
                {
                    if (m_Buttons[m_CurrentActiveItem].ActionIndices.Up != -1)
                    {
                        Sound.MenuClick();
                        m_CurrentActiveItem = m_Buttons[m_CurrentActiveItem].ActionIndices.Up;
                    }
                }

                if ((gamePadState.IsButtonDown(Buttons.DPadRight) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadRight)) ||
                    (gamePadState.ThumbSticks.Left.X > 0.5f && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.X < 0.5f))
                {
                    if (m_Buttons[m_CurrentActiveItem].ActionIndices.Right != -1)
                    {
                        Sound.MenuClick();
                        m_CurrentActiveItem = m_Buttons[m_CurrentActiveItem].ActionIndices.Right;
                    }
                }

                if ((gamePadState.IsButtonDown(Buttons.DPadLeft) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadLeft)) ||
                    (gamePadState.ThumbSticks.Left.X < -0.5f && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.X > -0.5f))
                {
                    if (m_Buttons[m_CurrentActiveItem].ActionIndices.Left != -1)
                    {
                        Sound.MenuClick();
                        m_CurrentActiveItem = m_Buttons[m_CurrentActiveItem].ActionIndices.Left;
                    }
                }

                // Same pending-apply step as on the keyboard. Whichever device polls first after
                // an edit ends applies it, and the field is cleared so it is not applied twice.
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

                // Jump back.
                if (gamePadState.IsButtonDown(Buttons.B) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.B))
                {
                    if (!m_ButtonActivated)
                    {
                        // PREVIOUS_GAMEPAD_STATE is overwritten so the new screen sees B as
                        // already held and does not react to the same press.
                        GameScreenManager.ShowScreen(this.GetQuitScreen());
                        // To prevent a B press on the quitted screen to have an effect.
                        GameScreenManager.PREVIOUS_GAMEPAD_STATE = gamePadState;
                    }
                }

                m_Buttons[m_CurrentActiveItem].SetHovered(true);
            }
            // Here we change the value of our buttons.
            else
            {
                // Change the options of the button.
                if (m_Buttons[m_CurrentActiveItem].IsKeyButton == false)
                {
                    // Value buttons step through their options with the D-pad or a stick crossing;
                    // key buttons cannot be changed from the gamepad.
                    if ((gamePadState.IsButtonDown(Buttons.DPadRight) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadRight)) ||
                        (gamePadState.ThumbSticks.Left.X > 0.5f && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.X < 0.5f))
                    {
                        m_Buttons[m_CurrentActiveItem].ShowNextOption();
                    }

                    if ((gamePadState.IsButtonDown(Buttons.DPadLeft) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadLeft)) ||
                        (gamePadState.ThumbSticks.Left.X < -0.5f && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.X > -0.5f))
                    {
                        m_Buttons[m_CurrentActiveItem].ShowPreviousOption();
                    }
                }

                // B cancels an edit the same way Escape does: the value is restored, and the next
                // navigation frame still runs ApplySettings.
                if (gamePadState.IsButtonDown(Buttons.B) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.B) && m_ButtonActivated)
                {
                    m_Buttons[m_CurrentActiveItem].Activated = false;
                    m_Buttons[m_CurrentActiveItem].Update(gameTime);
                    m_Buttons[m_CurrentActiveItem].ResetToInitialValue();
                    m_ButtonActivated = !m_ButtonActivated;
                }
            }

            // While a key button is in edit mode, any change in the gamepad state is consumed here
            // and only B has an effect.
            if (m_ButtonActivated && gamePadState != GameScreenManager.PREVIOUS_GAMEPAD_STATE && m_Buttons[m_CurrentActiveItem].IsKeyButton)
            {
                if (gamePadState.IsButtonDown(Buttons.B) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.B))
                {
                    m_Buttons[m_CurrentActiveItem].Activated = false;
                    m_Buttons[m_CurrentActiveItem].Update(gameTime);
                    m_ButtonActivated = !m_ButtonActivated;
                }

                // This return skips the PREVIOUS_GAMEPAD_STATE update at the end of the method for
                // that frame.
                return;
            }
            else
            {
                // A toggles edit mode exactly as Enter does, setting m_ActivatedButton for the
                // later apply step.
                if (gamePadState.IsButtonDown(Buttons.A) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.A))
                {
                    m_ButtonActivated = !m_ButtonActivated;

                    if (m_ButtonActivated)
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

            // Needed if we come back from a paused state.
            GameScreenManager.PREVIOUS_GAMEPAD_STATE = gamePadState;
        }

        /// <summary>
        /// Uses m_CurrentActiveItem to choose both the button whose text changes and the Settings
        /// key to overwrite. Types that are not key bindings only change the text before saving.
        /// </summary>
        public void SetNewKey(Keys key)
        {
            // The text is key.ToString() as is, without the upper-casing SetupButtons and
            // LoadSettings apply.
            m_Buttons[m_CurrentActiveItem].SetCurrentOption(key.ToString());

            switch (m_Buttons[m_CurrentActiveItem].ButtonType)
            {
                case ButtonType.FORWARD:
                    Settings.KeyForward = key;
                    break;

                case ButtonType.BACKWARD:
                    Settings.KeyBackward = key;
                    break;

                case ButtonType.STRAFE_LEFT:
                    Settings.KeyStrafeLeft = key;
                    break;

                case ButtonType.STRAFE_RIGHT:
                    Settings.KeyStrafeRight = key;
                    break;

                case ButtonType.ACTION:
                    Settings.KeyAction = key;
                    break;

                case ButtonType.JUMP:
                    Settings.KeyJump = key;
                    break;
            }

            // The binding is saved immediately. The apply step that follows when edit mode ends
            // then only repeats the reload, save and next-screen check.
            IniWriter.Save();
            CheckForChangedSettings();
        }

        /// <summary>
        /// Order sets layering: the background first, then the button sprites, then the labels on
        /// top.
        /// </summary>
        public override void Draw(GameTime gameTime, SpriteBatch batch)
        {
            // The background fills the whole current viewport whatever its size, so it is scaled
            // rather than drawn at its own size.
            batch.Draw(m_OptionsMenuTexture, new Rectangle(0, 0, m_GraphicsDevice.Viewport.Width, m_GraphicsDevice.Viewport.Height), Color.White);

            // Textures of the Buttons
            DrawButtons(batch);

            // Our labels
            DrawLabels(batch);
        }

        public void DrawLabels(SpriteBatch batch)
        {
            foreach (TextLabel label in m_TextLabels)
            {
                // The label text is scaled uniformly by Main.SCALE_FACTOR_WIDTH; the height factor
                // only affects where labels are placed.
                batch.DrawString(label.Font, label.Text, label.Position, label.Color, 0f, new Vector2(0f, 0f), Main.SCALE_FACTOR_WIDTH, SpriteEffects.None, 0f);
            }
        }

        public void DrawButtons(SpriteBatch batch)
        {
            foreach (OptionScreenButton btn in m_Buttons)
            {
                btn.Draw(batch);
            }
        }

        /// <summary>
        /// Always true, so this screen never reports itself as unfinished.
        /// </summary>
        public override bool IsDone()
        {
            return true;
        }

        /// <summary>
        /// Collects the adapter's display modes as distinct width/height pairs, sorts them, and
        /// formats each as "W x H". That same format is built by LoadSettings and parsed by
        /// ApplySettings.
        /// </summary>
        public static List<string> GetAvailableScreenResolutions()
        {
            List<string> resolutions = new List<string>();

            List<ScreenResolution> tmp = new List<ScreenResolution>();
            // One width and height can appear in several display modes, so duplicates are removed
            // by the Contains check below.
            DisplayModeCollection dmc = GraphicsAdapter.DefaultAdapter.SupportedDisplayModes;

            foreach (DisplayMode dm in dmc)
            {
                ScreenResolution scrnRes;
                scrnRes.Width = dm.Width;
                scrnRes.Height = dm.Height;

                // Contains uses ScreenResolution equality; here only Width and Height are set, so
                // two modes that differ only in other properties count as one entry.
                if (!tmp.Contains(scrnRes))
                {
                    tmp.Add(scrnRes);
                }
            }

            // The order of the resolution options, and so the cycling order in the menu, comes
            // from ScreenResolution's own comparison.
            tmp.Sort();

            foreach (ScreenResolution scrnRes in tmp)
            {
                // A mode of 1280 by 720 becomes "1280 x 720", with spaces around the 'x' that
                // ApplySettings tolerates when parsing.
                resolutions.Add(scrnRes.Width + " x " + scrnRes.Height);
            }

            return resolutions;
        }

        /// <summary>
        /// Menu audio is faded out before the base screen reset runs.
        /// </summary>
        public override void Reset()
        {
            Sound.MenuFadeOut();
            base.Reset();
        }

    }
}
