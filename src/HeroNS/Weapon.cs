/*
 * Keeps the hero's held weapon: its model, two animation controllers, and ammo counts mirrored
 * from the per-type totals in WeaponAmmo. Setting WeaponType picks a model path and ammo pair,
 * then Load replaces the model and controllers and restarts the in-game animation. Each Update
 * pins the weapon to a bone of the hero's animator, so the hero must exist with that bone before
 * the first update. The current type and both ammo values are static, so all Weapon instances and
 * the static CurrentAmmo, MaxCurrentAmmo and WeaponSpeedPenalty share them.
 */
using System;
using System.Linq;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Xclna.Xna.Animation;
using Bash.GameObjects;
using Bash.Bullets;
using Bash.Utils;
using Bash.Managers;
using Bash.HUDNS;

namespace Bash.HeroNS
{
    public class Weapon : AnimatedGameObject
    {
        // Fields
        private AnimationController m_AnimationGameScreen;
        private AnimationController m_AnimationInGame;

        /// <summary>
        /// NextWeapon and PreviousWeapon also write this directly, without loading a model, to step
        /// over disabled weapons.
        /// </summary>
        private static WeaponType m_CurrentWeaponType;
        private WeaponAnimation m_CurrentAnimation;
        private Effect m_Shader;

        /// <summary>
        /// Ammo of the current type, copied from WeaponAmmo when the type changes and written back
        /// there by the CurrentAmmo setter.
        /// </summary>
        private static int m_CurrentAmmo;
        private static int m_MaxCurrentAmmo;

        /// <summary>
        /// When false, NextWeapon and PreviousWeapon step over that weapon.
        /// </summary>
        private bool m_InflaminatorEnabled;
        private bool m_BiobubblerEnabled;

        public Weapon(Effect shader) : base(false)
        {
            m_Shader = shader;
        }

        public override void Load(string filename, Effect shader)
        {
            base.Load(filename, shader);

            // The controllers of an earlier Load are let go before new ones are made.
            if (m_AnimationGameScreen != null)
            {
                m_AnimationGameScreen.Dispose();
                m_AnimationInGame.Dispose();
            }

            // Load animation for gamescreen and ingame
            m_AnimationGameScreen = new AnimationController(Game, Animator.Animations["gamescreen"]);
            m_AnimationInGame = new AnimationController(Game, Animator.Animations["in_game"]);

            // Start the ingame animation
            CurrentAnimation = WeaponAnimation.IN_GAME;
        }

        public override void Update(GameTime gameTime)
        {
            // Base values
            ModelAnimator animator = Main.GetHero().Animator;
            Hero hero = Main.GetHero();
            Position = hero.Position;
            Rotation = hero.Rotation;
            // With XNA row vectors the product below applies left to right: offset by the hand
            // bone's absolute translation, then rotate by yaw, pitch and roll, scale, and move to
            // the hero's position.
            Scale = hero.Scale;

            // Calculate the matrix based on the movement of Hero
            m_World = Matrix.CreateTranslation(animator.GetAbsoluteTransform(animator.BonePoses["b_pols_rechts"].Index).Translation) *
                Matrix.CreateFromYawPitchRoll(Rotation.Y, Rotation.X, Rotation.Z) *
                Matrix.CreateScale(Scale) *
                Matrix.CreateTranslation(Position);

            base.Update(gameTime);
        }

