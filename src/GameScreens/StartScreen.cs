using Bash.Managers;
using Bash.Utils;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using SpriteSheetRuntime;
using System.Collections.Generic;

namespace Bash.GameScreens
{
    /// <summary>
    /// Questa è la classe che implementa il MainMenu del gioco.
    /// </summary>
    public class StartScreen : GameScreen
    {
        #region Fields
        /// <summary>
        /// Full-screen background, stretched to the viewport size in Draw.
        /// </summary>
        private Texture2D m_StartMenuTexture;                   // Sfondo del MainMenu.
        private Rectangle m_NewGameButtonNormalRect;            // Rettangolo che rappresenta i pixel del pulsante normale.
        private Rectangle m_NewGameButtonHoverRect;           // Rettangolo che rappresenta i pixel del pulsante selezionato.
        private Rectangle m_QuitButtonNormalRect;               // Rettangolo che rappresenta i pixel del pulsante di uscita normale.
        private Rectangle m_QuitButtonHoverRect;              // Rettangolo che rappresenta i pixel del pulsante di uscita selezionato.
        private Rectangle m_OptionsButtonNormalRect;            // Rettangolo che rappresenta i pixel del pulsante delle opzioni normale.
        private Rectangle m_OptionsButtonHoverRect;           // Rettangolo che rappresent i pixel del pulsante delle opzioni selezionato.
        private List<ScreenButton> m_MenuButtons;               // I pulsanti del MainMenu.
        private int m_CurrentActiveItem;                        // Il pulsante attualmente selezionato.
        /// <summary>
        /// Horizontal shift applied to every button after centring, scaled by
        /// Main.SCALE_FACTOR_WIDTH, so the column sits right of the screen centre.
        /// </summary>
        private int OFFSET_X = 180;
        /// <summary>
        /// Vertical nudge applied to the first and last buttons only. The middle button is centred
        /// on the screen height without it.
        /// </summary>
        private int OFFSET_Y = 20;
        
        #endregion
        #region Methods
        /// <summary>
        /// Questa funzione carica il MainMenu.
        /// </summary>
        /// <param name="content"></param>
        /// <param name="graphicsDevice"></param>
        /// <param name="shader"></param>
        /// <param name="quitScreenType"></param>
        public override void LoadContent(ContentManager content, GraphicsDevice graphicsDevice, Effect shader, GAMESCREENTYPE quitScreenType)
        {
            m_GraphicsDevice = graphicsDevice;
            m_QuitScreenType = quitScreenType;

            // The sprite sheet must be loaded before SetupButtons, which reads every button
            // rectangle from it.
            m_SpriteSheet = content.Load<SpriteSheet>("Screens/SpriteSheet");
            m_StartMenuTexture = content.Load<Texture2D>("Screens/menu-start");
            SetupButtons();
            m_ScreenType = GAMESCREENTYPE.START;
        }
        /// <summary>
        /// Questa funzione istanzia i diversi pulsanti.
        /// </summary>
        private void SetupButtons()
        {
            // Buttons are addressed by list index. ActionIndices values below refer to these
            // positions, so the insertion order (0 new game, 1 options, 2 quit) must not change.
            m_MenuButtons = new List<ScreenButton>();
            m_NewGameButtonNormalRect = m_SpriteSheet.SourceRectangle("menu-start-newgame-normal");
            m_NewGameButtonHoverRect = m_SpriteSheet.SourceRectangle("menu-start-newgame-hover");
            m_QuitButtonNormalRect = m_SpriteSheet.SourceRectangle("menu-start-quit-normal");
            m_QuitButtonHoverRect = m_SpriteSheet.SourceRectangle("menu-start-quit-hover");
            m_OptionsButtonNormalRect = m_SpriteSheet.SourceRectangle("menu-start-options-normal");
            m_OptionsButtonHoverRect = m_SpriteSheet.SourceRectangle("menu-start-options-hover");

            // The left edge is half the screen width minus one scaled button width plus the scaled
            // offset. At 1280 wide, scale 1 and a 200 px button, that gives 640 - 200 + 180 = 620.
            ScreenButton button = new ScreenButton(m_SpriteSheet.Texture, m_NewGameButtonNormalRect, m_NewGameButtonHoverRect,
                GAMESCREENTYPE.NONE, m_GraphicsDevice.Viewport.Width / 2 - (int)(m_NewGameButtonNormalRect.Width * Main.SCALE_FACTOR_WIDTH) + (int)(OFFSET_X * Main.SCALE_FACTOR_WIDTH),
                m_GraphicsDevice.Viewport.Height / 2 - (int)(m_NewGameButtonNormalRect.Height * 2 * Main.SCALE_FACTOR_HEIGHT) + (int)(OFFSET_Y * Main.SCALE_FACTOR_HEIGHT));
            button.ActionIndices.Down = 1;
            // Up from the first button wraps to the last one, so the menu cycles.
            button.ActionIndices.Up = 2;
            m_MenuButtons.Add(button);

            button = new ScreenButton(m_SpriteSheet.Texture, m_OptionsButtonNormalRect, m_OptionsButtonHoverRect,
                GAMESCREENTYPE.OPTIONS, m_GraphicsDevice.Viewport.Width / 2 - (int)(m_OptionsButtonNormalRect.Width * Main.SCALE_FACTOR_WIDTH) + (int)(OFFSET_X * Main.SCALE_FACTOR_WIDTH),
                m_GraphicsDevice.Viewport.Height / 2 - (int)((m_OptionsButtonNormalRect.Height / 2) * Main.SCALE_FACTOR_HEIGHT));
            button.ActionIndices.Up = 0;
            button.ActionIndices.Down = 2;
            m_MenuButtons.Add(button);

            button = new ScreenButton(m_SpriteSheet.Texture, m_QuitButtonNormalRect, m_QuitButtonHoverRect,
                GAMESCREENTYPE.QUITYESNO, m_GraphicsDevice.Viewport.Width / 2 - (int)(m_QuitButtonNormalRect.Width * Main.SCALE_FACTOR_WIDTH) + (int)(OFFSET_X * Main.SCALE_FACTOR_WIDTH),
                m_GraphicsDevice.Viewport.Height / 2 + (int)((m_QuitButtonNormalRect.Height / 2) * Main.SCALE_FACTOR_HEIGHT) + (int)(OFFSET_Y * Main.SCALE_FACTOR_HEIGHT));
            // Down from the last button wraps back to the first one. An index of -1 would instead
            // block movement in that direction.
            button.ActionIndices.Down = 0;
            button.ActionIndices.Up = 1;
            m_MenuButtons.Add(button);

            // m_CurrentActiveItem keeps its default of 0 here, so the first button starts
            // highlighted.
            m_MenuButtons[m_CurrentActiveItem].SetHovered(true);
        }
        /// <summary>
        /// Questa funzione effettua alcuni controlli preliminari sull'input.
        /// </summary>
        /// <param name="gameTime"></param>
        public override void Update(GameTime gameTime)
        {
            // Input runs before the hover refresh so a selection change shows in the same frame.
            CheckKeyboard();
            CheckGamePad();
            // Every hover flag is cleared and only the active button is set again, which
            // guarantees exactly one button is highlighted.
            foreach (var button in m_MenuButtons)
                button.SetHovered(false);
            m_MenuButtons[m_CurrentActiveItem].SetHovered(true);
            // The next screen follows the highlighted button on every frame, not only on confirm.
            m_NextScreenType = m_MenuButtons[m_CurrentActiveItem].GetScreenType();
        }
        /// <summary>
        /// Questa funzione effettua dei controlli sulla tastiera.
        /// </summary>
        private void CheckKeyboard()
        {
            KeyboardState ks = Keyboard.GetState();

            // The move fires only on the frame the key goes from up to down, so holding the key
            // moves one step.
            if (ks.IsKeyDown(Keys.Down) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Down) && m_MenuButtons[m_CurrentActiveItem].ActionIndices.Down != -1)
            {
                Sound.MenuClick();
                m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Down;
            }

