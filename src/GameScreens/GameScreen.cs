/*
 * Abstract base for game screens: subclasses supply content loading, per-frame Update and Draw,
 * and IsDone, while the base only stores and exposes quit controls, the quit target and the
 * current and next screen types.
 */
using Microsoft.Xna.Framework.Graphics;
using Bash.Managers;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Storage;
using SpriteSheetRuntime;

namespace Bash.GameScreens
{
    public abstract class GameScreen
    {
        protected SpriteSheet m_SpriteSheet;
        /// <summary>
        /// Neither this nor m_ScreenType is assigned here, so a subclass must set them or
        /// GetNextScreen and GetScreenType return the enum's default value.
        /// </summary>
        protected GAMESCREENTYPE m_NextScreenType;
        protected GAMESCREENTYPE m_ScreenType;

        protected GraphicsDevice m_GraphicsDevice;

        /// <summary>
        /// Stays NONE until SetQuitScreen is called or a subclass assigns it.
        /// </summary>
        protected GAMESCREENTYPE m_QuitScreenType = GAMESCREENTYPE.NONE;
        /// <summary>
        /// Escape and the gamepad B button are the defaults; SetQuitKey and SetQuitButton replace
        /// them per screen.
        /// </summary>
        protected Keys m_QuitKey = Keys.Escape;
        protected Buttons m_QuitButton = Buttons.B;

        public abstract void Update(GameTime gameTime);

        public abstract void Draw(GameTime gameTime, SpriteBatch batch);

        public abstract void LoadContent(ContentManager content, GraphicsDevice graphicsDevice, 
            Effect shader, GAMESCREENTYPE quitScreenType);
        
        public abstract bool IsDone();

        public void SetQuitKey(Keys key) { m_QuitKey = key; }

        public void SetQuitButton(Buttons button) { m_QuitButton = button; }

        public Keys GetQuitKey() { return m_QuitKey; }

        public Buttons GetQuitButton() { return m_QuitButton; }

        public GAMESCREENTYPE GetNextScreen() { return m_NextScreenType; }

        public GAMESCREENTYPE GetQuitScreen() { return m_QuitScreenType; }

        public void SetQuitScreen(GAMESCREENTYPE screenType) { m_QuitScreenType = screenType; }

        public GAMESCREENTYPE GetScreenType() { return m_ScreenType; }

        /// <summary>
        /// Virtual function that is called when the game screen is redisplayed
        /// </summary>
        public virtual void Reset() {}
    }
}
