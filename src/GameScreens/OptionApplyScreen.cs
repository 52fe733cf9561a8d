/*
 * Shows a confirmation screen after options are applied, with a single OK button that leads back
 * to the screen given when loading. Loading marks that a reboot is needed, plays the confirm sound
 * and builds the button from the sprite sheet. Update keeps the only button highlighted and takes
 * the next screen from it, and IsDone reports true on every call.
 */
using System.Collections.Generic;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;

using Bash.GameObjects;
using Bash.Managers;
using Bash.Utils;
using SpriteSheetRuntime;

namespace Bash.GameScreens
{
    public class OptionApplyScreen : GameScreen
    {
        //Consts
        private const int OFFSET_X = 10;
        private const int OFFSET_Y = 50;

        //Fields
        private Texture2D m_OptionApplyMenuTexture;

        /// <summary>
        /// Source areas in the sprite sheet for the OK button's normal and hovered looks.
        /// </summary>
        private Rectangle m_OkButtonNormalRect, m_OkButtonHoverRect;

        List<ScreenButton> m_MenuButtons;

        /// <summary>
        /// Index into m_MenuButtons; it stays at its default 0, which is the only button.
        /// </summary>
        int m_CurrentActiveItem;

        // Methods
        public override void LoadContent(ContentManager content, GraphicsDevice graphicsDevice, Effect shader, GAMESCREENTYPE quitScreenType)
        {
            // Kept for SetupButtons and Draw, which both read its viewport size.
            m_GraphicsDevice = graphicsDevice;

            //Load images, textures, meshes, etc.
            m_OptionApplyMenuTexture = content.Load<Texture2D>("Screens/menu-options-apply");

            m_ScreenType = GAMESCREENTYPE.OPTIONSAPPLY;
            m_QuitScreenType = quitScreenType;
            // Next and quit screens both point to the screen passed in, so leaving this screen
            // goes back there.
            m_NextScreenType = quitScreenType;

            // Load sprite sheet
            m_SpriteSheet = content.Load<SpriteSheet>("Screens/SpriteSheet");

            // The flag is set as soon as this screen loads, before any button is pressed.
            Settings.HasToReboot = true;

            Sound.MenuOptionConfirm();

            // Setup the buttons
            SetupButtons();
        }

        /// <summary>
        /// Needs m_SpriteSheet and m_GraphicsDevice, so it must run after LoadContent has set both.
        /// </summary>
        protected void SetupButtons()
        {
            // Reset the list
            m_MenuButtons = new List<ScreenButton>();

            m_OkButtonNormalRect = m_SpriteSheet.SourceRectangle("menu-options-ok-normal");
            m_OkButtonHoverRect = m_SpriteSheet.SourceRectangle("menu-options-ok-hover");

            // X centres the scaled button: with viewport width 1280, sprite width 200 and scale
            // 1.0 it gives 640 - 100 = 540. Y sits 50 scaled pixels above the vertical centre.
            ScreenButton okButton = new ScreenButton(m_SpriteSheet.Texture, m_OkButtonNormalRect, m_OkButtonHoverRect, m_QuitScreenType,
                (m_GraphicsDevice.Viewport.Width / 2) - (int)((m_OkButtonNormalRect.Width / 2) * Main.SCALE_FACTOR_WIDTH), (int)(m_GraphicsDevice.Viewport.Height / 2) - (int)(50 * Main.SCALE_FACTOR_HEIGHT));
            m_MenuButtons.Add(okButton);

            // The active button is highlighted at creation, not only after the first Update.
            m_MenuButtons[m_CurrentActiveItem].SetHovered(true);
        }

        public override void Update(GameTime gameTime)
        {
            KeyboardState keyboardState = Keyboard.GetState();
            
            // Every hover is cleared and only the active button set again, so exactly one button
            // stays highlighted each frame.
            foreach (ScreenButton button in m_MenuButtons)
            {
                button.SetHovered(false);
            }

            m_MenuButtons[m_CurrentActiveItem].SetHovered(true);

            m_NextScreenType = m_MenuButtons[m_CurrentActiveItem].GetScreenType();
        }

        public override void Draw(GameTime gameTime, SpriteBatch batch)
        {
            //Draw the background
            batch.Draw(m_OptionApplyMenuTexture, new Rectangle(0, 0, m_GraphicsDevice.Viewport.Width, m_GraphicsDevice.Viewport.Height), Color.White);

            // The background is drawn first and stretched over the whole viewport, so the buttons
            // appear on top.
            foreach (ScreenButton button in m_MenuButtons)
            {
                button.Draw(batch);
            }
        }

        public override bool IsDone()
        {
            return true;
        }
    }
}
