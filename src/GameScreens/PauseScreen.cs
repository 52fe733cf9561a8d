/*
 * Runs a pause menu of four buttons laid out two by two around the viewport centre, moved between
 * with the arrow keys, the gamepad's left thumbstick or its d-pad. LoadContent loads the art and
 * calls SetupButtons, which builds the list and wires each button's neighbours by list index; it
 * must run before Update or Draw. Each Update first applies any new key or stick presses to
 * m_CurrentActiveItem, then marks only that button hovered and copies its screen type into
 * m_NextScreenType. IsDone reports true on every call.
 */
using System.Collections.Generic;

using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;

using Bash.Utils;
using Bash.Managers;

namespace Bash.GameScreens
{
    public class PauseScreen : GameScreen
    {
        /// <summary>
        /// Gap, before scaling, between the viewport centre and the inner edge of each button; the
        /// two columns end up 2 × OFFSET_X scaled pixels apart, and the rows 2 × OFFSET_Y.
        /// </summary>
        private int OFFSET_X = 50;
        private int OFFSET_Y = 40;

        private Texture2D m_PauseMenuTexture;

        private Rectangle m_ResumeButtonNormalRect;
        private Rectangle m_ResumeButtonHoverRect;

        private Rectangle m_QuitButtonNormalRect;
        private Rectangle m_QuitButtonHoverRect;

        /// <summary>
        /// Despite the name, these hold the options button's sprites.
        /// </summary>
        private Rectangle m_LoadButtonNormalRect;
        private Rectangle m_LoadButtonHoverRect;

        private Rectangle m_WeaponsButtonNormalRect;
        private Rectangle m_WeaponsButtonHoverRect;

        private List<ScreenButton> m_MenuButtons;
        /// <summary>
        /// Index into m_MenuButtons: 0 resume, 1 weapons, 2 options, 3 quit. It starts at 0, so
        /// Resume is hovered first.
        /// </summary>
        private int                m_CurrentActiveItem;

        // Overrides --------------------------------------------------

        public override void LoadContent(ContentManager content, GraphicsDevice graphicsDevice, Effect shader, GAMESCREENTYPE quitScreenType)
        {
            m_GraphicsDevice = graphicsDevice;

            m_SpriteSheet = content.Load<SpriteSheetRuntime.SpriteSheet>("Screens/SpriteSheet");
            m_PauseMenuTexture = content.Load<Texture2D>("Screens/menu-pause");
            
            SetupButtons();

            m_ScreenType = GAMESCREENTYPE.PAUSE;
        }