        public WeaponType WeaponType
        {
            get
            {
                return m_CurrentWeaponType;
            }

            set
            {
                m_CurrentWeaponType = value;
                string weaponPath = "";

                // Each case picks the model path and copies that weapon's ammo and maximum from
                // WeaponAmmo; NONE loads the ghost model and takes the pulsator's pair.
                switch (value)
                {
                    case WeaponType.FROSTER:
                        weaponPath = "Models/Weapons/froster";
                        m_CurrentAmmo = WeaponAmmo.FrosterAmmo;
                        m_MaxCurrentAmmo = WeaponAmmo.MaxFrosterAmmo;
                        break;
                    case WeaponType.INFLAMINATOR:
                        weaponPath = "Models/Weapons/flaminator";
                        m_CurrentAmmo = WeaponAmmo.InflaminatorAmmo;
                        m_MaxCurrentAmmo = WeaponAmmo.MaxInflaminatorAmmo;
                        break;
                    case WeaponType.BIOBUBBLER:
                        weaponPath = "Models/Weapons/biobubbler";
                        m_CurrentAmmo = WeaponAmmo.BioBubblerAmmo;
                        m_MaxCurrentAmmo = WeaponAmmo.MaxBioBubblerAmmo;
                        break;
                    case WeaponType.PULSATOR:
                        weaponPath = "Models/Weapons/pulsator";
                        m_CurrentAmmo = WeaponAmmo.PulsatorAmmo;
                        m_MaxCurrentAmmo = WeaponAmmo.MaxPulsatorAmmo;
                        break;
                    case WeaponType.NONE:
                        weaponPath = "Models/Weapons/ghost";
                        m_CurrentAmmo = WeaponAmmo.PulsatorAmmo;
                        m_MaxCurrentAmmo = WeaponAmmo.MaxPulsatorAmmo;
                        break;
                }

                // Because this reloads, each type change disposes the old controllers and restarts
                // the IN_GAME animation, even if GAMESCREEN was running.
                Load(weaponPath, m_Shader);
            }
        }

        public void NextWeapon()
        {
            // Disabled weapons are skipped by acting as if the hero already holds them, so the
            // switch steps past. Example: on FROSTER with both disabled, the type becomes
            // INFLAMINATOR, then BIOBUBBLER, and the switch loads PULSATOR.
            if (!m_InflaminatorEnabled && m_CurrentWeaponType == WeaponType.FROSTER)
                m_CurrentWeaponType = WeaponType.INFLAMINATOR;

            if (!m_BiobubblerEnabled && m_CurrentWeaponType == WeaponType.INFLAMINATOR)
                m_CurrentWeaponType = WeaponType.BIOBUBBLER;

            // NONE has no case, so calling this while on NONE changes nothing.
            switch (m_CurrentWeaponType)
            {
                case WeaponType.FROSTER:
                    WeaponType = WeaponType.INFLAMINATOR;
                    break;
                case WeaponType.INFLAMINATOR:
                    WeaponType = WeaponType.BIOBUBBLER;
                    break;
                case WeaponType.BIOBUBBLER:
                    WeaponType = WeaponType.PULSATOR;
                    break;
                case WeaponType.PULSATOR:
                    WeaponType = WeaponType.FROSTER;
                    break;
            }
        }

        public void PreviousWeapon()
        {
            // Mirrors NextWeapon in reverse. Example: on PULSATOR with both disabled, the type
            // becomes BIOBUBBLER, then INFLAMINATOR, and the switch loads FROSTER.
            if (!m_BiobubblerEnabled && m_CurrentWeaponType == WeaponType.PULSATOR)
                m_CurrentWeaponType = WeaponType.BIOBUBBLER;

            if (!m_InflaminatorEnabled && m_CurrentWeaponType == WeaponType.BIOBUBBLER)
                m_CurrentWeaponType = WeaponType.INFLAMINATOR;

            switch (m_CurrentWeaponType)
            {
                case WeaponType.FROSTER:
                    WeaponType = WeaponType.PULSATOR;
                    break;
                case WeaponType.INFLAMINATOR:
                    WeaponType = WeaponType.FROSTER;
                    break;
                case WeaponType.BIOBUBBLER:
                    WeaponType = WeaponType.INFLAMINATOR;
                    break;
                case WeaponType.PULSATOR:
                    WeaponType = WeaponType.BIOBUBBLER;
                    break;
            }
        }

