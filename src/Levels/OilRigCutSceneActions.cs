/*
 * Static cut-scene steps for the oil rig level, covering the elevator ride, the Kraan switch, the
 * boss appearance, the move to the final battle field and the boss's end. Each step takes the
 * frame's GameTime and returns true once it is done and false while it still needs more calls.
 * Some steps always return false, so they never end on their own. Init must run first, because it
 * stores the OilRig and GraphicsDevice and builds the switch and lift AnimationControllers that
 * the steps share. Each controller's Enabled flag also marks it as already started, so a step that
 * is called repeatedly starts its animation only once.
 */
using System;
using Microsoft.Xna.Framework;
using Bash.CameraNS;
using Bash.HeroNS;
using Xclna.Xna.Animation;
using Bash.Utils;
using Microsoft.Xna.Framework.Graphics;
using Bash.Enemies;

namespace Bash.Levels
{
    public static class OilRigCutSceneActions
    {
        /// <summary>
        /// Stopping Z for MoveHeroOutElevator; EndElevatorScene snaps the hero to the whole vector.
        /// </summary>
        private static Vector3 HERO_POSITION_AFTER_ELEVATOR = new Vector3(-6.61818f, 15.581f, -275.9555f);
        /// <summary>
        /// Lift Z at which MoveElevator reports done, and the Z that EndElevatorScene places the
        /// lift at.
        /// </summary>
        private const float DISTANCE_ELEVATOR = -117.229f;

        private static AnimationController m_LiftSchakelaarActivate;
        private static AnimationController m_KraanSchakelaarActivate;
        private static AnimationController m_LiftOpenFirstDoor;
        private static AnimationController m_LiftCloseFirstDoor;
        private static AnimationController m_LiftOpenSecondDoor;
        private static AnimationController m_LiftCloseSecondDoor;

        private static GraphicsDevice m_GraphicsDevice;
        private static OilRig m_OilRig;
        /// <summary>
        /// Boss stopping point for ShowBoss; after ZoomOutCameraFromChopper it differs from the
        /// boss position only in Y.
        /// </summary>
        private static Vector3 BOSS_DEST_POSITION_AFTER_APPEARING = new Vector3(400f, 20.127f, -535.797f);
        private static Vector3 CAMERA_LOOKAT_POSTION_AFTER_BOSS_APPEARING = new Vector3(353.184f, 16.108f, -546.158f);
        /// <summary>
        /// Battle-field spots that GoToFinalBattleField and EndBigBossScene both set.
        /// </summary>
        public static Vector3 BOSS_END_POSITION = new Vector3(514.061f, 1.748f, -405.1f);
        private static Vector3 HERO_END_POSITION = new Vector3(470.17f, 1f, -448.683f);

        /// <summary>
        /// Every animation name looked up here must exist on the matching OilRig object's animator.
        /// </summary>
        public static void Init(GraphicsDevice graphicsDevice, Game game, OilRig oilRig)
        {
            m_OilRig = oilRig;
            m_GraphicsDevice = graphicsDevice;
            m_LiftSchakelaarActivate = new AnimationController(game, m_OilRig.m_LiftSchakelaar.Animator.Animations["activate"]);
            m_LiftSchakelaarActivate.IsLooping = false;
            m_LiftSchakelaarActivate.Enabled = false;

            m_KraanSchakelaarActivate = new AnimationController(game, m_OilRig.m_KraanSchakelaar.Animator.Animations["activate"]);
            m_KraanSchakelaarActivate.IsLooping = false;
            m_KraanSchakelaarActivate.Enabled = false;

            m_LiftOpenFirstDoor = new AnimationController(game, m_OilRig.m_Lift.Animator.Animations["open_first_door"]);
            m_LiftOpenFirstDoor.IsLooping = false;
            m_LiftOpenFirstDoor.Enabled = false;

            m_LiftCloseFirstDoor = new AnimationController(game, m_OilRig.m_Lift.Animator.Animations["close_first_door"]);
            m_LiftCloseFirstDoor.IsLooping = false;
            m_LiftCloseFirstDoor.Enabled = false;

            m_LiftOpenSecondDoor = new AnimationController(game, m_OilRig.m_Lift.Animator.Animations["open_second_door"]);
            m_LiftOpenSecondDoor.IsLooping = false;
            m_LiftOpenSecondDoor.Enabled = false;

            m_LiftCloseSecondDoor = new AnimationController(game, m_OilRig.m_Lift.Animator.Animations["close_second_door"]);
            m_LiftCloseSecondDoor.IsLooping = false;
            m_LiftCloseSecondDoor.Enabled = false;
        }

