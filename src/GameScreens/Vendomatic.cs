/*
 * Runs the vendomatic shop screen, where the player spends scrap to repair four armour parts
 * (helmet, torso, arms, legs) and to refill weapon ammo. LoadContent builds five menu buttons and
 * five matching button boxes in the same index order, so the one index m_CurrentActiveItem selects
 * both the hovered button and the box that repairs act on. Each Update reads keyboard then gamepad
 * input, moves the selection along each button's ActionIndices, and runs partial or full repairs,
 * which write the new value straight into HeroData. It then recolours the boxes and recomputes the
 * scrap cost for the selected box. The scrap total is a working copy that Reset writes back to
 * HeroData, after restoring the weapon type saved at load.
 */
#region Using Statements
using System;
using System.Collections.Generic;
using Bash.HeroNS;
using Bash.Managers;
using Bash.Utils;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Storage;
using SpriteSheetRuntime;

#endregion

namespace Bash.GameScreens
{
    public class Vendomatic : GameScreen
    {
        #region Constants

        /// <summary>
        /// Screen offsets in unscaled pixels; each use multiplies them by Main.SCALE_FACTOR_WIDTH
        /// or SCALE_FACTOR_HEIGHT. They position the value text inside a button box, and the
        /// right-side value also serves as a button placement offset in SetupButtons.
        /// </summary>
        const float BUTTON_Y_OFFSET = 25f;
        const float BUTTON_X_OFFSET_RIGHT = 110f;
        const float BUTTON_X_OFFSET_LEFT = 15f;

        /// <summary>
        /// Modulus used once Space or X has been held past 2500 ms; any elapsed time is a multiple
        /// of 1, so a partial repair then happens on every frame.
        /// </summary>
        const int AUTO_UPDATE_RATE = 1;

        /// <summary>
        /// This is the cost to purchase 1 unit of damage
        /// </summary>
        const int DAMAGE_UNIT_COST = 10;

        #endregion

        #region Members

        /// <summary>
        /// Full-screen backdrop, stretched to the viewport in Draw; every other sprite comes from
        /// the shared sprite sheet.
        /// </summary>
        private Texture2D m_VendomaticTexture;

        private Rectangle m_HelmetNormalRect;
        private Rectangle m_HelmetHoverRect;

        private Rectangle m_ArmsNormalRect;
        private Rectangle m_ArmsHoverRect;

        private Rectangle m_LegsNormalRect;
        private Rectangle m_LegsHoverRect;

        private Rectangle m_AmmoNormalRect;
        private Rectangle m_AmmoHoverRect;

        private Rectangle m_TorsoNormalRect;
        private Rectangle m_TorsoHoverRect;

        private ButtonBox m_HelmetButtonBox;
        private ButtonBox m_ArmsButtonBox;
        private ButtonBox m_LegsButtonBox;
        private ButtonBox m_AmmoButtonBox;
        private ButtonBox m_TorsoButtonBox;

        /// <summary>
        /// Holds helmet, torso, arms, ammo, legs in that order, the same order as m_MenuButtons and
        /// m_ButtonDestRects; m_CurrentActiveItem indexes all three, so adding or reordering an
        /// entry in one list needs the same change in the others.
        /// </summary>
        private List<ButtonBox> m_ButtonBoxes;


        //weapon icon
        private Rectangle m_WeaponFrosterIcoRect;
        private Rectangle m_WeaponPulsatorIcoRect;
        private Rectangle m_WeaponBiobubblerIcoRect;
        private Rectangle m_WeaponInflaminatorIcoRect;

        /// <summary>
        /// Sprite-sheet source rectangle for the weapon whose ammo is being refilled, picked by
        /// SetWeaponIcon from the four icon rectangles above.
        /// </summary>
        private Rectangle m_CurrentWeaponIcon;
        private Rectangle m_WeaponIconRect;
        private Rectangle m_WeaponArrowsRect;
        /// <summary>
        /// Alpha of the pulsing weapon arrows. It is stepped by m_FadeIncrement every Update and
        /// may leave 0..255 by one step, which is why DrawWeaponIcon clamps it before building the
        /// colour.
        /// </summary>
        private float m_WeaponArrowsAlpha = 255f;
        /// <summary>
        /// Signed per-frame alpha step; its sign flips at the top and bottom of the fade.
        /// </summary>
        private int m_FadeIncrement = 15;

        private ButtonBox m_Bash;

        private Color m_ColorBashBlue;
        private SpriteFont m_Font;

        /// <summary>
        /// Scaled, viewport-centred screen rectangles for the five parts, shared between the
        /// buttons and their boxes.
        /// </summary>
        private List<Rectangle> m_ButtonDestRects;
        private List<ScreenButton> m_MenuButtons;

        /// <summary>
        /// Index into m_MenuButtons and m_ButtonBoxes; it starts at 0, the helmet, and only changes
        /// to an index stored in a button's ActionIndices.
        /// </summary>
        private Int32 m_CurrentActiveItem;

        private Rectangle m_StatusInfoRect;

        /// <summary>
        /// Set when the alpha overshoots 255 and cleared at the bottom; the lower turn only happens
        /// while it is set.
        /// </summary>
        private bool m_bHaveArrowsFadedIn;

        /// <summary>
        /// Milliseconds since Space or X was last freshly pressed; reset to 0 on the press and
        /// summed every Update.
        /// </summary>
        private int m_TimeSinceRefillPress;
        private bool m_AutoUpdateRepair;
        /// <summary>
        /// Modulus applied to m_TimeSinceRefillPress while the repair key is held: DAMAGE_UNIT_COST
        /// (10) at first, AUTO_UPDATE_RATE (1) after 2500 ms, and back to 10 on each fresh press.
        /// </summary>
        private int m_AutoUpdateRate = DAMAGE_UNIT_COST;

        /// <summary>
        /// Working copy of the player's scrap, loaded from HeroData.ScrapAmount and written back
        /// only in Reset; repairs take scrap from this field alone.
        /// </summary>
        private int m_ScrapCurrent;
        /// <summary>
        /// Cost of fully repairing or refilling the selected box, recomputed every Update by
        /// ShowScrapStatus; 0 means the box is already at its maximum.
        /// </summary>
        private int m_ScrapCost;
        /// <summary>
        /// Scrap left after a full repair; it is negative when the player can't afford one.
        /// </summary>
        private int m_ScrapRemaining;
        /// <summary>
        /// True when m_ScrapRemaining is negative; it blocks DoFullRepair and turns the cost and
        /// remaining figures red.
        /// </summary>
        private bool m_ScrapCostTooHigh;
        /// <summary>
        /// Weapon type in use when the screen loaded; Reset puts it back, so weapon browsing on
        /// this screen lasts only while the screen is open.
        /// </summary>
        private WeaponType m_PrevWeaponType;

        #endregion

        #region AssetCreation