        /// <summary>
        /// Builds the four buttons in list order, and the ActionIndices values rely on that order:
        /// adding, removing or reordering a button changes what every index points to.
        /// </summary>
        protected void SetupButtons()
        {
            // Setup buttons.
            m_MenuButtons = new List<ScreenButton>();

            // (resume)  (weapons)

            // (options)  (  quit )

            // Define correct rectangles.
            m_ResumeButtonNormalRect = m_SpriteSheet.SourceRectangle("menu-pause-resume-normal");
            m_ResumeButtonHoverRect = m_SpriteSheet.SourceRectangle("menu-pause-resume-hover");

            m_QuitButtonNormalRect = m_SpriteSheet.SourceRectangle("menu-pause-quit-normal");
            m_QuitButtonHoverRect = m_SpriteSheet.SourceRectangle("menu-pause-quit-hover");

            m_LoadButtonNormalRect = m_SpriteSheet.SourceRectangle("menu-pause-options-normal");
            m_LoadButtonHoverRect = m_SpriteSheet.SourceRectangle("menu-pause-options-hover");

            m_WeaponsButtonNormalRect = m_SpriteSheet.SourceRectangle("menu-pause-weapons-normal");
            m_WeaponsButtonHoverRect = m_SpriteSheet.SourceRectangle("menu-pause-weapons-hover");

            // Resume Button
            ScreenButton button = new ScreenButton(m_SpriteSheet.Texture,
                                                   m_ResumeButtonNormalRect, m_ResumeButtonHoverRect,
                                                   GAMESCREENTYPE.NONE,
                                                   m_GraphicsDevice.Viewport.Width  / 2 - (int)(m_ResumeButtonNormalRect.Width * Main.SCALE_FACTOR_WIDTH)  - (int)(OFFSET_X * Main.SCALE_FACTOR_WIDTH),
                                                   m_GraphicsDevice.Viewport.Height / 2 - (int)(m_ResumeButtonNormalRect.Height * Main.SCALE_FACTOR_HEIGHT) - (int)(OFFSET_Y * Main.SCALE_FACTOR_HEIGHT));


            // Resume's right edge sits OFFSET_X scaled pixels left of centre and its bottom edge
            // OFFSET_Y above it. With a 1280×720 viewport, scale 1 and a 200×60 sprite, it lands
            // at (390, 260), and Weapons at x 690.
            button.ActionIndices.Right = 1;
            // From Resume, right leads to weapons (1) and down to options (2). A value of -1 in a
            // direction means the selection does not move that way.
            button.ActionIndices.Down = 2;

            m_MenuButtons.Add(button);
            
            // Weapons Button
            button = new ScreenButton(m_SpriteSheet.Texture,
                                                   m_WeaponsButtonNormalRect, m_WeaponsButtonHoverRect,
                                                   GAMESCREENTYPE.WEAPONS,
                                                   m_GraphicsDevice.Viewport.Width  / 2 + (int)(OFFSET_X * Main.SCALE_FACTOR_WIDTH),
                                                   m_GraphicsDevice.Viewport.Height / 2 - (int)(m_WeaponsButtonNormalRect.Height * Main.SCALE_FACTOR_HEIGHT) - (int)(OFFSET_Y * Main.SCALE_FACTOR_HEIGHT));

            button.ActionIndices.Left = 0;
            // Right from weapons wraps to options on the next row, just as Left from options wraps
            // back to weapons.
            button.ActionIndices.Right = 2;
            button.ActionIndices.Down = 3;

            m_MenuButtons.Add(button);
            
            // Options Button
            button = new ScreenButton(m_SpriteSheet.Texture,
                                                   m_LoadButtonNormalRect, m_LoadButtonHoverRect,
                                                   GAMESCREENTYPE.OPTIONS,
                                                   m_GraphicsDevice.Viewport.Width  / 2 - (int)(m_LoadButtonNormalRect.Width * Main.SCALE_FACTOR_WIDTH) - (int)(OFFSET_X * Main.SCALE_FACTOR_WIDTH),
                                                   m_GraphicsDevice.Viewport.Height / 2 + (int)(OFFSET_Y * Main.SCALE_FACTOR_HEIGHT));

            // Options links right to quit, up to resume and left back to weapons; it sets no Down.
            button.ActionIndices.Right = 3;
            button.ActionIndices.Left = 1;
            button.ActionIndices.Up = 0;

            m_MenuButtons.Add(button);
            
            // Quit Button
            button = new ScreenButton(m_SpriteSheet.Texture,
                                       m_QuitButtonNormalRect, m_QuitButtonHoverRect,
                                       GAMESCREENTYPE.QUITYESNO,
                                       m_GraphicsDevice.Viewport.Width  / 2 + (int)(OFFSET_X * Main.SCALE_FACTOR_WIDTH),
                                       m_GraphicsDevice.Viewport.Height / 2 + (int)(OFFSET_Y * Main.SCALE_FACTOR_HEIGHT));


            // Quit links left to options and up to weapons only.
            button.ActionIndices.Left = 2;
            button.ActionIndices.Up = 1;

            m_MenuButtons.Add(button);

            // Marks the starting item as hovered before the first Update runs.
            m_MenuButtons[m_CurrentActiveItem].SetHovered(true);
        }

        public override void Update(GameTime gameTime)
        {
            CheckKeyboard();
            CheckGamePad();

            // Update Buttons.
            foreach (ScreenButton button in m_MenuButtons)
            {
                // Clearing every button before hovering one keeps exactly one highlighted after a
                // move.
                button.SetHovered(false);
            }

            m_MenuButtons[m_CurrentActiveItem].SetHovered(true);

            // The selected button's screen type becomes the next screen: Resume carries NONE, and
            // the others carry WEAPONS, OPTIONS or QUITYESNO.
            m_NextScreenType = m_MenuButtons[m_CurrentActiveItem].GetScreenType();
        }