        /// <summary>
        /// Re-poses the camera and hero and replays the switch animation on every call, and always
        /// returns false.
        /// </summary>
        public static bool ShowElevatorSwitch(GameTime gameTime)
        {
            Camera.Position = new Vector3(-6.45f, 17.979f, -146.095f);
            Camera.Lookat = new Vector3(20.68f, 4.983f, -163.378f);
            Camera.Update(gameTime);

            Main.GetHero().Position = new Vector3(-4.1f, 15.681f, -147.216f);
            Main.GetHero().Rotation.Y = 0.0f;
            Main.GetHero().Update(gameTime);

            Main.GetHero().ShowWeapon = false;
            Main.GetHero().PlaySwitch();
            return false;
        }

        public static bool ActivateElevatorSwitch(GameTime gameTime)
        {
            // The Enabled guard keeps later calls from rewinding the animation to 0 while it is
            // enabled.
            if (!m_LiftSchakelaarActivate.Enabled)
            {
                m_LiftSchakelaarActivate.ElapsedTime = 0;
                AnimationHelper.RunController(m_OilRig.m_LiftSchakelaar.Animator, m_LiftSchakelaarActivate);
                m_LiftSchakelaarActivate.Enabled = true;
            }

            return false;
        }

        public static bool ShowElevator(GameTime gameTime)
        {
            // Uses the h_lift bone's translation alone; MoveElevator adds the lift's Position to
            // it.
            Camera.Lookat = m_OilRig.m_Lift.Model.Bones["h_lift"].Transform.Translation;
            Camera.Position = new Vector3(-15.637f, 19.591f, -139.065f);
            Camera.Update(gameTime);
            return false;
        }

        public static bool OpenFirstDoorElevator(GameTime gameTime)
        {
            if (!m_LiftOpenFirstDoor.Enabled)
            {
                m_LiftOpenFirstDoor.ElapsedTime = 0;
                AnimationHelper.RunController(m_OilRig.m_Lift.Animator, m_LiftOpenFirstDoor);
                m_LiftOpenFirstDoor.Enabled = true;
            }

            return false;
        }

        /// <summary>
        /// Two-leg walk: first toward -X until X reaches the h_lift X, then toward -Z, each at
        /// elapsed ms / 200 units (0.08 units on a 16 ms frame).
        /// </summary>
        public static bool MoveHeroIntoElevator(GameTime gameTime)
        {
            Main.GetHero().ShowWeapon = true;

            Vector3 dest = m_OilRig.m_Lift.Model.Bones["h_lift"].Transform.Translation;
            // Rotation.Y of exactly 0.0 is what ShowElevatorSwitch leaves, so the X leg turns the
            // hero to PI/2; the Z leg sets it back to 0.
            if (Main.GetHero().Rotation.Y == 0.0f)
                Main.GetHero().Rotation.Y = (float)(Math.PI / 2);

            if (Main.GetHero().Position.X <= dest.X)
            {
                Main.GetHero().Rotation.Y = 0.0f;
                Main.GetHero().Position.Z -= gameTime.ElapsedGameTime.Milliseconds / 200f;
            }
            else
            {
                Main.GetHero().Position.X -= gameTime.ElapsedGameTime.Milliseconds / 200f;
            }
            Main.GetHero().MoveForward(0);
            Main.GetHero().Update(gameTime);
            
            if (Main.GetHero().Position.X <= dest.X && Main.GetHero().Position.Z <= dest.Z)
            {
                // Snaps both axes to the target so that overshoot from the last step does not
                // remain.
                Main.GetHero().Position.X = dest.X;
                Main.GetHero().Position.Z = dest.Z;
                Main.GetHero().GoIdle(gameTime);
                return true;
            }

            return false;
        }