        /// <summary>
        /// Loads the assets and builds the layout. The order matters: SetupButtons fills
        /// m_ButtonDestRects, which SetupButtonBoxes reads, and SetupWeaponIcon fills the icon
        /// rectangles that SetWeaponIcon picks from.
        /// </summary>
        public override void LoadContent(ContentManager content, GraphicsDevice graphicsDevice, Effect shader, GAMESCREENTYPE quitScreenType)
        {
            m_GraphicsDevice = graphicsDevice;

            m_VendomaticTexture = content.Load<Texture2D>("Screens/vendomatic-background");
            m_SpriteSheet = content.Load<SpriteSheet>("Screens/SpriteSheet");

            // Takes a copy of the scrap total; every deduction on this screen goes against this
            // copy until Reset stores it back.
            m_ScrapCurrent = HeroData.ScrapAmount;

            m_ScreenType = GAMESCREENTYPE.VENDOMATIC;

            m_Font = content.Load<SpriteFont>("Fonts/Vendomatic");

            m_ColorBashBlue = new Color(0, 180, 255);

            // Also records the current weapon type in m_PrevWeaponType before anything on this
            // screen can change it.
            SetupWeaponIcon();
            SetupScrapStatus();
            SetupButtons();
            SetupButtonBoxes();
            SetupBash();
            SetWeaponIcon();

            Sound.MenuVendomaticEnter();
        }

        /// <summary>
        /// Builds one pulsating ScreenButton per part and wires the directional graph between them.
        /// Indices are 0 helmet, 1 torso, 2 arms, 3 ammo, 4 legs; a direction whose value is -1 is
        /// ignored by the input checks. For example, Right from the helmet (0) goes to the torso
        /// (1), and Down from there goes to the arms (2).
        /// </summary>
        private void SetupButtons()
        {
            m_MenuButtons = new List<ScreenButton>();

            m_HelmetNormalRect = m_SpriteSheet.SourceRectangle("vendomatic-helmet-normal");
            m_HelmetHoverRect = m_SpriteSheet.SourceRectangle("vendomatic-helmet-hover");

            m_ArmsNormalRect = m_SpriteSheet.SourceRectangle("vendomatic-arms-normal");
            m_ArmsHoverRect = m_SpriteSheet.SourceRectangle("vendomatic-arms-hover");

            m_LegsNormalRect = m_SpriteSheet.SourceRectangle("vendomatic-legs-normal");
            m_LegsHoverRect = m_SpriteSheet.SourceRectangle("vendomatic-legs-hover");

            m_AmmoNormalRect = m_SpriteSheet.SourceRectangle("vendomatic-ammo-normal");
            m_AmmoHoverRect = m_SpriteSheet.SourceRectangle("vendomatic-ammo-hover");

            m_TorsoNormalRect = m_SpriteSheet.SourceRectangle("vendomatic-torso-normal");
            m_TorsoHoverRect = m_SpriteSheet.SourceRectangle("vendomatic-torso-hover");

            // Each rectangle is centred on the viewport plus a scaled offset and sized from its
            // sprite's source rectangle, so the layout follows the resolution. At a scale of 1 on
            // a 1280 wide viewport, the helmet's X is 640 - 110 = 530.
            m_ButtonDestRects = new List<Rectangle>();

            m_ButtonDestRects.Add(new Rectangle(
                                      (int)m_GraphicsDevice.Viewport.Width / 2 - (int)(BUTTON_X_OFFSET_RIGHT * Main.SCALE_FACTOR_WIDTH),
                                      (int)m_GraphicsDevice.Viewport.Height / 2 - (int)(225 * Main.SCALE_FACTOR_HEIGHT),
                                      (int)(m_HelmetNormalRect.Width * Main.SCALE_FACTOR_WIDTH),
                                      (int)(m_HelmetNormalRect.Height * Main.SCALE_FACTOR_HEIGHT)));

            // The torso rectangle reuses BUTTON_X_OFFSET_RIGHT (110) as its vertical offset,
            // placing it 110 scaled pixels above centre.
            m_ButtonDestRects.Add(new Rectangle(
                                      (int)m_GraphicsDevice.Viewport.Width / 2 + (int)(250 * Main.SCALE_FACTOR_WIDTH),
                                      (int)m_GraphicsDevice.Viewport.Height / 2 - (int)(BUTTON_X_OFFSET_RIGHT * Main.SCALE_FACTOR_HEIGHT),
                                      (int)(m_TorsoHoverRect.Width * Main.SCALE_FACTOR_WIDTH),
                                      (int)(m_TorsoHoverRect.Height * Main.SCALE_FACTOR_HEIGHT)));

            m_ButtonDestRects.Add(new Rectangle(
                                      (int)m_GraphicsDevice.Viewport.Width / 2 + (int)(290 * Main.SCALE_FACTOR_WIDTH),
                                      (int)m_GraphicsDevice.Viewport.Height / 2 + (int)(40 * Main.SCALE_FACTOR_HEIGHT),
                                      (int)(m_ArmsHoverRect.Width * Main.SCALE_FACTOR_WIDTH),
                                      (int)(m_ArmsHoverRect.Height * Main.SCALE_FACTOR_HEIGHT)));

            m_ButtonDestRects.Add(new Rectangle(
                                      (int)m_GraphicsDevice.Viewport.Width / 2 - (int)(130 * Main.SCALE_FACTOR_WIDTH),
                                      (int)m_GraphicsDevice.Viewport.Height / 2 - (int)(80 * Main.SCALE_FACTOR_HEIGHT),
                                      (int)(m_AmmoHoverRect.Width * Main.SCALE_FACTOR_WIDTH),
                                      (int)(m_AmmoHoverRect.Height * Main.SCALE_FACTOR_HEIGHT)));

            m_ButtonDestRects.Add(new Rectangle(
                                      (int)m_GraphicsDevice.Viewport.Width / 2 - (int)(105 * Main.SCALE_FACTOR_WIDTH),
                                      (int)m_GraphicsDevice.Viewport.Height / 2 + (int)(170 * Main.SCALE_FACTOR_HEIGHT),
                                      (int)(m_LegsHoverRect.Width * Main.SCALE_FACTOR_WIDTH),
                                      (int)(m_LegsHoverRect.Height * Main.SCALE_FACTOR_HEIGHT)));


            // Every button carries GAMESCREENTYPE.PAUSE as its screen type; Update copies the
            // selected one into m_NextScreenType.
            ScreenButton screenButton = new ScreenButton(
                                           m_SpriteSheet.Texture,
                                           m_HelmetNormalRect,
                                           m_HelmetHoverRect,
                                           GAMESCREENTYPE.PAUSE,
                                           m_ButtonDestRects[0].X,
                                           m_ButtonDestRects[0].Y);
            // The helmet gets only Right and Down links, to torso (1) and ammo (3).
            screenButton.ActionIndices.Right = 1;
            screenButton.ActionIndices.Down = 3;
            screenButton.Pulsate(true);

            m_MenuButtons.Add(screenButton);

            screenButton = new ScreenButton(
                                m_SpriteSheet.Texture,
                                m_TorsoNormalRect,
                                m_TorsoHoverRect,
                                GAMESCREENTYPE.PAUSE,
                                m_ButtonDestRects[1].X,
                                m_ButtonDestRects[1].Y);
            // The torso sends both Right and Down to the arms (2), and both Left and Up back to
            // the helmet (0).
            screenButton.ActionIndices.Right = 2;
            screenButton.ActionIndices.Down = 2;
            screenButton.ActionIndices.Left = 0;
            screenButton.ActionIndices.Up = 0;
            screenButton.Pulsate(true);

            m_MenuButtons.Add(screenButton);

            screenButton = new ScreenButton(
                                    m_SpriteSheet.Texture,
                                    m_ArmsNormalRect,
                                    m_ArmsHoverRect,
                                    GAMESCREENTYPE.PAUSE,
                                    m_ButtonDestRects[2].X,
                                    m_ButtonDestRects[2].Y);
            screenButton.ActionIndices.Up = 1;
            screenButton.ActionIndices.Down = 4;
            screenButton.ActionIndices.Right = 4;
            screenButton.ActionIndices.Left = 3;
            screenButton.Pulsate(true);

            m_MenuButtons.Add(screenButton);

            screenButton = new ScreenButton(
                                m_SpriteSheet.Texture,
                                m_AmmoNormalRect,
                                m_AmmoHoverRect,
                                GAMESCREENTYPE.PAUSE,
                                m_ButtonDestRects[3].X,
                                m_ButtonDestRects[3].Y);
            screenButton.ActionIndices.Up = 0;
            screenButton.ActionIndices.Down = 4;
            screenButton.ActionIndices.Right = 2;
            screenButton.Pulsate(true);

            m_MenuButtons.Add(screenButton);

            screenButton = new ScreenButton(
                                m_SpriteSheet.Texture,
                                m_LegsNormalRect,
                                m_LegsHoverRect,
                                GAMESCREENTYPE.PAUSE,
                                m_ButtonDestRects[4].X,
                                m_ButtonDestRects[4].Y);
            screenButton.ActionIndices.Up = 3;
            screenButton.ActionIndices.Right = 2;
            screenButton.Pulsate(true);

            m_MenuButtons.Add(screenButton);


            // Hover starts on the item at m_CurrentActiveItem, the helmet on first load; Update
            // re-applies hover every frame after clearing all buttons.
            m_MenuButtons[m_CurrentActiveItem].SetHovered(true);
        }

