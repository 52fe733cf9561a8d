/*
 * Plays all game audio through one audio engine, wave bank and sound bank loaded by Init, which
 * must run before any other call here. Update advances the engine and moves the listener with the
 * camera. It also starts or repositions the positional one-shot cues that the enemy and boss
 * methods queue in m_3DSounds. PlayBackground switches tracks by pausing the current one and
 * resuming or starting the next, and it pauses or resumes the looping cues in m_InGameSounds. A
 * cue that has been stopped is replaced with a fresh one from the sound bank before it is needed
 * again.
 */
using System.Collections.Generic;
using Bash.CameraNS;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;

namespace Bash.Utils
{
    public static class Sound
    {
        /// <summary>
        /// Last type passed to PlayBackground; the weapon methods check it so they stay silent
        /// while the menu is active.
        /// </summary>
        private static BackgroundMusicType m_ActiveGameType;

        private static AudioEngine m_AudioEngine;
        private static WaveBank m_WaveBank;
        private static SoundBank m_SoundBank;
        private static AudioListener m_AudioListener;

        /// <summary>
        /// Cues paused by MuteInGameSounds and resumed by UnMuteInGameSounds; every method here
        /// that replaces one of these cues also swaps the new cue into this list.
        /// </summary>
        private static List<Cue> m_InGameSounds = new List<Cue>();
        /// <summary>
        /// Holds one cue per music type, looked up by indexer in PlayBackgroundMusic.
        /// </summary>
        private static Dictionary<BackgroundMusicType, Cue> m_BackgroundMusicList = new Dictionary<BackgroundMusicType, Cue>();
        /// <summary>
        /// Positional one-shot cues, each with the emitter that places it; Update plays each one
        /// once and drops it after it stops.
        /// </summary>
        private static Dictionary<Cue, AudioEmitter> m_3DSounds = new Dictionary<Cue, AudioEmitter>();
        private static Cue m_ChestNut;
        private static Cue m_MenuBackgroundMusic;
        private static Cue m_GameBackgroundMusic;
        private static Cue m_GameSeaMusic;
        private static Cue m_HelicopterSound;
        private static Cue m_GarageSound;
        private static Cue m_PulsatorSound;
        private static Cue m_InflaminatorSound;
        private static Cue m_EmptyGunSound;
        private static Cue m_EnemyBullit;
        private static Cue m_EnemyReadyToThrowBomb;
        private static Cue m_MiniGameLoop;
        private static Cue m_MiniGameFaster;
        private static Cue m_BigBossFire;
        private static Cue m_BigBossMinigun;
        private static Cue m_BigBossBombShot;
        private static Cue m_Credits;

        public static void Init()
        {
            m_AudioEngine = new AudioEngine(@"Content/Sound/Bash.xgs");
            m_WaveBank = new WaveBank(m_AudioEngine, @"Content/Sound/Wave Bank.xwb");
            m_SoundBank = new SoundBank(m_AudioEngine, @"Content/Sound/Sound Bank.xsb");
            m_AudioListener = new AudioListener();
            m_AudioListener.Up = Vector3.Up;

            m_ChestNut = m_SoundBank.GetCue("chestnut");
            m_GameSeaMusic = m_SoundBank.GetCue("game_sea");
            m_HelicopterSound = m_SoundBank.GetCue("game_helicopter");
            m_GarageSound = m_SoundBank.GetCue("game_garage");
            m_PulsatorSound = m_SoundBank.GetCue("weapons_pulsator");
            m_InflaminatorSound = m_SoundBank.GetCue("weapons_inflaminator");
            m_EmptyGunSound = m_SoundBank.GetCue("weapons_empty");
            m_EnemyBullit = m_SoundBank.GetCue("enemy_bullit");
            m_EnemyReadyToThrowBomb = m_SoundBank.GetCue("enemy_ready_to_throw_bomb");
            m_MiniGameFaster = m_SoundBank.GetCue("minigame_faster");
            m_BigBossFire = m_SoundBank.GetCue("crude_fire");
            m_BigBossMinigun = m_SoundBank.GetCue("crude_minigun");
            m_BigBossBombShot = m_SoundBank.GetCue("crude_bombshot");

            
            // Only these seven cues are paused by the menu and minigame; queued 3D cues and
            // fire-and-forget PlayCue sounds are not.
            m_InGameSounds.Add(m_GameSeaMusic);
            m_InGameSounds.Add(m_PulsatorSound);
            m_InGameSounds.Add(m_InflaminatorSound);
            m_InGameSounds.Add(m_EmptyGunSound);
            m_InGameSounds.Add(m_BigBossFire);
            m_InGameSounds.Add(m_HelicopterSound);
            m_InGameSounds.Add(m_GarageSound);
            

            LoadBackgroundMusic();
        }