        public static bool CloseFirstDoorElevator(GameTime gameTime)
        {
            if (!m_LiftCloseFirstDoor.Enabled)
            {
                m_LiftCloseFirstDoor.ElapsedTime = 0;
                AnimationHelper.RunController(m_OilRig.m_Lift.Animator, m_LiftCloseFirstDoor);
                m_LiftCloseFirstDoor.Enabled = true;
            }

            return false;
        }

        public static bool MoveElevator(GameTime gameTime)
        {
            // 8 units per second toward -Z (-0.128 on a 16 ms frame); the hero moves by the same
            // amount so it stays in the lift.
            float zMovement = -8f * gameTime.ElapsedGameTime.Milliseconds / 1000f;
            m_OilRig.m_Lift.Position.Z += zMovement;
            Main.GetHero().Position.Z += zMovement;
            Main.GetHero().Update(gameTime);
            
            Camera.Lookat = m_OilRig.m_Lift.Model.Bones["h_lift"].Transform.Translation + m_OilRig.m_Lift.Position;
            // Each call pulls the camera back 3 units, opposite to the direction from the fixed
            // point to the look-at point; this distance does not depend on frame time.
            Camera.Position -= Vector3.Normalize(Camera.Lookat - new Vector3(-159.749f, 128.582f, -110.072f)) * 3;
            Camera.Update(gameTime);

            if (m_OilRig.m_Lift.Position.Z <= DISTANCE_ELEVATOR)
            {
                return true;
            }

            return false;
        }

        public static bool OpenSecondDoorElevator(GameTime gameTime)
        {
            if (!m_LiftOpenSecondDoor.Enabled)
            {
                m_LiftOpenSecondDoor.ElapsedTime = 0;
                AnimationHelper.RunController(m_OilRig.m_Lift.Animator, m_LiftOpenSecondDoor);
                m_LiftOpenSecondDoor.Enabled = true;
            }

            // Pitch -0.3, with the yaw taken from the hero's heading.
            Camera.SetRotation(-0.3f, Main.GetHero().Rotation.Y);
            Camera.Update(gameTime);
            
            return false;
        }

        public static bool MoveHeroOutElevator(GameTime gameTime)
        {
            // Same 8 units per second as the lift, continuing toward -Z until the stored stopping
            // Z is passed.
            Main.GetHero().Position.Z += -8f * gameTime.ElapsedGameTime.Milliseconds / 1000f;
            Main.GetHero().MoveForward(0);
            Main.GetHero().Update(gameTime);

            if (Main.GetHero().Position.Z <= HERO_POSITION_AFTER_ELEVATOR.Z)
            {
                Main.GetHero().Position.Z = HERO_POSITION_AFTER_ELEVATOR.Z;
                Main.GetHero().GoIdle(gameTime);
                return true;
            }

            return false;
        }

        public static bool CloseSecondDoorElevator(GameTime gameTime)
        {
            if (!m_LiftCloseSecondDoor.Enabled)
            {
                m_LiftCloseSecondDoor.ElapsedTime = 0;
                AnimationHelper.RunController(m_OilRig.m_Lift.Animator, m_LiftCloseSecondDoor);
                m_LiftCloseSecondDoor.Enabled = true;
            }

            return false;
        }

        /// <summary>
        /// Sets the whole end state of the elevator sequence in one call and returns true.
        /// </summary>
        public static bool EndElevatorScene(GameTime gameTime)
        {
            Main.GetHero().ShowWeapon = true;

            Main.GetHero().Position = HERO_POSITION_AFTER_ELEVATOR;

            m_OilRig.m_Lift.Position = new Vector3(0, 0, DISTANCE_ELEVATOR);
            m_LiftCloseSecondDoor.Enabled = true;
            AnimationHelper.RunController(m_OilRig.m_Lift.Animator, m_LiftCloseSecondDoor);
            m_OilRig.m_LiftSchakelaar.Animator.Enabled = false;

            m_OilRig.m_Lift.Animator.Enabled = false;

            return true;
        }