        /// <summary>
        /// Creates the five value boxes that sit under the buttons, in the same order as
        /// m_ButtonDestRects so that index i of each list describes the same part. Health boxes
        /// start from HeroData's part health; the ammo box holds HeroData.Ammo with the current
        /// maximum in ExtraValue.
        /// </summary>
        private void SetupButtonBoxes()
        {
            m_ButtonBoxes = new List<ButtonBox>();

            m_HelmetButtonBox = new ButtonBox();
            m_HelmetButtonBox.Texture = m_SpriteSheet.Texture;
            m_HelmetButtonBox.SourceRect = m_SpriteSheet.SourceRectangle("vendomatic-buttonbg-dr");
            m_HelmetButtonBox.Color = m_ColorBashBlue;
            m_HelmetButtonBox.DestRect = m_ButtonDestRects[0];
            // Boxes on this sprite background start their text 15 scaled pixels in; the torso and
            // arms boxes use 110 instead.
            m_HelmetButtonBox.Textpos.X = m_HelmetButtonBox.DestRect.X + BUTTON_X_OFFSET_LEFT *
                                          Main.SCALE_FACTOR_WIDTH;
            m_HelmetButtonBox.Textpos.Y = m_HelmetButtonBox.DestRect.Y + (BUTTON_Y_OFFSET *
                                                                          Main.SCALE_FACTOR_HEIGHT);
            m_HelmetButtonBox.Value = (int)HeroData.HealthHelmet;
            m_HelmetButtonBox.ButtonBoxType = ButtonBoxType.HELMET;

            m_ButtonBoxes.Add(m_HelmetButtonBox);

            m_TorsoButtonBox = new ButtonBox();
            m_TorsoButtonBox.Texture = m_SpriteSheet.Texture;
            m_TorsoButtonBox.SourceRect = m_SpriteSheet.SourceRectangle("vendomatic-buttonbg-dl");
            m_TorsoButtonBox.Color = m_ColorBashBlue;
            m_TorsoButtonBox.DestRect = m_ButtonDestRects[1];
            m_TorsoButtonBox.Textpos.X = m_TorsoButtonBox.DestRect.X + BUTTON_X_OFFSET_RIGHT *
                                         Main.SCALE_FACTOR_WIDTH;
            m_TorsoButtonBox.Textpos.Y = m_TorsoButtonBox.DestRect.Y +
                                         (BUTTON_Y_OFFSET * Main.SCALE_FACTOR_HEIGHT);
            m_TorsoButtonBox.Value = (int)HeroData.HealthTorso;
            m_TorsoButtonBox.ButtonBoxType = ButtonBoxType.TORSO;

            m_ButtonBoxes.Add(m_TorsoButtonBox);

            m_ArmsButtonBox = new ButtonBox();
            m_ArmsButtonBox.Texture = m_SpriteSheet.Texture;
            m_ArmsButtonBox.SourceRect = m_SpriteSheet.SourceRectangle("vendomatic-buttonbg-dl");
            m_ArmsButtonBox.Color = m_ColorBashBlue;
            m_ArmsButtonBox.DestRect = m_ButtonDestRects[2];
            m_ArmsButtonBox.Textpos.X = m_ArmsButtonBox.DestRect.X + BUTTON_X_OFFSET_RIGHT *
                                        Main.SCALE_FACTOR_WIDTH;
            m_ArmsButtonBox.Textpos.Y = m_ArmsButtonBox.DestRect.Y + (BUTTON_Y_OFFSET *
                                                                      Main.SCALE_FACTOR_HEIGHT);
            m_ArmsButtonBox.Value = (int)HeroData.HealthArms;
            m_ArmsButtonBox.ButtonBoxType = ButtonBoxType.ARMS;

            m_ButtonBoxes.Add(m_ArmsButtonBox);

            m_AmmoButtonBox = new ButtonBox();
            m_AmmoButtonBox.Texture = m_SpriteSheet.Texture;
            m_AmmoButtonBox.SourceRect = m_SpriteSheet.SourceRectangle("vendomatic-buttonbg-dr");
            m_AmmoButtonBox.Color = m_ColorBashBlue;
            m_AmmoButtonBox.DestRect = m_ButtonDestRects[3];
            m_AmmoButtonBox.Textpos.X = m_AmmoButtonBox.DestRect.X + BUTTON_X_OFFSET_LEFT *
                                        Main.SCALE_FACTOR_WIDTH;
            m_AmmoButtonBox.Textpos.Y = m_AmmoButtonBox.DestRect.Y + (BUTTON_Y_OFFSET *
                                                                      Main.SCALE_FACTOR_HEIGHT);
            // The health boxes cast HeroData values to int; the ammo box assigns HeroData.Ammo
            // directly.
            m_AmmoButtonBox.Value = HeroData.Ammo;
            // ExtraValue is only read for the ammo box: it is the denominator in the "AMMO x/y"
            // label and is refreshed each Update by UpdateWeaponBox.
            m_AmmoButtonBox.ExtraValue = Weapon.MaxCurrentAmmo;
            m_AmmoButtonBox.ButtonBoxType = ButtonBoxType.AMMO;

            m_ButtonBoxes.Add(m_AmmoButtonBox);


            m_LegsButtonBox = new ButtonBox();
            m_LegsButtonBox.Texture = m_SpriteSheet.Texture;
            m_LegsButtonBox.SourceRect = m_SpriteSheet.SourceRectangle("vendomatic-buttonbg-ur");
            m_LegsButtonBox.Color = m_ColorBashBlue;
            m_LegsButtonBox.DestRect = m_ButtonDestRects[4];
            m_LegsButtonBox.Textpos.X = m_LegsButtonBox.DestRect.X + BUTTON_X_OFFSET_LEFT *
                                        Main.SCALE_FACTOR_WIDTH;
            m_LegsButtonBox.Textpos.Y = m_LegsButtonBox.DestRect.Y + (BUTTON_Y_OFFSET *
                                                                      Main.SCALE_FACTOR_HEIGHT);
            m_LegsButtonBox.Value = (int)HeroData.HealthLegs;
            m_LegsButtonBox.ButtonBoxType = ButtonBoxType.LEGS;

            m_ButtonBoxes.Add(m_LegsButtonBox);
        }

