/*
 * Runs one wave of the Electrify minigame. Orbs are queued up front and released one at a time
 * into an active list, and each Update moves the active orbs, times the next release, reads button
 * presses, updates the wave status and removes finished orbs, in that order. A press rewards the
 * first matching orb inside the shared hotzone; a mismatch fades out one orb and counts an error
 * on the Electrify class. Errors reaching Electrify.m_MaxErrors fail the wave, and emptying both
 * queue and active list succeeds it.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;

using Bash.HUDNS;
using Bash.Utils;

namespace Bash.Minigames.ElectrifyNS
{
    public class Wave
    {
        private const int COLUMN_WIDTH = 100;
        /// <summary>
        /// Negative, so new orbs start just above the top of the screen.
        /// </summary>
        private const int ORB_START_Y = -10;

        private const int REWARD_NORMAL = 10;
        private const int REWARD_PERFECT = 50;

        private ContentManager m_Content;

        private KeyboardState m_PreviousKeyboardState;

        private Queue<Orb> m_Orbs;
        private List<Orb> m_ActiveOrbs;

        private WaveStatus m_WaveStatus;
        private float m_SpawnInterval;
        /// <summary>
        /// Counts elapsed time in units of 15 ms, roughly one frame each, and is compared against
        /// m_SpawnInterval.
        /// </summary>
        private float counter = 0;
        private int m_MoveSpeed;

        public Wave(ContentManager content, int moveSpeed, int spawnInterval)
        {
            m_Content = content;

            m_MoveSpeed = moveSpeed;
            m_SpawnInterval = spawnInterval;

            m_Orbs = new Queue<Orb>();
            m_ActiveOrbs = new List<Orb>();

            m_WaveStatus = WaveStatus.RUNNING;
        }

        public void Start()
        {
            // The first orb is released at once; later ones wait for the spawn interval.
            SpawnOrb();
        }

        public void AddOrb(int column)
        {
            m_Orbs.Enqueue(new Orb(column, GetXFromColumn(column), ORB_START_Y, m_Content, m_MoveSpeed));
        }

        public void AddOrbs(int amount)
        {
            Random rand = new Random();

            for (int i = 0; i < amount; i++)
            {
                // Next(1, 5) excludes its upper bound, so columns are always 1 to 4.
                AddOrb(rand.Next(1, 5));
            }
        }

        private void SpawnOrb()
        {
            if (m_Orbs.Count > 0)
            {
                m_ActiveOrbs.Add(m_Orbs.Dequeue());
            }
        }

        public void Update(GameTime gameTime)
        {
            foreach (Orb orb in m_ActiveOrbs)
            {
                orb.Update(gameTime);
            }

            CheckSpawnInterval(gameTime);
            CheckKeyboard();
            CheckGamePad();
            CheckWaveStatus();
            CheckOrbOnTheMove();
        }

        private void CheckGamePad()
        {
            GamePadState padState = GamePad.GetState(PlayerIndex.One);

            // The previous pad state lives on Electrify rather than on this wave, so edge
            // detection carries across waves.
            if (padState.IsButtonDown(Buttons.A) && Electrify.m_PreviousGamePadState.IsButtonUp(Buttons.A))
            {
                CheckOrbOnPress(OrbType.XBOX_A);
            }

            if (padState.IsButtonDown(Buttons.B) && Electrify.m_PreviousGamePadState.IsButtonUp(Buttons.B))
            {
                CheckOrbOnPress(OrbType.XBOX_B);
            }

            if (padState.IsButtonDown(Buttons.Y) && Electrify.m_PreviousGamePadState.IsButtonUp(Buttons.Y))
            {
                CheckOrbOnPress(OrbType.XBOX_Y);
            }

            if (padState.IsButtonDown(Buttons.X) && Electrify.m_PreviousGamePadState.IsButtonUp(Buttons.X))
            {
                CheckOrbOnPress(OrbType.XBOX_X);
            }

            Electrify.m_PreviousGamePadState = padState;
        }

        private void CheckKeyboard()
        {
            KeyboardState state = Keyboard.GetState();

            // The keys mirror the pad buttons. m_PreviousKeyboardState starts with every key up,
            // so a key already held when a new wave starts counts as a press.
            if (state.IsKeyDown(Keys.A) && m_PreviousKeyboardState.IsKeyUp(Keys.A))
            {
                CheckOrbOnPress(OrbType.XBOX_A);
            }

            if (state.IsKeyDown(Keys.B) && m_PreviousKeyboardState.IsKeyUp(Keys.B))
            {
                CheckOrbOnPress(OrbType.XBOX_B);
            }

            if (state.IsKeyDown(Keys.Y) && m_PreviousKeyboardState.IsKeyUp(Keys.Y))
            {
                CheckOrbOnPress(OrbType.XBOX_Y);
            }

            if (state.IsKeyDown(Keys.X) && m_PreviousKeyboardState.IsKeyUp(Keys.X))
            {
                CheckOrbOnPress(OrbType.XBOX_X);
            }

            m_PreviousKeyboardState = state;
        }

        private void CheckOrbOnPress(OrbType orbType)
        {
            // Limits a single press to one wrong-button penalty, however many orbs it passes.
            bool isFading = false;

            foreach (Orb orb in m_ActiveOrbs)
            {
                // Orbs are checked in release order. The first one of the pressed type that is
                // still inside the hotzone and has not passed it is the hit, and the loop stops
                // there.
                if (!orb.PassedHotzone && orb.GetOrbType() == orbType && Electrify.HOTZONE.Contains(orb.GetPosition()))
                {
                    // An orb that is already fading gives no reward, but it still fades in and
                    // ends the search.
                    if (!orb.IsFading)
                    {
                        if (Electrify.HOTTEST_ZONE.Contains(orb.GetPosition()))
                        {
                            // PERFECT
                            InformaticMessage message = new InformaticMessage(InformaticMessageType.ELECTRIFY_PERFECT);
                            message.SetPositioning(InformaticMessagePositioning.MIDDLE);
                            message.SetEffect(InformaticMessageEffect.POP_UP_AND_FADE_OUT);
                            HUD.AddInformaticMessage(message);
                            Electrify.AddCollectedScrap(REWARD_PERFECT);
                            Sound.MinigameElectrifyPerfect();
                        }
                        else
                        {
                            Electrify.AddCollectedScrap(REWARD_NORMAL);
                            Sound.MinigameElectrifyRight();
                        }
                    }

                    orb.FadeIn();

                    break;
                }
                else if (!orb.IsFading && !isFading) // mag maar 1 keer die op de else if vallen
                {
                    orb.FadeOut();
                    isFading = true;
                    Electrify.AddError();
                    Electrify.PressedWrongButton();
                    Sound.MinigameElectrifyWrong();
                }
            }
        }

        /// <summary>
        /// Every orb that is due is removed in the same frame, so an orb below the screen adds
        /// one error.
        /// </summary>
        private void CheckOrbOnTheMove()
        {
            List<Orb> orbsToDelete = new List<Orb>();

            foreach (Orb orb in m_ActiveOrbs)
            {
                if (orb.GetPosition().Y > Settings.SCREEN_HEIGHT)
                {
                    orbsToDelete.Add(orb);
                    Electrify.AddError();
                }

                // An orb is marked as passed once it lies fully below the hotzone's bottom edge;
                // presses ignore it after that.
                if (!Electrify.HOTZONE.Contains(orb.GetPosition()) && orb.GetPosition().Y > Electrify.HOTZONE.Y + Electrify.HOTZONE.Height)
                {
                    orb.PassedHotzone = true;
                }

                if (orb.MayOrbBeKilled())
                {
                    orbsToDelete.Add(orb);
                }
            }

            // Removal is deferred to a second loop because the first one enumerates m_ActiveOrbs.
            foreach (Orb orb in orbsToDelete)
            {
                m_ActiveOrbs.Remove(orb);
            }
        }

        private void CheckWaveStatus()
        {
            // Once FAILED is set nothing here resets it, and the success check below is skipped.
            if (Electrify.GetErrorCount() >= Electrify.m_MaxErrors)
            {
                m_WaveStatus = WaveStatus.FAILED;
            }

            if (m_Orbs.Count == 0 && m_ActiveOrbs.Count == 0 && m_WaveStatus != WaveStatus.FAILED)
            {
                m_WaveStatus = WaveStatus.SUCCEEDED;
            }
        }

        private void CheckSpawnInterval(GameTime gameTime)
        {
            counter += gameTime.ElapsedGameTime.Milliseconds / 15f;
            if (counter > m_SpawnInterval)
            {
                // Reset to zero, so any overshoot is dropped. With an interval of 20 and 15 ms
                // frames, an orb is released every 21 frames.
                counter = 0;
                SpawnOrb();
            }
        }

        public void Draw(SpriteBatch batch)
        {
            foreach (Orb orb in m_ActiveOrbs)
            {
                orb.Draw(batch);
            }
        }

        private static int GetXFromColumn(int column)
        {
            // Columns outside 1 to 4 map to x = 0; valid ones index COLUMN_X_POSITIONS from zero.
            if (column <= 0 || column > 4)
            {
                return 0;
            }

            return Electrify.COLUMN_X_POSITIONS[column-1];
        }

        public WaveStatus GetWaveStatus()
        {
            return m_WaveStatus;
        }

        public float GetWaveSpeed()
        {
            return m_MoveSpeed;
        }
    }
}
