/*
 * Declares the Update, Draw, Load and Unload members each concrete minigame must implement. Load
 * receives a level and a FinishAction, which subclasses can keep in the protected field.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;

namespace Bash.Minigames
{
    public abstract class Minigame
    {
        protected FinishAction m_FinishAction;
        /// <summary>
        /// Static, so one total is shared by all minigames and can be read without an instance.
        /// </summary>
        protected static int m_ScrapCollected;

        abstract public void Update(GameTime gameTime);
        abstract public void Draw(SpriteBatch batch);
        abstract public void Load(ContentManager content, GraphicsDevice graphicsDevice, int level, FinishAction finishAction);
        abstract public void Unload();

        public static int GetCollectedScrap()
        {
            return m_ScrapCollected;
        }
    }
}