        private static void LoadBackgroundMusic()
        {
            m_MenuBackgroundMusic = m_SoundBank.GetCue("menu_background");
            m_GameBackgroundMusic = m_SoundBank.GetCue("game_background");
            m_MiniGameLoop = m_SoundBank.GetCue("minigame_background_loop");
            m_Credits = m_SoundBank.GetCue("credits");

            m_BackgroundMusicList.Add(BackgroundMusicType.MENU, m_MenuBackgroundMusic);
            m_BackgroundMusicList.Add(BackgroundMusicType.OILRIG, m_GameBackgroundMusic);
            m_BackgroundMusicList.Add(BackgroundMusicType.MINIGAME, m_MiniGameLoop);
            m_BackgroundMusicList.Add(BackgroundMusicType.CREDITS, m_Credits);
        }

        public static void Update()
        {
            m_AudioEngine.Update();

            m_AudioListener.Position = Camera.Position;
            // The listener faces from the camera toward its look-at point, so 3D cues are placed
            // relative to the view.
            m_AudioListener.Forward = (Camera.Lookat - Camera.Position);

            // Each queued cue falls into one of three cases: a stopped cue is removed, a playing
            // cue has its emitter reapplied, and a cue not yet started is positioned and played.
            foreach(KeyValuePair<Cue, AudioEmitter> keyValue in m_3DSounds)
            {
                if (keyValue.Key.IsStopped)
                {
                    m_3DSounds.Remove(keyValue.Key);
                    // Removing an entry invalidates the enumerator, so the loop must end here. At
                    // most one finished cue is removed per Update, and the other cues wait for
                    // later frames.
                    break;
                }
                if (keyValue.Key.IsPlaying)
                {
                    keyValue.Key.Apply3D(m_AudioListener, keyValue.Value);
                    continue;
                }
                // The emitter is applied before Play so the cue starts at the right place.
                keyValue.Key.Apply3D(m_AudioListener, keyValue.Value);
                keyValue.Key.Play();
            }
        }

        public static void PlayBackground(BackgroundMusicType backgroundMusic)
        {
            // CREDITS matches no case, so the in-game sounds keep whatever paused or playing state
            // they had.
            m_ActiveGameType = backgroundMusic;
            switch (m_ActiveGameType)
            {
                case BackgroundMusicType.OILRIG:
                    UnMuteInGameSounds();
                    break;
                case BackgroundMusicType.MENU:
                    MuteInGameSounds();
                    break;
                case BackgroundMusicType.MINIGAME:
                    MuteInGameSounds();
                    break;
            }
            PlayBackgroundMusic(backgroundMusic);
        }

        private static void PlayBackgroundMusic(BackgroundMusicType backgroundMusic)
        {
            // Asking for the track that is already audible does nothing, so repeated calls are
            // harmless.
            if (m_BackgroundMusicList[backgroundMusic].IsPlaying && !m_BackgroundMusicList[backgroundMusic].IsPaused)
            {
                return;
            }
            foreach (KeyValuePair<BackgroundMusicType, Cue> keyValue in m_BackgroundMusicList)
            {
                // Pauses the first audible track; the break relies on at most one being audible,
                // which holds while tracks change only through this method.
                if (keyValue.Value.IsPlaying && !keyValue.Value.IsPaused)
                {
                    keyValue.Value.Pause();
                    break;
                }
            }

            // A track paused earlier resumes where it left off. Going MENU, then OILRIG, then MENU
            // pauses the menu track, starts the oil-rig track, then pauses that and resumes the
            // menu music.
            if (m_BackgroundMusicList[backgroundMusic].IsPaused)
            {
                m_BackgroundMusicList[backgroundMusic].Resume();
                return;
            }
            m_BackgroundMusicList[backgroundMusic].Play();
        }

        public static void ResetBackgroundMusic()
        {
            // Stopped cues cannot restart, so every track is stopped and the dictionary is
            // refilled with fresh cues; the next PlayBackground starts its track from the
            // beginning.
            foreach (KeyValuePair<BackgroundMusicType, Cue> keyValue in m_BackgroundMusicList)
            {
                keyValue.Value.Stop(AudioStopOptions.AsAuthored);
            }
            m_BackgroundMusicList.Clear();
            LoadBackgroundMusic();
        }

        public static void ChestnutSound()
        {
            // The IsPlaying check keeps repeated calls from stacking.
            if (!m_ChestNut.IsPlaying)
            {
                m_ChestNut.Play();
            }
        }