        /// <summary>
        /// The hero sprite is a ButtonBox used only for its texture and rectangles; it is drawn
        /// with white and takes no input.
        /// </summary>
        private void SetupBash()
        {
            m_Bash = new ButtonBox();
            m_Bash.Texture = m_SpriteSheet.Texture;
            m_Bash.SourceRect = m_SpriteSheet.SourceRectangle("vendomatic-bash-front");
            m_Bash.DestRect = new Rectangle(
                m_GraphicsDevice.Viewport.Width / 2 + (int)(50 * Main.SCALE_FACTOR_WIDTH),
                m_GraphicsDevice.Viewport.Height / 2 - (int)(200 * Main.SCALE_FACTOR_HEIGHT),
                (int)(m_Bash.SourceRect.Width * Main.SCALE_FACTOR_WIDTH),
                (int)(m_Bash.SourceRect.Height * Main.SCALE_FACTOR_HEIGHT));
        }

        /// <summary>
        /// Only caches the panel's source rectangle; the numbers drawn on it come from
        /// ShowScrapStatus.
        /// </summary>
        private void SetupScrapStatus()
        {
            m_StatusInfoRect = m_SpriteSheet.SourceRectangle("vendomatic-status-info");
        }

        /// <summary>
        /// Caches the four weapon icon rectangles plus the frame and arrow sprites. It defaults the
        /// displayed icon to the froster, which SetWeaponIcon then replaces with the real weapon's
        /// icon.
        /// </summary>
        private void SetupWeaponIcon()
        {
            m_WeaponFrosterIcoRect = m_SpriteSheet.SourceRectangle("hud-weaponicon-froster");
            m_WeaponPulsatorIcoRect = m_SpriteSheet.SourceRectangle("hud-weaponicon-pulsator");
            m_WeaponBiobubblerIcoRect = m_SpriteSheet.SourceRectangle("hud-weaponicon-biobubbler");
            m_WeaponInflaminatorIcoRect = m_SpriteSheet.SourceRectangle("hud-weaponicon-inflaminator");

            m_WeaponIconRect = m_SpriteSheet.SourceRectangle("vendomatic-ammo-weapons");

            m_WeaponArrowsRect = m_SpriteSheet.SourceRectangle("vendomatic-weapon-arrows");

            m_CurrentWeaponIcon = m_WeaponFrosterIcoRect;

            m_PrevWeaponType = Main.GetWeapon().WeaponType;
        }

        #endregion

        #region Update

        /// <summary>
        /// Frame update. Input runs first, so navigation and repairs act on last frame's selection
        /// and on the costs ShowScrapStatus computed last frame. Then hover is reset, box colours
        /// are refreshed, and the new selection's cost is computed for Draw.
        /// </summary>
        public override void Update(GameTime gameTime)
        {
            // Milliseconds from this frame only; at about 16 ms per frame, the 500 ms hold
            // threshold is crossed after roughly 31 frames.
            m_TimeSinceRefillPress += gameTime.ElapsedGameTime.Milliseconds;

            // Keyboard is polled before the gamepad, so when both move the selection in one frame,
            // the gamepad move starts from where the keyboard left it.
            CheckKeyboard();
            CheckGamePad();

            // Hover is cleared on every button before updating them, so only the selected button
            // ends the frame highlighted.
            foreach (ScreenButton screenButton in m_MenuButtons)
            {
                screenButton.SetHovered(false);
                screenButton.Update(gameTime);
            }

            m_MenuButtons[m_CurrentActiveItem].SetHovered(true);

            // The selected button's screen type is exposed through m_NextScreenType.
            m_NextScreenType = m_MenuButtons[m_CurrentActiveItem].GetScreenType();

            // UpdateButtonBoxes fades every box to alpha 155, so it has to run before the next
            // statement raises the selected box back to 255.
            UpdateButtonBoxes();
            UpdateWeaponBox();

            m_ButtonBoxes[m_CurrentActiveItem].Color = new Color(m_ButtonBoxes[m_CurrentActiveItem].Color.R, m_ButtonBoxes[m_CurrentActiveItem].Color.G, m_ButtonBoxes[m_CurrentActiveItem].Color.B, 255);

            // Recomputes m_ScrapCost, m_ScrapRemaining and m_ScrapCostTooHigh for the selected
            // box; the next frame's repairs and this frame's DrawScrapStatus both read these.
            ShowScrapStatus(m_ButtonBoxes[m_CurrentActiveItem]);

            // Triangle-wave pulse: from 255 the first step gives 270, which flips the step to -15.
            // The alpha then falls 255, 240 ... 15, where the lower check flips it to rising
            // again.
            m_WeaponArrowsAlpha += m_FadeIncrement;

            if(m_WeaponArrowsAlpha > 255)
            {
                m_FadeIncrement *= -1;
                m_bHaveArrowsFadedIn = true;
            }

            // The flag keeps the rise from being flipped straight back while the alpha is still at
            // or below 20.
            if(m_WeaponArrowsAlpha <= 20 && m_bHaveArrowsFadedIn)
            {
                m_FadeIncrement *= -1;
                m_bHaveArrowsFadedIn = false;
            }
        }