        /// <summary>
        /// Returns true at once, so the sequence moves on after one call.
        /// </summary>
        public static bool SetCameraKraanSwitchPosition(GameTime gameTime)
        {
            Camera.SetPosition(new Vector3(222.931f, 19.762f, -311.653f));
            Camera.SetLookat(new Vector3(216.458f, 16.718f, -317.498f));
            return true;
        }

        public static bool ShowKraanSwitch(GameTime gameTime)
        {
            Camera.Position = new Vector3(224.027f, 18.392f, -316.798f);
            Camera.Lookat = new Vector3(216.458f, 16.718f, -317.498f);
            Camera.Update(gameTime);

            Main.GetHero().Position = new Vector3(217.874f, 15.776f, -316.492f);
            Main.GetHero().Rotation.Y = (float)(Math.PI / 4);
            Main.GetHero().Update(gameTime);

            Main.GetHero().ShowWeapon = false;
            Main.GetHero().PlaySwitch();
            return false;
        }

        public static bool ActivateKraanSwitch(GameTime gameTime)
        {
            if (!m_KraanSchakelaarActivate.Enabled)
            {
                m_KraanSchakelaarActivate.ElapsedTime = 0;
                AnimationHelper.RunController(m_OilRig.m_KraanSchakelaar.Animator, m_KraanSchakelaarActivate);
                m_KraanSchakelaarActivate.Enabled = true;
                // The handler is subscribed inside the same guard, so OilRig.ActivateKraan2 runs
                // when the switch animation ends.
                m_KraanSchakelaarActivate.AnimationEnded += new EventHandler(m_KraanSchakelaarActivate_AnimationEnded);
            }

            // Runs on every call, not only when the animation starts.
            OilRig.PrepareKranenForActivation();
            return false;
        }

        static void m_KraanSchakelaarActivate_AnimationEnded(object sender, EventArgs e)
        {
            OilRig.ActivateKraan2();
        }

        /// <summary>
        /// Diagonal walk toward -X and +Z at elapsed ms / 200 per axis, facing PI - PI/4; done once
        /// X is at or below and Z is at or above the target.
        /// </summary>
        public static bool MoveHeroToKraanPlatformPartOne(GameTime gameTime)
        {
            Main.GetHero().ShowWeapon = true;

            Vector3 kraanPlatformPartTwo = new Vector3(215.984f, 15.776f, -314.603f);
            Main.GetHero().Rotation.Y = (float)(Math.PI - Math.PI / 4);
            if (Main.GetHero().Position.X >= kraanPlatformPartTwo.X && Main.GetHero().Position.Z <= kraanPlatformPartTwo.Z)
            {
                Main.GetHero().Position.X -= gameTime.ElapsedGameTime.Milliseconds / 200f;
                Main.GetHero().Position.Z += gameTime.ElapsedGameTime.Milliseconds / 200f;
                
            }
            Main.GetHero().MoveForward(0);
            Main.GetHero().Update(gameTime);

            if (Main.GetHero().Position.X <= kraanPlatformPartTwo.X && Main.GetHero().Position.Z >= kraanPlatformPartTwo.Z)
            {
                Main.GetHero().Position.X = kraanPlatformPartTwo.X;
                Main.GetHero().Position.Z = kraanPlatformPartTwo.Z;
                Main.GetHero().GoIdle(gameTime);
                return true;
            }

            return false;
        }

