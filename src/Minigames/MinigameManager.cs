/*
 * Runs at most one minigame at a time through static state. Init must come first, because Load
 * hands the stored content manager and graphics device to the new minigame, along with Finish as
 * its end callback. Update and Draw forward to the loaded game and do nothing when none is loaded.
 * Finish shows a centred win or lose message, waits until the HUD has no messages left, then banks
 * the scrap, unloads the game and runs the matching action.
 */
using Bash.HUDNS;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Graphics;
using Bash.HeroNS;

namespace Bash.Minigames
{
    public static class MinigameManager
    {
        #region Fields

        /// <summary>
        /// Set once the end message is queued, so repeated Finish calls do not queue it again; Load
        /// clears it for each new game.
        /// </summary>
        private static bool m_StartFinish = false;
        private static Minigame m_Minigame = null;
        private static SuccessAction m_SuccessAction;
        private static FailAction m_FailAction;
        private static InformaticMessage m_SuccessMessage;
        private static InformaticMessage m_FailMessage;

        private static ContentManager m_Content;
        private static GraphicsDevice m_GraphicsDevice;
        private static SpriteBatch m_SpriteBatch;

        #endregion

        #region Event methods

        /// <summary>
        /// Method to call when the minigame is done
        /// </summary>
        /// <param name="won"></param>
        private static void Finish(bool won)
        {
            // The first call queues the message, and every call returns early while the HUD still
            // has messages. Finish therefore completes only when it is called again after the HUD
            // is empty.
            if (!m_StartFinish)
            {
                HUD.AddInformaticMessage(won ? m_SuccessMessage : m_FailMessage);
                m_StartFinish = true;
            }

            if (m_StartFinish && HUD.HasInformaticMessages())
            {
                return;
            }

            // Add the scrap
            HeroData.ScrapAmount += Minigame.GetCollectedScrap();
            // The game is cleared before the actions run, so an action can Load another minigame
            // without this one being unloaded again.
            m_Minigame.Unload();
            m_Minigame = null;

            if (won)
                m_SuccessAction();
            else
                m_FailAction();
        }

        #endregion

        /// <summary>
        /// Load alle requirements to start the minigame
        /// </summary>
        /// <param name="minigame">Game to play</param>
        /// <param name="level">The level you need to beat the minigame</param>
        public static void Load(MinigameType minigame, int level, SuccessAction successAction, FailAction failAction, InformaticMessage successMessage, InformaticMessage failMessage)
        {
            m_SuccessAction = successAction;
            m_FailAction = failAction;

            m_SuccessMessage = successMessage;
            // Both messages are set to the middle position here, before either can be shown.
            m_SuccessMessage.SetPositioning(InformaticMessagePositioning.MIDDLE);
            m_FailMessage = failMessage;
            m_FailMessage.SetPositioning(InformaticMessagePositioning.MIDDLE);

            m_StartFinish = false;

            // A game that is still loaded is unloaded before it is replaced.
            if (m_Minigame != null)
            {
                m_Minigame.Unload();
            }

            // Only ELECTRIFY is handled; any other type leaves no game loaded, so IsGameLoaded is
            // false and nothing calls Finish.
            switch (minigame)
            {
                case MinigameType.ELECTRIFY:
                    m_Minigame = new ElectrifyNS.Electrify();
                    m_Minigame.Load(m_Content, m_GraphicsDevice, level, Finish);
                    break;
                default:
                    m_Minigame = null;
                    break;
            }
        }

        /// <summary>
        /// Sets everythig up to work with minigames
        /// </summary>
        /// <param name="content">The content manager to load textures</param>
        /// <param name="graphicsDevice">The graphicsdevice for rendering</param>
        public static void Init(ContentManager content, GraphicsDevice graphicsDevice)
        {
            m_GraphicsDevice = graphicsDevice;
            m_Content = content;
            // The manager keeps its own SpriteBatch, which Draw passes to the game.
            m_SpriteBatch = new SpriteBatch(m_GraphicsDevice);
        }

        public static void Update(GameTime gameTime)
        {
            if (m_Minigame == null)
            {
                return;
            }

            m_Minigame.Update(gameTime);
        }

        public static void Draw()
        {
            if (m_Minigame == null)
            {
                return;
            }

            m_Minigame.Draw(m_SpriteBatch);
        }

        public static bool IsGameLoaded()
        {
            return m_Minigame != null;
        }
    }
}