        public WeaponAnimation CurrentAnimation
        {
            get
            {
                return m_CurrentAnimation;
            }
            set
            {
                // GAMESCREEN also resets m_World to identity, though any later Update rebuilds it
                // from the hero's bone. Other values are only stored.
                switch (value)
                {
                    case WeaponAnimation.GAMESCREEN:
                        AnimationHelper.RunController(Animator, m_AnimationGameScreen);
                        m_World = Matrix.Identity;
                        break;
                    case WeaponAnimation.IN_GAME:
                        AnimationHelper.RunController(Animator, m_AnimationInGame);
                        break;
                }

                m_CurrentAnimation = value;
            }
        }

        public static int CurrentAmmo
        {
            get
            {
                return m_CurrentAmmo;
            }

            set
            {
                // Values above the maximum are cut down to it: with a maximum of 50, setting 60
                // stores 50.
                int ammo = value > m_MaxCurrentAmmo ? m_MaxCurrentAmmo : value;

                m_CurrentAmmo = ammo;
                // The value is mirrored into the current type's WeaponAmmo total, so the type
                // setter reads it back on return; NONE has no case and writes nothing.
                switch (m_CurrentWeaponType)
                {
                    case WeaponType.BIOBUBBLER:
                        WeaponAmmo.BioBubblerAmmo = ammo;
                        break;
                    case WeaponType.INFLAMINATOR:
                        WeaponAmmo.InflaminatorAmmo = ammo;
                        break;
                    case WeaponType.FROSTER:
                        WeaponAmmo.FrosterAmmo = ammo;
                        break;
                    case WeaponType.PULSATOR:
                        WeaponAmmo.PulsatorAmmo = ammo;
                        break;
                }
            }
        }

        public static int MaxCurrentAmmo
        {
            get
            {
                return m_MaxCurrentAmmo;
            }
        }

        public Vector3 GetBulletSpawningPoint()
        {
            // Transforms the origin by the bullet bone's absolute transform and the animator's
            // world matrix, giving that bone's position in world space.
            return Vector3.Transform(Vector3.Zero, Animator.GetAbsoluteTransform(Animator.BonePoses["h_bullet"].Index) * Animator.World);
        }

        public static float WeaponSpeedPenalty
        {
            get
            {
                // Returns 0.14 while the inflaminator is current and 1.0 for every other type,
                // NONE included.
                if (m_CurrentWeaponType == WeaponType.INFLAMINATOR)
                    return 0.14f;
                else
                    return 1.0f;
            }
        }

        protected override void Dispose(bool disposing)
        {
            // The two controllers released here are the ones Load created.
            if (disposing)
            {
                m_AnimationGameScreen.Dispose();
                m_AnimationInGame.Dispose();
            }

            base.Dispose(disposing);
        }

        public static int GetMaxAmmo(WeaponType weaponType)
        {
            // Reads the WeaponAmmo count for the given type; NONE and any unlisted value give -1.
            switch (weaponType)
            {
                case WeaponType.BIOBUBBLER:
                    return WeaponAmmo.BioBubblerAmmo;
                case WeaponType.PULSATOR:
                    return WeaponAmmo.PulsatorAmmo;
                case WeaponType.INFLAMINATOR:
                    return WeaponAmmo.InflaminatorAmmo;
                case WeaponType.FROSTER:
                    return WeaponAmmo.FrosterAmmo;
                case WeaponType.NONE:
                default:
                    return -1;
            }
        }

        /// <summary>
        /// Plain flags; changing one neither reloads nor switches the current weapon.
        /// </summary>
        public bool InflaminatorEnabled
        {
            get
            {
                return m_InflaminatorEnabled;
            }

            set
            {
                m_InflaminatorEnabled = value;
            }
        }

        public bool BiobubblerEnabled
        {
            get
            {
                return m_BiobubblerEnabled;
            }

            set
            {
                m_BiobubblerEnabled = value;
            }
        }
    }
}