        /// <summary>
        /// Same scheme toward -X and -Z, facing PI/4, with the target being the vector that
        /// EndKraanSwitchScene later snaps to.
        /// </summary>
        public static bool MoveHeroToKraanPlatformPartTwo(GameTime gameTime)
        {
            Main.GetHero().ShowWeapon = true;

            Vector3 kraanPlatformPartTwo = new Vector3(209.795f, 15.776f, -320.792f);
            Main.GetHero().Rotation.Y = (float)(Math.PI / 4);
            if (Main.GetHero().Position.X >= kraanPlatformPartTwo.X && Main.GetHero().Position.Z >= kraanPlatformPartTwo.Z)
            {
                Main.GetHero().Position.X -= gameTime.ElapsedGameTime.Milliseconds / 200f;
                Main.GetHero().Position.Z -= gameTime.ElapsedGameTime.Milliseconds / 200f;
                
            }
            Main.GetHero().MoveForward(0);
            Main.GetHero().Update(gameTime);

            if (Main.GetHero().Position.X <= kraanPlatformPartTwo.X && Main.GetHero().Position.Z <= kraanPlatformPartTwo.Z)
            {
                Main.GetHero().Position.X = kraanPlatformPartTwo.X;
                Main.GetHero().Position.Z = kraanPlatformPartTwo.Z;
                Main.GetHero().GoIdle(gameTime);
                return true;
            }

            return false;
        }

        public static bool EndKraanSwitchScene(GameTime gameTime)
        {
            Main.GetHero().ShowWeapon = true;

            Main.GetHero().Position = new Vector3(209.795f, 15.776f, -320.792f);

            Camera.SetRotation(Camera.DEFAULT_X_ROTATION, Main.GetHero().Rotation.Y);

            m_OilRig.m_KraanSchakelaar.Animator.Enabled = false;

            // Called here directly as well as from the switch animation's AnimationEnded handler.
            OilRig.ActivateKraan2();
            return true;
        }

        /// <summary>
        /// Sets LINEAR camera movement at speed 0.1 and always returns false.
        /// </summary>
        public static bool CameraLookAtChopper(GameTime gameTime)
        {
            Camera.SetPosition(new Vector3(342.568f, 12.314f, -551.617f));
            Camera.SetLookat(new Vector3(361.665f, 16.965f, -544.048f));
            Camera.CameraMovement = CameraMovement.LINEAR;
            Camera.LinearSpeed = 0.1f;
            return false;
        }

        public static bool ZoomOutCameraFromChopper(GameTime gameTime)
        {
            Camera.Position = new Vector3(325.31f, 15.994f, -552.67f);
            Camera.Lookat = CAMERA_LOOKAT_POSTION_AFTER_BOSS_APPEARING;
            Camera.Update(gameTime);

            Main.GetHero().GoIdle(gameTime);

            // The boss is enabled with Attack off and placed at Y -16.379, under its destination,
            // on every call; ShowBoss raises it from there.
            m_OilRig.EnableBoss(gameTime);
            Enemy boss = Main.GetCurrentLevel().Boss;
            boss.Attack = false;
            boss.EnemyGroup.Update(gameTime, null);
            boss.Position = new Vector3(400, -16.379f, -535.797f);
            boss.Rotation.Y = (float)(Math.PI / 2);
            return false;
        }

        public static bool ShowBoss(GameTime gameTime)
        {
            Enemy boss = Main.GetCurrentLevel().Boss;
            // Moves one twelfth of the remaining distance per call; from Y -16.379 to 20.127 the
            // first call rises about 3.04, and the steps shrink geometrically.
            boss.Position = boss.Position + (BOSS_DEST_POSITION_AFTER_APPEARING - boss.Position) / (10 + 2);
            boss.EnemyGroup.Update(gameTime, null);

            if (Vector3.Distance(boss.Position, BOSS_DEST_POSITION_AFTER_APPEARING) <= 0.7f)
            {
                return true;
            }

            return false;
        }