        public static void StopChestnutSound()
        {
            if (m_ChestNut.IsPlaying)
            {
                m_ChestNut.Stop(AudioStopOptions.AsAuthored);
            }
        }

        #region Fixed SFX
        /// <summary>
        /// PlayCue, used here and in the other one-line methods below, starts a new independent
        /// instance on every call, so rapid calls overlap and no stored cue needs replacing.
        /// </summary>
        public static void Start()
        {
            m_SoundBank.PlayCue("start_screen");
        }

        public static void MenuClick()
        {
            m_SoundBank.PlayCue("menu_click");
        }

        public static void MenuFadeOut()
        {
            m_SoundBank.PlayCue("menu_exit");
        }

        public static void MenuOptionEnter()
        {
            m_SoundBank.PlayCue("menu_option_entering");
        }

        public static void MenuOptionConfirm()
        {
            m_SoundBank.PlayCue("menu_option_confirm");
        }

        public static void MenuVendomaticChangeWeapon()
        {
            m_SoundBank.PlayCue("vendomatic_change_weapon");
        }

        public static void MenuVendomaticEnter()
        {
            m_SoundBank.PlayCue("menu_vendomatic");
        }

        public static void MenuVendomaticPartial()
        {
            m_SoundBank.PlayCue("menu_vendomatic_partial");
        }

        public static void MenuVendomaticError()
        {
            m_SoundBank.PlayCue("menu_vendomatic_error");
        }

        public static void MenuVendomaticFull()
        {
            m_SoundBank.PlayCue("menu_vendomatic_accept");
        }

        public static void Helicopter(AudioEmitter emitter)
        {
            // This is a looping positional cue: the first call starts it, and later calls only
            // move it to the emitter's current position.
            if (!m_HelicopterSound.IsPlaying)
            {
                m_HelicopterSound.Apply3D(m_AudioListener, emitter);
                m_HelicopterSound.Play();
                return;
            }
            m_HelicopterSound.Apply3D(m_AudioListener, emitter);
        }

        public static void StopHelicopter()
        {
            m_InGameSounds.Remove(m_HelicopterSound);
            m_HelicopterSound.Stop(AudioStopOptions.Immediate);
            // A stopped cue cannot be played again, so a fresh one is fetched for the next
            // Helicopter call, and swapped into m_InGameSounds so muting reaches it.
            m_HelicopterSound = m_SoundBank.GetCue("game_helicopter");
            m_InGameSounds.Add(m_HelicopterSound);
        }

        public static void Garage()
        {
            m_SoundBank.PlayCue("game_garage");
        }

        public static void MinigameElectrifyRight()
        {
            m_SoundBank.PlayCue("minigame_right");
        }

        public static void MinigameElectrifyWrong()
        {
            m_SoundBank.PlayCue("minigame_wrong");
        }

        public static void MinigameElectrifyPerfect()
        {
            m_SoundBank.PlayCue("minigame_perfect");
        }

        public static void MinigameElectrifyFaster(float speed)
        {
            // A finished cue is replaced so it can play again.
            if (m_MiniGameFaster.IsStopped)
            {
                m_MiniGameFaster = m_SoundBank.GetCue("minigame_faster");
            }
            if (!m_MiniGameFaster.IsPlaying)
            {
                // RPM is set only when the cue starts, so a speed passed while it is still playing
                // is ignored until it ends and a later call restarts it.
                m_MiniGameFaster.SetVariable("RPM", speed);
                m_MiniGameFaster.Play();    
            }            
        }

        public static void MinigameElectrifyWin()
        {
            m_SoundBank.PlayCue("minigame_win");
        }

        public static void MinigameElectrifyLost()
        {
            m_SoundBank.PlayCue("minigame_lost");
        }

        public static void Biobubbler()
        {
            m_SoundBank.PlayCue("weapons_biobubbler");
        }

        public static void EmptyGun()
        {
            // A finished cue is replaced and swapped into m_InGameSounds before it plays.
            if (m_EmptyGunSound.IsStopped)
            {
                m_InGameSounds.Remove(m_EmptyGunSound);
                m_EmptyGunSound = m_SoundBank.GetCue("weapons_empty");
                m_InGameSounds.Add(m_EmptyGunSound);
            }
            // Stays silent while the menu is active and never stacks while already playing.
            if (!m_EmptyGunSound.IsPlaying && m_ActiveGameType != BackgroundMusicType.MENU)
            {
                m_EmptyGunSound.Play();                
            }
        }

        public static void Froster()
        {
            m_SoundBank.PlayCue("weapons_froster");
        }