        private void CheckKeyboard()
        {
            KeyboardState input = Keyboard.GetState();
            
            // Compares against the previous frame's keyboard state held by GameScreenManager, so a
            // held key moves the selection only once. The four directions are tested in turn on
            // the same state, so Right and Down pressed together from Resume go to weapons and
            // then quit (0 → 1 → 3).
            if (input.IsKeyDown(Keys.Right) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Right))
            {
                if (m_MenuButtons[m_CurrentActiveItem].ActionIndices.Right != -1)
                {
                    // The click sounds only when a move happens; a direction with no neighbour
                    // stays silent.
                    Sound.MenuClick();

                    m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Right;
                }
            }

            if (input.IsKeyDown(Keys.Left) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Left))
            {
                if (m_MenuButtons[m_CurrentActiveItem].ActionIndices.Left != -1)
                {
                    Sound.MenuClick();

                    m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Left;
                }
            }

            if (input.IsKeyDown(Keys.Down) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Down))
            {
                if (m_MenuButtons[m_CurrentActiveItem].ActionIndices.Down != -1)
                {
                    Sound.MenuClick();

                    m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Down;
                }
            }

            if (input.IsKeyDown(Keys.Up) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Up))
            {
                if (m_MenuButtons[m_CurrentActiveItem].ActionIndices.Up != -1)
                {
                    Sound.MenuClick();

                    m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Up;
                }
            }
        }

        private void CheckGamePad()
        {
            // Only player one's gamepad steers the menu.
            GamePadState input = GamePad.GetState(PlayerIndex.One);

            // Reads the left thumbstick: a move fires on the frame X goes above 0.5 while last
            // frame's X was below 0.5, so the stick must come back under the threshold before it
            // can step again. The d-pad uses the same pressed-now, up-before test.
            bool rightStickRight = input.ThumbSticks.Left.X > 0.5f && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.X < 0.5f;
            bool dRight = input.IsButtonDown(Buttons.DPadRight) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadRight);

            // Stick and d-pad in the same frame still give one step, because they are combined
            // before the move.
            if (rightStickRight || dRight)
            {
                if (m_MenuButtons[m_CurrentActiveItem].ActionIndices.Right != -1)
                {
                    Sound.MenuClick();

                    m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Right;
                }
            }

            bool rightStickLeft = input.ThumbSticks.Left.X < -0.5f && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.X > -0.5f;
            bool dLeft = input.IsButtonDown(Buttons.DPadLeft) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadLeft);

            if (rightStickLeft || dLeft)
            {
                if (m_MenuButtons[m_CurrentActiveItem].ActionIndices.Left != -1)
                {
                    Sound.MenuClick();

                    m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Left;
                }
            }

            // Down is a negative Y on the stick, matching the d-pad's DPadDown.
            bool rightStickDown = input.ThumbSticks.Left.Y < -0.5f && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.Y > -0.5f;
            bool dDown = input.IsButtonDown(Buttons.DPadDown) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadDown);

            if (rightStickDown || dDown)
            {
                if (m_MenuButtons[m_CurrentActiveItem].ActionIndices.Down != -1)
                {
                    Sound.MenuClick();

                    m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Down;
                }
            }

            bool rightStickUp = input.ThumbSticks.Left.Y > 0.5f && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.Y < 0.5f;
            bool dUp = input.IsButtonDown(Buttons.DPadUp) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadUp);

            if (rightStickUp || dUp)
            {
                if (m_MenuButtons[m_CurrentActiveItem].ActionIndices.Up != -1)
                {
                    Sound.MenuClick();

                    m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Up;
                }
            }
        }

        

        public override void Draw(GameTime gameTime, SpriteBatch batch)
        {
            // The pause art is stretched over the whole viewport, beneath the buttons.
            batch.Draw(m_PauseMenuTexture, new Rectangle(0, 0, 
                                                         m_GraphicsDevice.Viewport.Width,
                                                         m_GraphicsDevice.Viewport.Height),
                                                         Color.White);

            foreach (ScreenButton button in m_MenuButtons)
            {
                button.Draw(batch);
            }
        }

        public override bool IsDone()
        {
            // Reports done unconditionally, unlike the intro screen, which waits for its video.
            return true;
        }
    }
}