        public static bool FadeToBlack(GameTime gameTime)
        {
            m_OilRig.FadeToBlack = true;
            m_OilRig.BlackBorderMovementSpeed = 2f;

            // The borders grow at speed 2 until they are taller than half the viewport, for
            // example more than 360 on a 720-pixel viewport; the camera is then lifted 10 units.
            if (m_OilRig.BlackBordersHeight > m_GraphicsDevice.Viewport.Height / 2f)
            {
                Vector3 cameraPos = Camera.Position;
                cameraPos.Y += 10;
                Camera.SetPosition(cameraPos);
                return true;
            }

            return false;
        }

        public static bool GoToFinalBattleField(GameTime gameTime)
        {
            // Clearing FadeToBlack with speed 1.5 makes the borders shrink again, which the check
            // at the end of this step waits for.
            m_OilRig.FadeToBlack = false;
            m_OilRig.BlackBorderMovementSpeed = 1.5f;
            Enemy boss = m_OilRig.Boss;
            Hero hero = Main.GetHero();
            
            boss.Position = BOSS_END_POSITION;
            boss.Rotation.Y = (float)(Math.PI / 4);

            hero.Position = HERO_END_POSITION;
            // Yaw from the hero-minus-boss offset: (-43.891, -43.583) in X and Z gives Atan2 ≈
            // -2.353 radians.
            hero.Rotation.Y = (float)Math.Atan2(
                hero.Position.X - boss.Position.X,
                hero.Position.Z - boss.Position.Z);
            hero.CalcDirection();
            hero.Update(gameTime);

            Camera.SetLookat(hero.Position);
            Camera.SetRotation(Camera.DEFAULT_X_ROTATION, hero.Rotation.Y);
            Camera.LinearSpeed = 0.5f;
            Camera.Update(gameTime);

            // The step waits until the borders, which are opening again at 1.5, are down to
            // MAX_HEIGHT_BLACK_BORDERS.
            if (m_OilRig.BlackBordersHeight <= Level.MAX_HEIGHT_BLACK_BORDERS)
                return true;

            return false;
        }

        /// <summary>
        /// Sets the battle state in one call: boss attacking, hero placed, camera set to EASE_OUT,
        /// and this spot stored as the last save position.
        /// </summary>
        public static bool EndBigBossScene(GameTime gameTime)
        {
            m_OilRig.EnableBoss(gameTime);

            m_OilRig.BlackBorderMovementSpeed = 1f;
            Enemy boss = m_OilRig.Boss;
            boss.Position = BOSS_END_POSITION;
            boss.Attack = true;
            
            Hero hero = Main.GetHero();
            hero.Position = HERO_END_POSITION;
            hero.Rotation.Y = (float)Math.Atan2(
                hero.Position.X - boss.Position.X,
                hero.Position.Z - boss.Position.Z);
            hero.CalcDirection();

            // Stores the save position after the hero has been placed and turned, so the saved
            // rotation matches.
            Level.LastSavePosition = hero.Position;
            Level.LastSaveRotation = hero.Rotation.Y;

            Camera.CameraMovement = CameraMovement.EASE_OUT;
            Camera.LinearSpeed = 0.1f;
            Camera.SetLookat(hero.Position);
            return true;
        }

        public static bool ShakeBoss(GameTime gameTime)
        {
            Enemy boss = m_OilRig.Boss;
            // Adds an X jitter of -10..10 / 200, at most ±0.05 units per call; the offsets add up
            // from call to call and are never reset.
            boss.Position.X += new Random().Next(-10, 10 + 1) / 200f;

            Camera.Lookat = boss.Position;
            Camera.Update(gameTime);

            return false;
        }

        public static bool ExplodeBoss(GameTime gameTime)
        {
            Enemy boss = m_OilRig.Boss;
            // Raises the boss 1 unit per call whatever the frame time, and always returns false.
            boss.Position.Y += 1f;

            Camera.Lookat = boss.Position;
            Camera.Update(gameTime);

            return false;
        }

        public static bool FadeToBlackWithExplodingBoss(GameTime gameTime)
        {
            // Finishes when FadeToBlack does, and the boss keeps rising on every call until then.
            ExplodeBoss(gameTime);
            return FadeToBlack(gameTime);
        }
    }
}