        /// <summary>
        /// Mouse wheel weapon cycling, called only while the ammo box is selected. It always stores
        /// the current mouse state as the previous one, so a scroll made on another box is not
        /// applied later.
        /// </summary>
        private void CheckMouse()
        {
            MouseState mouseState = Mouse.GetState();

            // Previous minus current, so rolling the wheel to a higher value gives a negative
            // difference, which ChangeWeapon turns into PreviousWeapon.
            int diffMouseScroll = GameScreenManager.PREVIOUS_MOUSE_STATE.ScrollWheelValue - mouseState.ScrollWheelValue;

            if (diffMouseScroll != 0)
            {
                ChangeWeapon(diffMouseScroll);
                Sound.MenuVendomaticChangeWeapon();
            }

            GameScreenManager.PREVIOUS_MOUSE_STATE = mouseState;
        }

        /// <summary>
        /// Keyboard handling. A key counts as pressed only when it is down now and was up in
        /// GameScreenManager.PREVIOUS_KEYBOARD_STATE, so holding a key fires once. Space alone also
        /// has hold-to-repeat behaviour.
        /// </summary>
        private void CheckKeyboard()
        {
            KeyboardState keyboardState = Keyboard.GetState();

            // A fresh Space press restarts the hold timer and slow rate and gives exactly one
            // partial repair.
            if (keyboardState.IsKeyDown(Keys.Space) &&
                GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Space))
            {
                m_TimeSinceRefillPress = 0;
                m_AutoUpdateRepair = false;
                m_AutoUpdateRate = DAMAGE_UNIT_COST;

                DoPartialRepair(m_ButtonBoxes[m_CurrentActiveItem]);
            }
            // While Space is held: past 500 ms auto-repair switches on, and a repair happens on
            // frames where the summed time is a multiple of m_AutoUpdateRate. For example, at a
            // total of 620 ms with rate 10 a repair fires, but at 627 ms it does not.
            if (keyboardState.IsKeyDown(Keys.Space))
            {
                if (m_TimeSinceRefillPress > 500)
                {
                    m_AutoUpdateRepair = true;
                }
                else
                {
                    m_AutoUpdateRepair = false;
                }

                // After 2500 ms the modulus drops to 1, so a repair happens on every frame until
                // the scrap runs short or the box reaches its maximum.
                if (m_TimeSinceRefillPress > 2500)
                {
                    m_AutoUpdateRate = AUTO_UPDATE_RATE;
                }

                if (m_AutoUpdateRepair && m_TimeSinceRefillPress % (m_AutoUpdateRate) == 0)
                {
                    m_AutoUpdateRepair = true;
                    DoPartialRepair(m_ButtonBoxes[m_CurrentActiveItem]);
                }
            }

            // Enter requests a full repair of the selected box; DoFullRepair itself checks
            // affordability through m_ScrapCostTooHigh.
            if (keyboardState.IsKeyDown(Keys.Enter) &&
               GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Enter))
            {
                DoFullRepair(m_ButtonBoxes[m_CurrentActiveItem]);
            }

