using Bash.HUDNS;
using Bash.Utils;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using SpriteSheetRuntime;
using System;
using System.Collections.Generic;

namespace Bash.Minigames.ElectrifyNS
{
    /// <summary>
    /// Implementazione del minigioco electrify.
    /// </summary>
    public class Electrify : Minigame
    {
        #region Fields
        private ContentManager m_Content;                       // Il ContentManager.
        private GraphicsDevice m_GraphicsDevice;                // Il GraphicsDevice.

        private Queue<Wave> m_Waves;                            // Una lista che contiene tutte le ondate.
        private Wave m_CurrentWave;                             // L'ondata attuale.
        private MinigameStatus m_MinigameStatus;                // Lo stato del minigioco.
        private SpriteSheet m_SpriteSheet;                      // Lo spritesheet.
        private Rectangle m_HotzoneRect;                        // Il rettangolo per la lavorazione dello spritesheet.
        private Rectangle m_BorderTopRect;                      // Il rettangolo per la lavorazione dello spritesheet.
        private Rectangle m_BorderBottomRect;                   // Il rettangolo per la lavorazione dello spritesheet.
        private Texture2D m_TextureBackground;                  // Texture di background.

        public static int m_MaxErrors;                          // Il massimo numero di errori.
        /// <summary>
        /// Static, so the error count is shared by all instances. Load resets it to 0 for each new
        /// run.
        /// </summary>
        private static int m_Errors = 0;                        // Gli errori attraddati.
        /// <summary>
        /// A byte, so it stays in range because the fade peaks at 204, below 255.
        /// </summary>
        private byte m_ErrorAlpha = 0;                          // Alpha dell'effetto errore.

        public static Rectangle HOTZONE;                        // Il rettangolo della hotzone.
        public static Rectangle HOTTEST_ZONE;                   // Il rettangolo della zona in cui bisogna premere il pulsante.
        public static int[] COLUMN_X_POSITIONS;                 // Array della composizione iniziale delle colonne su cui spawnano gli orb.

        /// <summary>
        /// Static so that PressedWrongButton, also static, can trigger the flash from outside an
        /// instance.
        /// </summary>
        private static bool m_ErrorAnimation = false;           // Indica se è in corso l'animazione dell'errore.
        private bool m_ErrorFadeIn = true;                      // Indica se è in corso l'animazione dell'errore.

        private const byte ERROR_ALPHA_SPEED = 12;              // Velocità dell'animazione dell'errore.
        private const byte ERROR_ALPHA_MAX = 200;               // Il massimo valore che può assumere l'alpha.

        private const int OFFSET_HOTZONE_Y = 465;               // Offset iniziale della hotzone.
        private const int HOTZONE_TOP = 470;                    // Altezza iniziale della hotzone.
        private const int HOTTEST_ZONE_TOP = 542;               // Altezza in cui deve passare la bacchetta.
        private const int HOTTEST_ZONE_HEIGHT = 12;             // Altezza della zona in cui deve passare la bacchetta.
        private const int HOTZONE_HEIGHT = 150;                 // Altezza della Hotzone.
        private const int COLUMN_AREA_WIDTH = 600;              // Larghezza dell'area delle colonne.
        public const int COLUMN_COUNT = 4;                      // Quantità delle colonne.

        private InformaticMessage m_Message;                    // Messaggio informatico.
        private KeyboardState m_PreviousKeyboardState;          // Stato precedente della tastiera.
        public static GamePadState m_PreviousGamePadState;      // Stato precedente del GamePad.

        private SpriteFont m_Font;                              // Font per scritte a schermo.
        private Color m_AttemptsGreen;                          // Verde delle line di testo.
        private Color m_AttemptsRed;                            // Rosso delle linee di testo.

        private float m_WaveCounter;                            // Contatore di velocità.

        #endregion