            if (ks.IsKeyDown(Keys.Up) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Up) && m_MenuButtons[m_CurrentActiveItem].ActionIndices.Up != -1)
            {
                Sound.MenuClick();
                m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Up;
            }
        }
        /// <summary>
        /// Questa funzione effettua dei controlli sul GamePad.
        /// </summary>
        private void CheckGamePad()
        {
            GamePadState gs = GamePad.GetState(PlayerIndex.One);

            // The stick counts as a press only when it crosses the 0.5 threshold, mirroring the
            // edge detection of the D-pad.
            if (gs.IsButtonDown(Buttons.DPadDown) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadDown) ||
                gs.ThumbSticks.Left.Y < -0.5f && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.Y > -0.5f)
            {
                // The -1 check keeps the selection in place when there is no neighbour in that
                // direction.
                if (m_MenuButtons[m_CurrentActiveItem].ActionIndices.Down != -1)
                {
                    Sound.MenuClick();
                    m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Down;
                }
            }

            if (gs.IsButtonDown(Buttons.DPadUp) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadUp) ||
                gs.ThumbSticks.Left.Y > 0.5f && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.Y < 0.5f)
            {
                if (m_MenuButtons[m_CurrentActiveItem].ActionIndices.Up != -1)
                {
                    Sound.MenuClick();
                    m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Up;
                }
            }

        }
        /// <summary>
        /// Questa funzione disegna a video il MainMenu.
        /// </summary>
        /// <param name="gameTime"></param>
        /// <param name="batch"></param>
        public override void Draw(GameTime gameTime, SpriteBatch batch)
        {
            batch.Draw(m_StartMenuTexture, new Rectangle(0, 0, m_GraphicsDevice.Viewport.Width, m_GraphicsDevice.Viewport.Height), Color.White);

            foreach (var button in m_MenuButtons)
                button.Draw(batch);
        }
        /// <summary>
        /// Indica se la schermata è terminata.
        /// </summary>
        /// <returns></returns>
        public override bool IsDone()
        {
            return true;
        }
        #endregion
    }
}