        public static void Inflaminator()
        {
            // Keeps playing across calls; StopContinousWeaponSounds ends it and loads a
            // replacement.
            if (!m_InflaminatorSound.IsPlaying && m_ActiveGameType != BackgroundMusicType.MENU)
            {
                m_InflaminatorSound.Play();    
            }            
        }

        public static void Pulsator()
        {
            if (!m_PulsatorSound.IsPlaying && m_ActiveGameType != BackgroundMusicType.MENU)
            {
                m_PulsatorSound.Play();
            }
        }

        public static void StopContinousWeaponSounds()
        {
            // Each weapon cue is replaced only if it was playing; an idle cue has not been used
            // and can still be played as is.
            if (m_PulsatorSound.IsPlaying)
            {
                m_InGameSounds.Remove(m_PulsatorSound);
                m_PulsatorSound.Stop(AudioStopOptions.AsAuthored);
                m_PulsatorSound = m_SoundBank.GetCue("weapons_pulsator");
                m_InGameSounds.Add(m_PulsatorSound);
            }
            if (m_InflaminatorSound.IsPlaying)
            {
                m_InGameSounds.Remove(m_InflaminatorSound);
                m_InflaminatorSound.Stop(AudioStopOptions.AsAuthored);
                m_InflaminatorSound = m_SoundBank.GetCue("weapons_inflaminator");
                m_InGameSounds.Add(m_InflaminatorSound);
            }            
        }

        public static void CollectingItems()
        {
            m_SoundBank.PlayCue("bash_collect");
        }

        public static void Hurt()
        {
        }

        public static void EnemyBullit(AudioEmitter emitter)
        {
            // Each call gets a new cue, so several shots can sound at once and the dictionary keys
            // never collide. The cue is only queued here, and Update applies the emitter and plays
            // it.
            m_EnemyBullit = m_SoundBank.GetCue("enemy_bullit");
            m_3DSounds.Add(m_EnemyBullit, emitter);
        }

        public static void EnemyBombExplosion()
        {
            m_SoundBank.PlayCue("enemy_bomb_explosion");
        }

        public static void EnemyReadyToThrowBomb(AudioEmitter emitter)
        {
            // Queued the same way as EnemyBullit; the field holds only the newest cue.
            m_EnemyReadyToThrowBomb = m_SoundBank.GetCue("enemy_ready_to_throw_bomb");
            m_3DSounds.Add(m_EnemyReadyToThrowBomb, emitter);
        }

        public static void EnemyRessurection()
        {
            m_SoundBank.PlayCue("enemy_ghost");
        }

        public static void BigBossFire(AudioEmitter emitter)
        {
            // Uses the same start-then-reposition pattern as Helicopter.
            if (!m_BigBossFire.IsPlaying)
            {
                m_BigBossFire.Apply3D(m_AudioListener, emitter);
                m_BigBossFire.Play();
                return;
            }
            m_BigBossFire.Apply3D(m_AudioListener, emitter);
        }

        public static void BigBossMinigun(AudioEmitter emitter)
        {
            // Queued once per call for Update to play.
            m_BigBossMinigun = m_SoundBank.GetCue("crude_minigun");
            m_3DSounds.Add(m_BigBossMinigun, emitter);
        }

        public static void BigBossBombShot(AudioEmitter emitter)
        {
            m_BigBossBombShot = m_SoundBank.GetCue("crude_bombshot");
            m_3DSounds.Add(m_BigBossBombShot, emitter);
        }

        public static void BigBossBombHit()
        {
            m_SoundBank.PlayCue("crude_bombhit");
        }

        public static void BigBossIsDown()
        {
            // Stopping retires the cue, so a fresh one is loaded for the next boss fight and
            // swapped into m_InGameSounds.
            m_InGameSounds.Remove(m_BigBossFire);
            m_BigBossFire.Stop(AudioStopOptions.AsAuthored);
            m_BigBossFire = m_SoundBank.GetCue("crude_fire");
            m_InGameSounds.Add(m_BigBossFire);
        }

        public static void MuteInGameSounds()
        {
            // Pause keeps each cue's position, so UnMuteInGameSounds continues it instead of
            // restarting it; cues that are not playing are left alone.
            foreach (Cue soundCue in m_InGameSounds)
            {
                if (soundCue.IsPlaying)
                {
                    soundCue.Pause();
                }
            }
        }
        public static void UnMuteInGameSounds()
        {
            foreach (Cue soundCue in m_InGameSounds)
            {
                // Only paused cues are resumed, so cues that were never started stay silent after
                // unmuting.
                if (soundCue.IsPaused)
                {
                    soundCue.Resume();
                }
            }
        }
        

        #endregion
    }
}