        #region Methods
        /// <summary>
        /// Questa funzione carica il contenuto necessario al minigioco.
        /// </summary>
        /// <param name="content"></param>
        /// <param name="graphicsDevice"></param>
        public override void Load(ContentManager content, GraphicsDevice graphicsDevice, int level, FinishAction finishAction)
        {
            m_FinishAction = finishAction;
            m_Content = content;
            m_GraphicsDevice = graphicsDevice;
            m_SpriteSheet = content.Load<SpriteSheet>("Minigames/Electrify/SpriteSheet");
            m_HotzoneRect = m_SpriteSheet.SourceRectangle("hotzone");
            m_BorderBottomRect = m_SpriteSheet.SourceRectangle("border-bottom");
            m_BorderTopRect = m_SpriteSheet.SourceRectangle("border-top");
            m_TextureBackground = content.Load<Texture2D>("Minigames/Electrify/background");

            // Both zones span the whole viewport width. Only their heights are scaled.
            HOTTEST_ZONE = new Rectangle(0, (int)(HOTTEST_ZONE_TOP * Main.SCALE_FACTOR_HEIGHT), graphicsDevice.Viewport.Width, (int)(HOTTEST_ZONE_HEIGHT * Main.SCALE_FACTOR_HEIGHT));
            HOTZONE = new Rectangle(0, (int)(HOTZONE_TOP * Main.SCALE_FACTOR_HEIGHT), graphicsDevice.Viewport.Width, (int)(HOTZONE_HEIGHT * Main.SCALE_FACTOR_HEIGHT));

            // Starts RUNNING, but ShowIntroMessage switches it to INFO on level 1 until the player
            // confirms.
            m_MinigameStatus = MinigameStatus.RUNNING;
            SetupColumnPositions();
            SetupWaves(level);

            m_Font = content.Load<SpriteFont>("Minigames/Electrify/Electrify");
            m_AttemptsGreen = new Color(174, 255, 0);
            m_AttemptsRed = new Color(255, 0, 72);
            // The static counters are cleared here so a previous run does not carry over.
            m_Errors = 0;
            m_ScrapCollected = 0;

            if (level == 1)
                ShowIntroMessage();
        }
        /// <summary>
        /// Questa funzione mostra il messaggio informatico iniziale.
        /// </summary>
        private void ShowIntroMessage()
        {
            m_MinigameStatus = MinigameStatus.INFO;

            m_Message = new InformaticMessage(InformaticMessageType.ELECTRIFY_INFO);
            m_Message.SetPositioning(InformaticMessagePositioning.MIDDLE);
            m_Message.SetEffect(InformaticMessageEffect.POP_UP_AND_REMAIN_FOREVER);
            HUD.AddInformaticMessage(m_Message);
        }
        /// <summary>
        /// Questa funzione setta le posizioni iniziali delle colonne.
        /// </summary>
        private void SetupColumnPositions()
        {
            // The leftmost column is where the scaled 600 px area starts when centred. At 1280
            // wide and scale 1, that is (1280 - 600) / 2 = 340, giving columns at 340, 540, 740
            // and 940.
            int columnPosXMin = (int)((m_GraphicsDevice.Viewport.Width - COLUMN_AREA_WIDTH * Main.SCALE_FACTOR_WIDTH) / 2f);
            int columnOffsetX = 200;
            COLUMN_X_POSITIONS = new int[COLUMN_COUNT];
            for (int i = 0; i < COLUMN_COUNT; i++)
            {
                COLUMN_X_POSITIONS[i] = (int)(i * columnOffsetX * Main.SCALE_FACTOR_WIDTH + columnPosXMin);
            }
        }
        /// <summary>
        /// Questa funzione istanzia le ondate.
        /// </summary>
        private void SetupWaves(int level)
        {
            m_Waves = new Queue<Wave>();
            Wave wave1, wave2, wave3;

            // Only levels 1 and 2 fill the queue. Any other level leaves it empty, and the Dequeue
            // below then throws.
            switch (level)
            {
                case 1:
                    {
                        m_MaxErrors = 5;
                        wave1 = new Wave(m_Content, 3, 100);
                        wave1.AddOrbs(10);
                        m_Waves.Enqueue(wave1);
                        wave2 = new Wave(m_Content, 5, 80);
                        wave2.AddOrbs(10);
                        m_Waves.Enqueue(wave2);
                        wave3 = new Wave(m_Content, 10, 60);
                        wave3.AddOrbs(10);
                        m_Waves.Enqueue(wave3);
                        break;
                    }
                case 2:
                    {
                        m_MaxErrors = 10;
                        wave1 = new Wave(m_Content, 5, 60);
                        wave1.AddOrbs(10);
                        m_Waves.Enqueue(wave1);
                        wave2 = new Wave(m_Content, 7, 50);
                        wave2.AddOrbs(15);
                        m_Waves.Enqueue(wave2);
                        wave3 = new Wave(m_Content, 8, 40);
                        wave3.AddOrbs(10);
                        m_Waves.Enqueue(wave3);
                        break;
                    }
            }

            // The first wave starts immediately, while the remaining waves wait in the queue.
            m_CurrentWave = m_Waves.Dequeue();
            m_CurrentWave.Start();
        }
        /// <summary>
        /// Questa funzione aggirna lo stato del minigioco.
        /// </summary>
        /// <param name="gameTime"></param>
        public override void Update(GameTime gameTime)
        {
            // While the intro message shows, only the confirm input is read and the waves do not
            // advance.
            if (m_MinigameStatus == MinigameStatus.INFO)
            {
                CheckKeyboard();
                CheckGamePad();
            }
            else
            {
                // A wave's outcome is handled on the frame after it is reached. Update is not
                // called again on a finished wave.
                if (m_CurrentWave.GetWaveStatus() == WaveStatus.FAILED)
                    EndGame();
                else if (m_CurrentWave.GetWaveStatus() == WaveStatus.SUCCEEDED)
                    LoadNextWave();
                else
                    m_CurrentWave.Update(gameTime);

                // The finish callback is called on every Update for as long as the status stays
                // WON or LOST, not just once.
                if (m_MinigameStatus == MinigameStatus.WON || m_MinigameStatus == MinigameStatus.LOST)
                {
                    m_FinishAction(m_MinigameStatus == MinigameStatus.WON);
                }
            }

            // The flash runs independently of the game status, so it also fades during INFO.
            if (m_ErrorAnimation)
            {
                if (m_ErrorFadeIn)
                {
                    // Fading in goes 0, 12, ... 204 (17 steps), then reverses.
                    m_ErrorAlpha += ERROR_ALPHA_SPEED;
                    if (m_ErrorAlpha >= ERROR_ALPHA_MAX)
                        m_ErrorFadeIn = false;
                }
                else
                {
                    m_ErrorAlpha -= ERROR_ALPHA_SPEED;
                    // Fading out steps down from 204 to 12, then snaps to 0 and rearms the fade-in
                    // for the next error.
                    if (m_ErrorAlpha <= ERROR_ALPHA_SPEED)
                    {
                        m_ErrorFadeIn = true;
                        m_ErrorAnimation = false;
                        m_ErrorAlpha = 0;
                    }
                }
            }
        }
        /// <summary>
        /// Questa funzione controlla lo stato del GamePad.
        /// </summary>
        private void CheckGamePad()
        {
            GamePadState ps = GamePad.GetState(PlayerIndex.One);

            // Edge-triggered. The previous state is stored only while in INFO, so it is stale at
            // the start of INFO.
            if (ps.IsButtonDown(Buttons.A) && m_PreviousGamePadState.IsButtonUp(Buttons.A))
            {
                m_MinigameStatus = MinigameStatus.RUNNING;
                m_Message.Remove();
            }

            m_PreviousGamePadState = ps;
        }
        /// <summary>
        /// Questa funzione controlla lo stato della tastiera.
        /// </summary>
        private void CheckKeyboard()
        {
            KeyboardState ks = Keyboard.GetState();
            if (ks.IsKeyDown(Keys.Space) && m_PreviousKeyboardState.IsKeyUp(Keys.Space))
            {
                m_MinigameStatus = MinigameStatus.RUNNING;
                m_Message.Remove();
            }

            m_PreviousKeyboardState = ks;
        }
        /// <summary>
        /// Questa funzione disegna il contenuto del minigioco.
        /// </summary>
        /// <param name="batch"></param>
        public override void Draw(SpriteBatch batch)
        {
            batch.Begin();
            {
                batch.Draw(m_TextureBackground, new Rectangle(0, 0, m_GraphicsDevice.Viewport.Width, m_GraphicsDevice.Viewport.Height), Color.White);

                batch.Draw(m_SpriteSheet.Texture, new Rectangle(0, (int)(OFFSET_HOTZONE_Y * Main.SCALE_FACTOR_HEIGHT),
                    (int)(m_HotzoneRect.Width * Main.SCALE_FACTOR_WIDTH), (int)(m_HotzoneRect.Height * Main.SCALE_FACTOR_HEIGHT)), m_HotzoneRect, Color.White);

                // The same hotzone is drawn again tinted red with the error alpha. At alpha 0 it
                // is invisible.
                batch.Draw(m_SpriteSheet.Texture, new Rectangle(0, (int)(OFFSET_HOTZONE_Y * Main.SCALE_FACTOR_HEIGHT),
                    (int)(m_HotzoneRect.Width * Main.SCALE_FACTOR_WIDTH), (int)(m_HotzoneRect.Height * Main.SCALE_FACTOR_HEIGHT)), m_HotzoneRect, new Color(255, 0, 0, m_ErrorAlpha));
            }
            // The batch is closed before the wave draws, because the wave draws with the batch
            // passed to it.
            batch.End();

            m_CurrentWave.Draw(batch);

            batch.Begin();
            {
                batch.Draw(m_SpriteSheet.Texture, new Rectangle(0, 0, (int)(m_BorderTopRect.Width * Main.SCALE_FACTOR_WIDTH), (int)(m_BorderTopRect.Height * Main.SCALE_FACTOR_HEIGHT)),
                    m_BorderTopRect, Color.White);

                batch.Draw(m_SpriteSheet.Texture, new Rectangle(0, m_GraphicsDevice.Viewport.Height - (int)(m_BorderBottomRect.Height * Main.SCALE_FACTOR_HEIGHT), (int)(m_BorderBottomRect.Width * Main.SCALE_FACTOR_WIDTH), (int)(m_BorderBottomRect.Height * Main.SCALE_FACTOR_HEIGHT)),
                    m_BorderBottomRect, Color.White);

                DrawAttemptsLeft(batch);
                DrawCollectedScrap(batch);
            }
            batch.End();
        }
        /// <summary>
        /// Questa funzione disegna le scritte.
        /// </summary>
        /// <param name="batch"></param>
        private void DrawAttemptsLeft(SpriteBatch batch)
        {
            // The count shown is the number of errors still allowed. It turns red when fewer than
            // 3 remain.
            int attemptsLeft = m_MaxErrors - GetErrorCount();

            if (attemptsLeft < 3)
                batch.DrawString(m_Font, attemptsLeft.ToString(), new Vector2(300 * Main.SCALE_FACTOR_WIDTH, 700 * Main.SCALE_FACTOR_HEIGHT), m_AttemptsRed);
            else
                batch.DrawString(m_Font, attemptsLeft.ToString(), new Vector2(300 * Main.SCALE_FACTOR_WIDTH, 700 * Main.SCALE_FACTOR_HEIGHT), m_AttemptsGreen);
        }
        /// <summary>
        /// Questa funzione disegna le scritte.
        /// </summary>
        /// <param name="batch"></param>
        private void DrawCollectedScrap(SpriteBatch batch)
        {
            batch.DrawString(m_Font, m_ScrapCollected.ToString(), new Vector2(850 * Main.SCALE_FACTOR_WIDTH, 700 * Main.SCALE_FACTOR_HEIGHT), m_AttemptsGreen);
        }
        /// <summary>
        /// Questa funzione gestisce l'atto di terminare il minigioco.
        /// </summary>
        private void EndGame()
        {
            // This guard keeps the lose sound from repeating on later frames while the wave stays
            // FAILED.
            if (m_MinigameStatus != MinigameStatus.LOST)
            {
                m_MinigameStatus = MinigameStatus.LOST;
                Sound.MinigameElectrifyLost();
            }
        }
        /// <summary>
        /// Questa funzione gestisce l'atto di caricare la nuova ondata di orbs.
        /// </summary>
        private void LoadNextWave()
        {
            // This guard keeps the win sound from repeating once every wave is done.
            if (m_MinigameStatus != MinigameStatus.WON)
            {
                if (m_Waves.Count == 0)
                {
                    m_MinigameStatus = MinigameStatus.WON;
                    Sound.MinigameElectrifyWin();
                }
                else
                {
                    m_CurrentWave = m_Waves.Dequeue();
                    m_CurrentWave.Start();
                    // The sound receives the counter before this wave's speed is added, so the
                    // first new wave plays with 0.
                    Sound.MinigameElectrifyFaster(m_WaveCounter);
                    m_WaveCounter += m_CurrentWave.GetWaveSpeed() / 10f;
                }
            }
        }
        /// <summary>
        /// Questa funzione incrementa gli errori accumulati.
        /// </summary>
        public static void AddError()
        {
            Sound.MenuOptionConfirm();
            m_Errors++;
        }
        /// <summary>
        /// Questa funzione restituisce il conteggio degli errori accumulati.
        /// </summary>
        /// <returns></returns>
        public static int GetErrorCount()
        {
            return m_Errors;
        }
        /// <summary>
        /// Questa funzione scarica il contenuto del minigioco e mette a 0 le variabili.
        /// </summary>
        public override void Unload()
        {
            m_Waves.Clear();
        }
        /// <summary>
        /// Quando il giocatore riesce a beccare uno scrap lo si aggiunge a quelli collezionati durante questo minigioco.
        /// </summary>
        /// <param name="amount">La quantità di scrap da aggiungere.</param>
        public static void AddCollectedScrap(int amount)
        {
            m_ScrapCollected += amount;
        }
        /// <summary>
        /// Questa funzione indica che il giocatore ha premuto il pulsante sbagliato.
        /// </summary>
        public static void PressedWrongButton()
        {
            m_ErrorAnimation = true;
        }

        #endregion
    }
}