            // Each arrow key moves along the selected button's link for that direction and plays a
            // click; a link of -1 leaves the selection unchanged.
            if (keyboardState.IsKeyDown(Keys.Right) &&
                GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Right) &&
                m_MenuButtons[m_CurrentActiveItem].ActionIndices.Right != -1)
            {
                Sound.MenuClick();
                m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Right;
            }

            if (keyboardState.IsKeyDown(Keys.Left) &&
               GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Left) &&
               m_MenuButtons[m_CurrentActiveItem].ActionIndices.Left != -1)
            {
                Sound.MenuClick();
                m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Left;
            }

            if (keyboardState.IsKeyDown(Keys.Down) &&
                GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Down) &&
                m_MenuButtons[m_CurrentActiveItem].ActionIndices.Down != -1)
            {
                Sound.MenuClick();
                m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Down;
            }

            if (keyboardState.IsKeyDown(Keys.Up) &&
                GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Up) &&
                m_MenuButtons[m_CurrentActiveItem].ActionIndices.Up != -1)
            {
                Sound.MenuClick();
                m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Up;
            }

            // m_QuitKey and m_QuitScreenType are used here without being set in this class.
            if (keyboardState.IsKeyDown(m_QuitKey) &&
                        GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(m_QuitKey))
            {
                // The current state is stored as the previous one before switching, so the quit
                // press is already recorded as held on the next edge check.
                GameScreenManager.PREVIOUS_KEYBOARD_STATE = keyboardState;

                GameScreenManager.ShowScreen(m_QuitScreenType);
            }

            // Weapon cycling by mouse wheel only applies to the ammo box, since the icon and
            // refill target are only shown for it.
            if (m_ButtonBoxes[m_CurrentActiveItem].ButtonBoxType == ButtonBoxType.AMMO)
            {
                CheckMouse();
            }

        }

        /// <summary>
        /// Gamepad version of CheckKeyboard for player one: X does the fresh-press and held partial
        /// repair with the same timers, Y does the full repair, and the D-pad or left stick moves
        /// the selection. While the ammo box is selected, the shoulder buttons and mouse wheel
        /// cycle the weapon.
        /// </summary>
        private void CheckGamePad()
        {
            GamePadState gamePadState = GamePad.GetState(PlayerIndex.One);

            if (gamePadState.IsButtonDown(Buttons.X) &&
                GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.X))
            {
                m_TimeSinceRefillPress = 0;
                m_AutoUpdateRepair = false;
                m_AutoUpdateRate = DAMAGE_UNIT_COST;
                DoPartialRepair(m_ButtonBoxes[m_CurrentActiveItem]);
            }

            if (gamePadState.IsButtonDown(Buttons.X))
            {
                if (m_TimeSinceRefillPress > 500)
                {
                    m_AutoUpdateRepair = true;
                }
                else
                {
                    m_AutoUpdateRepair = false;
                }

                if (m_TimeSinceRefillPress > 2500)
                {
                    m_AutoUpdateRate = AUTO_UPDATE_RATE;
                }

                if (m_AutoUpdateRepair && m_TimeSinceRefillPress % (m_AutoUpdateRate) == 0)
                {
                    m_AutoUpdateRepair = true;
                    DoPartialRepair(m_ButtonBoxes[m_CurrentActiveItem]);
                }
            }

            if (gamePadState.IsButtonDown(Buttons.Y) &&
               GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.Y))
            {
                DoFullRepair(m_ButtonBoxes[m_CurrentActiveItem]);
            }

            // The stick counts as a press only when it crosses 0.5 this frame, having been below
            // it the frame before, so holding the stick over doesn't repeat the move.
            if ((gamePadState.IsButtonDown(Buttons.DPadRight) &&
                 GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadRight)) ||
                (gamePadState.ThumbSticks.Left.X > .5f && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.X < .5f))
            {
                if (m_MenuButtons[m_CurrentActiveItem].ActionIndices.Right != -1)
                {
                    Sound.MenuClick();
                    m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Right;
                }
            }

            if ((gamePadState.IsButtonDown(Buttons.DPadLeft) &&
                 GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadLeft)) ||
                (gamePadState.ThumbSticks.Left.X < -.5f && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.X > -.5f))
            {
                if (m_MenuButtons[m_CurrentActiveItem].ActionIndices.Left != -1)
                {
                    Sound.MenuClick();
                    m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Left;
                }
            }

            if ((gamePadState.IsButtonDown(Buttons.DPadDown) &&
                 GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadDown)) ||
                (gamePadState.ThumbSticks.Left.Y < -.5f && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.Y > -.5f))
            {
                if (m_MenuButtons[m_CurrentActiveItem].ActionIndices.Down != -1)
                {
                    Sound.MenuClick();
                    m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Down;
                }
            }

            if ((gamePadState.IsButtonDown(Buttons.DPadUp) &&
                 GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadUp)) ||
                (gamePadState.ThumbSticks.Left.Y > .5f && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.Y < .5f))
            {
                if (m_MenuButtons[m_CurrentActiveItem].ActionIndices.Up != -1)
                {
                    Sound.MenuClick();
                    m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Up;
                }
            }

            if (gamePadState.IsButtonDown(m_QuitButton) &&
                GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(m_QuitButton))
            {
                GameScreenManager.PREVIOUS_GAMEPAD_STATE = gamePadState;

                GameScreenManager.ShowScreen(m_QuitScreenType);
            }

            // CheckMouse is reached here as well as from CheckKeyboard when the ammo box is
            // selected.
            if (m_ButtonBoxes[m_CurrentActiveItem].ButtonBoxType == ButtonBoxType.AMMO)
            {
                CheckMouse();

                // Right shoulder passes -1, which makes ChangeWeapon call PreviousWeapon, and the
                // return skips the left shoulder check for this frame.
                if (gamePadState.Buttons.RightShoulder == ButtonState.Pressed &&
                    GameScreenManager.PREVIOUS_GAMEPAD_STATE.Buttons.RightShoulder == ButtonState.Released)
                {
                    ChangeWeapon(-1);
                    return;
                }

                // Left shoulder passes 1, which makes ChangeWeapon call NextWeapon, on the frame
                // the button goes from released to pressed.
                if (gamePadState.Buttons.LeftShoulder == ButtonState.Pressed)
                {
                    if (GameScreenManager.PREVIOUS_GAMEPAD_STATE.Buttons.LeftShoulder == ButtonState.Released)
                    {
                        ChangeWeapon(1);
                    }
                }
            }
        }

        /// <summary>
        /// Colours every box by its current value through GetButtonBoxColour, then sets alpha to
        /// 155 so unselected boxes look dimmer. Update raises the selected box back to 255
        /// afterwards.
        /// </summary>
        private void UpdateButtonBoxes()
        {
            foreach(ButtonBox buttonBox in m_ButtonBoxes)
            {
                buttonBox.Color = GetButtonBoxColour(buttonBox);
                buttonBox.Color = new Color(buttonBox.Color.R, buttonBox.Color.G, buttonBox.Color.B, 155);
            }
        }

        /// <summary>
        /// Refreshes the ammo box from HeroData.Ammo and Weapon.MaxCurrentAmmo every frame, so the
        /// label and cost follow weapon changes made on this screen.
        /// </summary>
        private void UpdateWeaponBox()
        {
            foreach(ButtonBox buttonBox in m_ButtonBoxes)
            {
                if (buttonBox.ButtonBoxType == ButtonBoxType.AMMO)
                {
                    buttonBox.ExtraValue = Weapon.MaxCurrentAmmo;
                    buttonBox.Value = HeroData.Ammo;
                }
            }
        }

        #endregion

        #region Draw

        /// <summary>
        /// Draw order sets the layering: backdrop, boxes, buttons, box text, hero, scrap panel, and
        /// the weapon icon group last, on top, and only when the ammo box is selected.
        /// </summary>
        public override void Draw(GameTime gameTime, SpriteBatch batch)
        {
            batch.Draw(m_VendomaticTexture,
               new Rectangle(0, 0, m_GraphicsDevice.Viewport.Width, m_GraphicsDevice.Viewport.Height), Color.White);

            DrawButtonBoxes(batch);
            DrawButtons(batch);
            DrawButtonText(batch);
            DrawBash(batch);
            DrawScrapStatus(batch);

            if (m_ButtonBoxes[m_CurrentActiveItem].ButtonBoxType == ButtonBoxType.AMMO)
            {
                DrawWeaponIcon(batch);
            }
        }

        private void DrawButtons(SpriteBatch batch)
        {
            foreach (ScreenButton screenButton in m_MenuButtons)
            {
                screenButton.Draw(batch);
            }
        }

        private void DrawButtonBoxes(SpriteBatch batch)
        {
            foreach (ButtonBox buttonBox in m_ButtonBoxes)
            {
                batch.Draw(
                    buttonBox.Texture,
                    buttonBox.DestRect,
                    buttonBox.SourceRect,
                    buttonBox.Color);
            }
        }

        /// <summary>
        /// The text takes its box's colour, including the 155 or 255 alpha, so a label dims and
        /// brightens with its box.
        /// </summary>
        private void DrawButtonText(SpriteBatch batch)
        {
            string text;

            foreach (ButtonBox buttonBox in m_ButtonBoxes)
            {
                if (buttonBox.ButtonBoxType == ButtonBoxType.AMMO)
                {
                    // For the ammo box, Value is current ammo and ExtraValue the maximum; for
                    // example Value 12 with a maximum of 30 reads "AMMO 12/30".
                    text = "AMMO " + buttonBox.Value + "/" + buttonBox.ExtraValue;
                }
                else
                {
                    text = "HEALTH " + buttonBox.Value;
                }

                batch.DrawString(
                    m_Font,
                    text,
                    new Vector2((int)buttonBox.Textpos.X,
                    (int)buttonBox.Textpos.Y),
                    buttonBox.Color,
                    0,
                    new Vector2(0, 0),
                    1 *
                    Main.SCALE_FACTOR_WIDTH,
                    SpriteEffects.None,
                    0.0f);
            }
        }

        /// <summary>
        /// Draws the scrap panel and four figures in a column at the same scaled x: the fixed "10"
        /// label, current scrap, full repair cost at 1.5 times the text scale, and scrap remaining
        /// after that repair.
        /// </summary>
        private void DrawScrapStatus(SpriteBatch batch)
        {
            Color statusColor = m_ColorBashBlue;
            Color updateColour = new Color(141, 218, 37);
            // When a full repair is unaffordable, the cost and remaining figures turn red; the
            // other two figures stay blue.
            if (m_ScrapCostTooHigh)
            {
                statusColor = Color.Red;
                updateColour = Color.Red;
            }

            int xPos = (int)(215 * Main.SCALE_FACTOR_WIDTH);

            batch.Draw(m_SpriteSheet.Texture,
                new Rectangle((int)(20 * Main.SCALE_FACTOR_WIDTH),
                    m_GraphicsDevice.Viewport.Height / 2 - (int)(m_StatusInfoRect.Height / 2 * Main.SCALE_FACTOR_HEIGHT) + (int)(150 * Main.SCALE_FACTOR_HEIGHT),
                    (int)(m_StatusInfoRect.Width*Main.SCALE_FACTOR_WIDTH),
                    (int)(m_StatusInfoRect.Height*Main.SCALE_FACTOR_HEIGHT))
                , m_StatusInfoRect, Color.White);

            // The "10" label is a string literal, so it does not change with DAMAGE_UNIT_COST.
            batch.DrawString(
                    m_Font,
                    "10",
                    new Vector2(xPos,
                    (m_GraphicsDevice.Viewport.Height / 2) + (int)(80 * Main.SCALE_FACTOR_HEIGHT)),
                    m_ColorBashBlue,
                    0,
                    new Vector2(0, 0),
                    1 *
                    Main.SCALE_FACTOR_WIDTH,
                    SpriteEffects.None,
                    0.0f);

            batch.DrawString(
                   m_Font,
                   m_ScrapCurrent.ToString(),
                   new Vector2(xPos,
                   (m_GraphicsDevice.Viewport.Height / 2) + (int)(120 * Main.SCALE_FACTOR_HEIGHT)),
                   m_ColorBashBlue,
                   0,
                   new Vector2(0, 0),
                   1 *
                   Main.SCALE_FACTOR_WIDTH,
                   SpriteEffects.None,
                   0.0f);

            // The cost figure is the only one drawn at 1.5 times the text scale.
            batch.DrawString(
                m_Font,
                m_ScrapCost.ToString(),
                new Vector2(xPos,
                (m_GraphicsDevice.Viewport.Height / 2) + (int)(158 * Main.SCALE_FACTOR_HEIGHT)),
                updateColour,
                0,
                new Vector2(0, 0),
                1 * 1.5f *
                Main.SCALE_FACTOR_WIDTH,
                SpriteEffects.None,
                0.0f);

            batch.DrawString(
                m_Font,
                m_ScrapRemaining.ToString(),
                new Vector2(xPos,
                (m_GraphicsDevice.Viewport.Height / 2) + (int)(200 * Main.SCALE_FACTOR_HEIGHT)),
                statusColor,
                0,
                new Vector2(0, 0),
                1 *
                Main.SCALE_FACTOR_WIDTH,
                SpriteEffects.None,
                0.0f);
        }

        private void DrawBash(SpriteBatch batch)
        {
            batch.Draw(
                     m_Bash.Texture,
                     m_Bash.DestRect,
                     m_Bash.SourceRect,
                     Color.White);
        }

        /// <summary>
        /// Draws the refill target group shown while the ammo box is selected: a caption, the
        /// current weapon icon, its frame, the pulsing arrows, and the weapon type name under them.
        /// </summary>
        private void DrawWeaponIcon(SpriteBatch batch)
        {
            batch.DrawString(
                    m_Font,
                    "WEAPON TO REFILL",
                    new Vector2( m_GraphicsDevice.Viewport.Width/2 - (420 * Main.SCALE_FACTOR_WIDTH),
                    (m_GraphicsDevice.Viewport.Height / 2) - (int)(260 * Main.SCALE_FACTOR_HEIGHT)),
                    m_ColorBashBlue,
                    0,
                    new Vector2(0, 0),
                    1 *
                    Main.SCALE_FACTOR_WIDTH,
                    SpriteEffects.None,
                    0.0f);

            // The icon rectangle is sized from whichever weapon icon SetWeaponIcon last chose, so
            // the icons can differ in size.
            batch.Draw(m_SpriteSheet.Texture,
                new Rectangle((int)(m_GraphicsDevice.Viewport.Width / 2 - 400 * Main.SCALE_FACTOR_WIDTH),
                    (int)(m_GraphicsDevice.Viewport.Height / 2 - 210 * Main.SCALE_FACTOR_HEIGHT),
                    (int)(m_CurrentWeaponIcon.Width * Main.SCALE_FACTOR_WIDTH * 1),
                    (int)(m_CurrentWeaponIcon.Height * Main.SCALE_FACTOR_HEIGHT * 1))
                , m_CurrentWeaponIcon, new Color(255,255,255,255));
            batch.Draw(m_SpriteSheet.Texture,
                new Rectangle((int)(m_GraphicsDevice.Viewport.Width / 2 - 450 * Main.SCALE_FACTOR_WIDTH),
                    (int)(m_GraphicsDevice.Viewport.Height / 2 - 272 * Main.SCALE_FACTOR_HEIGHT),
                    (int)(m_WeaponIconRect.Width * Main.SCALE_FACTOR_WIDTH * 1),
                    (int)(m_WeaponIconRect.Height * Main.SCALE_FACTOR_HEIGHT * 1))
                , m_WeaponIconRect, Color.White);

            // The arrows are drawn in a fixed blue whose alpha follows m_WeaponArrowsAlpha,
            // clamped because Update can push it to 270 or down to 5.
            batch.Draw(m_SpriteSheet.Texture,
                new Rectangle((int)(m_GraphicsDevice.Viewport.Width / 2 - 355 * Main.SCALE_FACTOR_WIDTH),
                    (int)(m_GraphicsDevice.Viewport.Height / 2 - 230 * Main.SCALE_FACTOR_HEIGHT),
                    (int)(m_WeaponArrowsRect.Width * Main.SCALE_FACTOR_WIDTH * 1),
                    (int)(m_WeaponArrowsRect.Height * Main.SCALE_FACTOR_HEIGHT * 1))
                , m_WeaponArrowsRect, new Color((byte)0, (byte)191, (byte)255, (byte)MathHelper.Clamp(m_WeaponArrowsAlpha, 0, 255)));


            // The name's length shifts its x to roughly centre it: each character short of 11
            // moves it 5 scaled pixels right, so "FROSTER" (7 letters) starts (11 - 7) * 5 = 20
            // pixels further right.
            var length = Main.GetWeapon().WeaponType.ToString().Length;

            batch.DrawString(
                    m_Font,
                    Main.GetWeapon().WeaponType.ToString(),
                    new Vector2(m_GraphicsDevice.Viewport.Width / 2 - (400 * Main.SCALE_FACTOR_WIDTH) + (int)((11 - length) * Main.SCALE_FACTOR_WIDTH * 5.0f),
                    (m_GraphicsDevice.Viewport.Height / 2) - (int)(65 * Main.SCALE_FACTOR_HEIGHT)),
                    Color.White,
                    0,
                    new Vector2(0, 0),
                    1 *
                    Main.SCALE_FACTOR_WIDTH,
                    SpriteEffects.None,
                    0.0f);
        }

        /// <summary>
        /// Maps the weapon's type to its icon rectangle. Any other type leaves the previous icon in
        /// place, which on first load is the froster default set in SetupWeaponIcon.
        /// </summary>
        private void SetWeaponIcon()
        {
            switch (Main.GetWeapon().WeaponType)
            {
                case WeaponType.BIOBUBBLER:
                    m_CurrentWeaponIcon = m_WeaponBiobubblerIcoRect;
                    break;
                case WeaponType.PULSATOR:
                    m_CurrentWeaponIcon = m_WeaponPulsatorIcoRect;
                    break;
                case WeaponType.INFLAMINATOR:
                    m_CurrentWeaponIcon = m_WeaponInflaminatorIcoRect;
                    break;
                case WeaponType.FROSTER:
                    m_CurrentWeaponIcon = m_WeaponFrosterIcoRect;
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Only the sign of the argument matters: negative calls PreviousWeapon, positive calls
        /// NextWeapon, and zero changes nothing but still refreshes the icon. Callers pass a wheel
        /// difference of any size or a fixed plus or minus 1.
        /// </summary>
        public void ChangeWeapon(int diffMouseScroll)
        {
            if (diffMouseScroll < 0)
            {
                Main.GetWeapon().PreviousWeapon();
            }
            else if (diffMouseScroll > 0)
            {
                Main.GetWeapon().NextWeapon();
            }

            SetWeaponIcon();
        }

        #endregion

        /// <summary>
        /// Maps a box's value to a colour band: 10 or less is red, 11 to 50 orange, 51 to 90 green,
        /// and anything above 90 Bash blue. For example, 45 gives orange and 91 gives blue. The
        /// same bands apply to ammo counts.
        /// </summary>
        private Color GetButtonBoxColour(ButtonBox buttonBox)
        {
            if (buttonBox.Value <= DAMAGE_UNIT_COST)
            {
                return new Color(255, 0, 0);
            }
            if (buttonBox.Value > DAMAGE_UNIT_COST && buttonBox.Value <= 50)
            {
                return new Color(255, 174, 0);
            }
            if (buttonBox.Value > 50 && buttonBox.Value <= 90)
            {
                return new Color(95, 211, 25);
            }

            return m_ColorBashBlue;
        }

        /// <summary>
        /// The screen always reports itself done.
        /// </summary>
        public override bool IsDone()
        {
            return true;
        }

        /// <summary>
        /// Sets the box to its maximum, which is Weapon.MaxCurrentAmmo for ammo and 100 for armour
        /// parts. It charges m_ScrapCost, the figure ShowScrapStatus last computed for the selected
        /// box, and refuses with an error sound when that cost exceeds the scrap held.
        /// </summary>
        private void DoFullRepair(ButtonBox buttonBox)
        {
            // m_ScrapCost is zero when the box is already full, so the deduction changes nothing
            // in that case.
            if (!m_ScrapCostTooHigh)
            {
                m_ScrapCurrent -= m_ScrapCost;

                int constant = buttonBox.ButtonBoxType == ButtonBoxType.AMMO ? Weapon.MaxCurrentAmmo : 100;

                // The full sound only plays when the value actually changes, so pressing full
                // repair on a full box is silent.
                if (buttonBox.Value != constant)
                {
                    Sound.MenuVendomaticFull();
                }

                buttonBox.Value = constant;
            }
            else
            {
                Sound.MenuVendomaticError();
            }

            // Runs on both branches; after a refusal it writes the unchanged value back to
            // HeroData.
            UpdateHeroData(buttonBox);
        }

        /// <summary>
        /// Buys one unit for DAMAGE_UNIT_COST (10) scrap and adds 1 to the box value. It is called
        /// once per fresh press and repeatedly while Space or X is held. With 25 scrap, two presses
        /// leave 5 and a third does nothing, because 5 - 10 &lt; 0.
        /// </summary>
        private void DoPartialRepair(ButtonBox buttonBox)
        {
            // maxed out
            if (m_ScrapCost == 0)
                return;

            // make sure we can afford another update
            if (m_ScrapCurrent - DAMAGE_UNIT_COST >= 0)
            {
                // Sound and deduction happen only when the unit is bought; otherwise the value is
                // unchanged and only the HeroData write below runs.
                Sound.MenuVendomaticPartial();

                m_ScrapCurrent -= DAMAGE_UNIT_COST;

                // The maximum is not checked here; the m_ScrapCost == 0 return above is what stops
                // increments once the box is full.
                buttonBox.Value++;
            }

            // HeroData is written on every call, so each bought unit is stored at once rather than
            // when the screen closes.
            UpdateHeroData(buttonBox);
        }

        /// <summary>
        /// Copies a box value into the HeroData field for its type, ammo or one of the four part
        /// healths. Any other type is ignored.
        /// </summary>
        private static void UpdateHeroData(ButtonBox buttonBox)
        {
            switch (buttonBox.ButtonBoxType)
            {
                case ButtonBoxType.AMMO:
                    HeroData.Ammo = buttonBox.Value;
                    break;
                case ButtonBoxType.ARMS:
                    HeroData.HealthArms = buttonBox.Value;
                    break;
                case ButtonBoxType.HELMET:
                    HeroData.HealthHelmet = buttonBox.Value;
                    break;
                case ButtonBoxType.LEGS:
                    HeroData.HealthLegs = buttonBox.Value;
                    break;
                case ButtonBoxType.TORSO:
                    HeroData.HealthTorso = buttonBox.Value;
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Computes the full repair price for the box as missing units times DAMAGE_UNIT_COST, then
        /// what would remain from current scrap. For example, a helmet at 60 costs (100 - 60) * 10
        /// = 400, and with 350 scrap the remainder is -50, so the cost is flagged too high.
        /// </summary>
        private void ShowScrapStatus(ButtonBox buttonBox)
        {
            if (buttonBox.ButtonBoxType == ButtonBoxType.AMMO)
            {
                // For ammo the missing units are measured against the current weapon's maximum;
                // because the ammo box is refreshed each frame, the price follows weapon changes.
                m_ScrapCost = (Weapon.MaxCurrentAmmo - buttonBox.Value) * DAMAGE_UNIT_COST;
            }
            else
            {
                m_ScrapCost = (100 - buttonBox.Value) * DAMAGE_UNIT_COST;
            }

            m_ScrapRemaining = m_ScrapCurrent - m_ScrapCost;

            // A remainder of exactly 0 counts as affordable, so the player can spend their last
            // scrap on a full repair.
            if (m_ScrapRemaining < 0)
            {
                m_ScrapCostTooHigh = true;
            }
            else
            {
                m_ScrapCostTooHigh = false;
            }
        }

        /// <summary>
        /// Called when leaving the screen: it fades out the menu sound, puts back the weapon type
        /// that was active on entry, and stores the working scrap total in HeroData before the base
        /// reset.
        /// </summary>
        public override void Reset()
        {
            //reset the sound, yo
            Sound.MenuFadeOut();
            Weapon weapon = Main.GetWeapon();
            weapon.WeaponType = m_PrevWeaponType;

            // Part health and ammo were already written to HeroData by each repair; scrap is the
            // one value stored here.
            HeroData.ScrapAmount = m_ScrapCurrent;

            base.Reset();
        }
    }
}
