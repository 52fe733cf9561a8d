/*
 * Controls the player character: it turns movement, jump and fire calls into physics steps and
 * bullets, chooses and blends leg, arm or whole-body animation clips each frame, and reflects
 * body-part health through speed penalties, texture swaps and a dying sequence. Movement calls
 * (MoveForward, Strafe, Jump, CalcDirection) clear m_Idle and pick m_CurrentAnimation. Update then
 * runs physics, lets jumping or falling override that choice, plays the clips and falls back to
 * IDLE, so a movement call is needed before each Update to keep the hero out of idle. Health lives
 * in the static HeroData shared with other code. CheckDamage clamps it each frame and derives the
 * leg slowdown, the auto-lock setting and the start of dying.
 */
using System;
using Bash.Bullets;
using Bash.CameraNS;
using Bash.GameObjects;
using Bash.HUDNS;
using Bash.Managers;
using Bash.Pickups;
using Bash.Utils;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Xclna.Xna.Animation;

namespace Bash.HeroNS
{
    /// <summary>
    /// The player character as an animated game object. It owns its Physics instance, its Weapon
    /// and all animation controllers, and reads and writes the shared HeroData and Settings.
    /// </summary>
    public class Hero : AnimatedGameObject
    {
        /// <summary>
        /// Height below which IsDead reports true whatever the health, which covers falling out of
        /// the level.
        /// </summary>
        private const float Y_POS_WHEN_DEAD = -50f;
        /// <summary>
        /// CheckCollision splits this height into thirds to pick the hit zone. With Position.Y at
        /// 0, a bullet below about 0.757 hits the legs, below about 1.513 the arms, and above that
        /// the helmet.
        /// </summary>
        private const float HERO_HEIGHT = 2.27f;
        /// <summary>
        /// In seconds. CheckDying adds each frame's elapsed time until this is reached, and only
        /// then does m_IsDead become true.
        /// </summary>
        private const float MAX_DYING_DISPLAY_TIME = 3f;
        /// <summary>
        /// Multiplier applied to forward speed, strafe, jump strength and leg animation speed once
        /// leg health is 0. For example, jump strength 8 becomes 5.2.
        /// </summary>
        private const float PENALTY_LEGS = 0.65f;
        private const float JUMP_STRENGTH = 8.0f;

        /// <summary>
        /// One state is chosen per frame. The combined strafe-and-run states blend two leg clips at
        /// half weight in UpdateAnimations.
        /// </summary>
        private enum HeroAnimation
        {
            IDLE,
            RUNNING_FORWARD,
            RUNNING_BACKWARD,
            STRAFING_LEFT,
            STRAFING_RIGHT,
            STRAFING_LEFT_AND_RUNNING_FORWARD,
            STRAFING_RIGHT_AND_RUNNING_FORWARD,
            STRAFING_LEFT_AND_RUNNING_BACKWARD,
            STRAFING_RIGHT_AND_RUNNING_BACKWARD,
            JUMPING,
            FALLING,
            DYING
        }

        /// <summary>
        /// Built in Load from named clips. The Weapon and Idle weapon clips drive the arms, the
        /// run, strafe and idle clips drive the legs, and the inflaminator run and strafe clips
        /// drive the whole body.
        /// </summary>
        private AnimationController m_AnimationRunningForward;
        private AnimationController m_AnimationRunningBackward;
        private AnimationController m_AnimationWeaponFroster;
        private AnimationController m_AnimationWeaponBiobubbler;
        private AnimationController m_AnimationWeaponPulsator;
        private AnimationController m_AnimationIdleFroster;
        private AnimationController m_AnimationIdleBiobubbler;
        private AnimationController m_AnimationIdlePulsator;
        private AnimationController m_AnimationIdleInflaminator;
        private AnimationController m_AnimationWeaponInflaminator;
        private AnimationController m_AnimationWeaponInflaminatorBackward;
        private AnimationController m_AnimationWeaponStrafingRight;
        private AnimationController m_AnimationWeaponStrafingLeft;
        private AnimationController m_AnimationIdleLegs;
        private AnimationController m_AnimationIdleHead1;
        private AnimationController m_AnimationIdleHead2;
        private AnimationController m_AnimationStrafingLeft;
        private AnimationController m_AnimationStrafingRight;
        private AnimationController m_AnimationJumping;
        private AnimationController m_AnimationSwitch;
        private AnimationController m_AnimationDying;
        /// <summary>
        /// Slots that point at one of the controllers above. ChangeWeapon, ResetWeapon and the idle
        /// timer swap them, and UpdateAnimations reads them.
        /// </summary>
        private AnimationController m_CurrentIdleLegsAnimation;
        private AnimationController m_CurrentIdleArmsAnimation;
        private AnimationController m_CurrentWeaponAnimation;

        /// <summary>
        /// Set by movement calls, physics state and dying. The end of UpdateAnimations returns it
        /// to IDLE after any frame in which m_Idle was cleared.
        /// </summary>
        private HeroAnimation m_CurrentAnimation;
        private Weapon m_Weapon;
        /// <summary>
        /// False once a movement or jump call has happened since the last UpdateAnimations. Update
        /// passes its negation to physics as the "moving" flag.
        /// </summary>
        private bool m_Idle = true;
        /// <summary>
        /// Milliseconds spent in IDLE. After more than 40000 ms, one of the two head idle clips
        /// plays once.
        /// </summary>
        private float m_IdleTimer;
        private Random m_Random;
        /// <summary>
        /// When false, Update skips the physics step and the jump and fall animation override.
        /// </summary>
        private bool m_EnablePhysics = true;
        private Effect m_Shader;
        /// <summary>
        /// Size factor for the blob shadow quad, set by UpdateShadow. It is 1 near the ground,
        /// smaller higher up, and 0 when no ground was found.
        /// </summary>
        private float m_ShadowScale = 1f;
        /// <summary>
        /// Damage variants of the diffuse texture. CheckDamage picks one from torso health in bands
        /// of 20.
        /// </summary>
        private Texture2D m_Texture80;
        private Texture2D m_Texture60;
        private Texture2D m_Texture40;
        private Texture2D m_Texture20;
        private bool m_ShowWeapon = true;
        /// <summary>
        /// m_IsDying is set once, when torso health reaches 0. m_IsDead follows once the dying
        /// display time has run out.
        /// </summary>
        private bool m_IsDying;
        private bool m_IsDead;
        private float m_DyingDisplayTime;
        /// <summary>
        /// The previous input states let CheckMouse and CheckGamePad detect press and release edges
        /// between consecutive calls.
        /// </summary>
        private MouseState m_PreviousMouseState = Mouse.GetState();
        private GamePadState m_PreviousGamePadState = GamePad.GetState(PlayerIndex.One);

        /*
         * The view frustrum if the hero where to LOOK FROM HIS WEAPON
         */

        private Matrix m_HeroLookatFrustrumProjection = Matrix.CreatePerspectiveFieldOfView(MathHelper.PiOver4, 0.5f, 0.1f, 30);

        /*
         *  Properties
         */

        public bool ShowWeapon
        {
            get { return m_ShowWeapon; }
            set { m_ShowWeapon = value; }
        }

        /*
         *  Constructor
         */

        public Hero()
            : base(true)
        {
            // Physics acts on this hero. Calculating the direction at once gives Direction a value
            // before the first input arrives.
            m_Physics = new Physics(this);
            m_Physics.CalcDirection();
            m_Random = new Random();
            Technique = TECHNIQUE.AnimationSpecular;
        }

        /*
         *  Public methods
         */

        public override void Load(string filename, Effect shader)
        {
            // Kept because UpdateShadow writes GroundYPos into it every frame, and the shadow
            // texture is set on it below.
            m_Shader = shader;

            base.Load(filename, shader);

            SetSpecularTexture("Models/Hero/hero_specular");

            // Collects the leg, arm or whole-body clips given by UpdateAnimations and PlaySwitch
            // onto the hero's skeleton.
            m_BonePoseCollector = new BonePoseCollector(Animator, BonePoseModelType.HERO);

            m_AnimationRunningForward = new AnimationController(Game, Animator.Animations["run"]);
            m_AnimationRunningBackward = new AnimationController(Game, Animator.Animations["run_backwards"]);
            m_AnimationWeaponFroster = new AnimationController(Game, Animator.Animations["run_with_froster"]);
            m_AnimationWeaponBiobubbler = new AnimationController(Game, Animator.Animations["run_with_biobubbler"]);
            m_AnimationWeaponPulsator = new AnimationController(Game, Animator.Animations["idle_pulsator"]);
            m_AnimationIdleFroster = new AnimationController(Game, Animator.Animations["idle_froster"]);
            m_AnimationIdleBiobubbler = new AnimationController(Game, Animator.Animations["idle_biobubbler"]);
            m_AnimationIdlePulsator = new AnimationController(Game, Animator.Animations["idle_pulsator"]);
            m_AnimationIdleInflaminator = new AnimationController(Game, Animator.Animations["idle_inflaminator"]);
            m_AnimationWeaponInflaminator = new AnimationController(Game, Animator.Animations["run_with_inflaminator"]);
            m_AnimationWeaponInflaminatorBackward = new AnimationController(Game, Animator.Animations["run_backwards_with_inflaminator"]);
            m_AnimationWeaponStrafingRight = new AnimationController(Game, Animator.Animations["strafe_right_with_inflaminator"]);
            m_AnimationWeaponStrafingLeft = new AnimationController(Game, Animator.Animations["strafe_left_with_inflaminator"]);
            m_AnimationIdleLegs = new AnimationController(Game, Animator.Animations["idle"]);
            m_AnimationStrafingLeft = new AnimationController(Game, Animator.Animations["strafing_left"]);
            m_AnimationStrafingRight = new AnimationController(Game, Animator.Animations["strafing_right"]);
            m_AnimationJumping = new AnimationController(Game, Animator.Animations["jump"]);
            // Jump, both head idles, switch and dying play once instead of looping. Switch and
            // dying start disabled until PlaySwitch or CheckDamage enables and restarts them.
            m_AnimationJumping.IsLooping = false;
            m_AnimationIdleHead1 = new AnimationController(Game, Animator.Animations["idle0"]);
            m_AnimationIdleHead1.IsLooping = false;
            m_AnimationIdleHead2 = new AnimationController(Game, Animator.Animations["idle1"]);
            m_AnimationIdleHead2.IsLooping = false;
            m_AnimationSwitch = new AnimationController(Game, Animator.Animations["switch"]);
            m_AnimationSwitch.IsLooping = false;
            m_AnimationSwitch.Enabled = false;
            m_AnimationDying = new AnimationController(Game, Animator.Animations["dying"]);
            m_AnimationDying.IsLooping = false;
            m_AnimationDying.Enabled = false;

            // The hero starts with the froster, and the animation slots below are set to match, as
            // ResetWeapon does later.
            m_Weapon = new Weapon(shader) { WeaponType = WeaponType.FROSTER };

            m_CurrentWeaponAnimation = m_AnimationWeaponFroster;
            m_CurrentIdleLegsAnimation = m_AnimationIdleLegs;
            m_CurrentIdleArmsAnimation = m_AnimationIdleFroster;

            // Four increasingly damaged looks, used from torso health below 80 down to below 20.
            m_Texture80 = Content.Load<Texture2D>("Models/Hero/bash-damage-v1");
            m_Texture60 = Content.Load<Texture2D>("Models/Hero/bash-damage-v2");
            m_Texture40 = Content.Load<Texture2D>("Models/Hero/bash-damage-v3");
            m_Texture20 = Content.Load<Texture2D>("Models/Hero/bash-damage-v4");

            m_Shader.Parameters["HeroShadowTexture"].SetValue(Content.Load<Texture2D>("Models/Hero/shadow"));
        }

        /// <summary>
        /// Draws the weapon first with the same shadow-map flag as the body, then the body. The
        /// flat shadow quad, 2 units times m_ShadowScale on each side, is drawn only when shadow
        /// mapping is off.
        /// </summary>
        public override void Draw(GameTime gameTime, Matrix? view = null, Matrix? projection = null)
        {
            if (m_ShowWeapon)
            {
                m_Weapon.EnableShadowMapRendering(m_RenderShadowMap);
                m_Weapon.Draw(gameTime, view, projection);
            }

            base.Draw(gameTime, view, projection);

            if (!Settings.SHADOWS_ON)
                Quad.Draw(2f * m_ShadowScale, 2f * m_ShadowScale, TECHNIQUE.HeroShadow, World);
        }

        /// <summary>
        /// Static pass-through to the shared Physics ground height, so it applies to every Physics
        /// user and not only this hero.
        /// </summary>
        public static void SetGroundAt(float? yPos)
        {
            Physics.SetGroundAt(yPos);
        }

        /// <summary>
        /// True after a fall below Y_POS_WHEN_DEAD or once the dying sequence has finished. IsDying
        /// is true earlier, for as long as the sequence runs.
        /// </summary>
        public bool IsDead()
        {
            return Position.Y < Y_POS_WHEN_DEAD || m_IsDead;
        }

        /// <summary>
        /// Scales the strafe by the leg penalty and by the weapon's speed penalty before moving.
        /// While running, a strafe with isStrafingMuch set turns the run into a combined state, and
        /// a smaller strafe leaves the run unchanged. For example, with broken legs, an input of -1
        /// becomes -0.65 times the weapon penalty and picks a left strafe.
        /// </summary>
        public void Strafe(float strafeAmount, bool isStrafingMuch)
        {
            if (HeroData.HealthLegs <= 0)
            {
                const float reductionPercentValue = PENALTY_LEGS;
                strafeAmount *= reductionPercentValue;
            }

            strafeAmount *= Weapon.WeaponSpeedPenalty;

            m_Physics.Strafe(strafeAmount);
            m_Physics.CalcDirection();

            m_Idle = false;

            // Running backward swaps the sides, so a negative (left) strafe while backing up maps
            // to the right-and-backward state, which MoveForward produces the same way.
            if (m_CurrentAnimation == HeroAnimation.RUNNING_FORWARD && isStrafingMuch)
                m_CurrentAnimation = strafeAmount < 0
                                         ? HeroAnimation.STRAFING_LEFT_AND_RUNNING_FORWARD
                                         : HeroAnimation.STRAFING_RIGHT_AND_RUNNING_FORWARD;
            else if (m_CurrentAnimation == HeroAnimation.RUNNING_BACKWARD && isStrafingMuch)
                m_CurrentAnimation = strafeAmount < 0
                                         ? HeroAnimation.STRAFING_RIGHT_AND_RUNNING_BACKWARD
                                         : HeroAnimation.STRAFING_LEFT_AND_RUNNING_BACKWARD;
            else if (m_CurrentAnimation != HeroAnimation.RUNNING_FORWARD && m_CurrentAnimation != HeroAnimation.RUNNING_BACKWARD)
                m_CurrentAnimation = strafeAmount < 0
                                         ? HeroAnimation.STRAFING_LEFT
                                         : HeroAnimation.STRAFING_RIGHT;
        }

        /// <summary>
        /// Scales speed like Strafe does. A plain strafe state becomes the matching combined state,
        /// so MoveForward then Strafe and Strafe then MoveForward end in the same state. Any other
        /// state, a combined one included, becomes a plain forward or backward run by the sign of
        /// speed.
        /// </summary>
        public void MoveForward(float speed)
        {
            if (HeroData.HealthLegs <= 0)
            {
                const float reductionPercentValue = PENALTY_LEGS;
                speed *= reductionPercentValue;
            }

            speed *= Weapon.WeaponSpeedPenalty;

            m_Physics.MoveForward(speed);
            m_Physics.CalcDirection();

            m_Idle = false;

            if (m_CurrentAnimation == HeroAnimation.STRAFING_LEFT)
                m_CurrentAnimation = speed < 0
                                         ? HeroAnimation.STRAFING_RIGHT_AND_RUNNING_BACKWARD
                                         : HeroAnimation.STRAFING_LEFT_AND_RUNNING_FORWARD;
            else if (m_CurrentAnimation == HeroAnimation.STRAFING_RIGHT)
                m_CurrentAnimation = speed < 0
                                         ? HeroAnimation.STRAFING_LEFT_AND_RUNNING_BACKWARD
                                         : HeroAnimation.STRAFING_RIGHT_AND_RUNNING_FORWARD;
            else
                m_CurrentAnimation = speed < 0
                                         ? HeroAnimation.RUNNING_BACKWARD
                                         : HeroAnimation.RUNNING_FORWARD;
        }

        /// <summary>
        /// The order matters. Physics runs first so jumping and falling can override the movement
        /// state. Animations play before CheckDamage and CheckDying, so a dying hero's DYING state
        /// is set after the idle reset and is used on the next frame.
        /// </summary>
        public override void Update(GameTime gameTime)
        {
            base.Update(gameTime);

            /*
             * Physics kall
             */

            if (m_EnablePhysics)
                m_Physics.Update(gameTime, !m_Idle);

            // Jumping is checked before falling, and either one replaces the state chosen by the
            // movement calls this frame.
            if (m_EnablePhysics && m_Physics.IsJumping())
            {
                m_CurrentAnimation = HeroAnimation.JUMPING;
                m_Idle = false;
            }
            else if (m_EnablePhysics && m_Physics.IsFalling())
            {
                m_CurrentAnimation = HeroAnimation.FALLING;
                m_Idle = false;
            }

            UpdateAnimations(gameTime);
            CheckDamage();
            CheckDying(gameTime);

            m_Weapon.Update(gameTime);

            UpdateShadow();
        }

        /// <summary>
        /// Casts a ray straight down from the hero's position raised by the physics step-up offset.
        /// It sends the shader the ground height relative to the hero and sets the shadow size.
        /// </summary>
        private void UpdateShadow()
        {
            Physics.GetDirectionalDistanceBetweenPositionAndObject(Position + m_Physics.m_MaxOffsetToStepUpAHeightenedPieceOfGround, Vector3.Down, out float? distanceToGround, out bool hit);
            float groundYPosFromShaderPerspective;

            if (distanceToGround != null)
            {
                // With step-up offset height h and distance d to the ground, the ground sits at h
                // - d relative to the hero, so ground directly under the raised start gives 0.
                groundYPosFromShaderPerspective = m_Physics.m_MaxOffsetToStepUpAHeightenedPieceOfGround.Y - (distanceToGround + 0.00001f) ?? 1000;
                // A distance of 2.5 or less gives scale 1, a distance of 5 gives 0.5, and 25 or
                // more gives the minimum of 0.1.
                m_ShadowScale = 1 / MathHelper.Clamp((float)distanceToGround / 2.5f, 1, 10);
            }
            else if (hit)
            {
                // On a hit with no distance, the root bone's height is used instead and the shadow
                // keeps full size.
                groundYPosFromShaderPerspective = Animator.GetAbsoluteTransform(Animator.BonePoses["h_root"].Index).Translation.Y;
                m_ShadowScale = 1;
            }
            else
            {
                // With no ground found, the shader gets a height far above the hero and the quad
                // shrinks to nothing.
                groundYPosFromShaderPerspective = 1000;
                m_ShadowScale = 0;
            }
        
            groundYPosFromShaderPerspective += 0.01f;

            // This last ajustment is needed bacause the shadow is quite a lot bit lower on his pants than on his shoees
        
            m_Shader.Parameters["GroundYPos"].SetValue(groundYPosFromShaderPerspective);
        }

        /// <summary>
        /// Runs every frame once dying has started. It keeps continuous weapon sounds stopped and
        /// holds the DYING state against the idle reset. At about 16 ms per frame, roughly 188
        /// frames pass before the hero counts as dead.
        /// </summary>
        private void CheckDying(GameTime gameTime)
        {
            if (!m_IsDying)
                return;

            Sound.StopContinousWeaponSounds();

            m_CurrentAnimation = HeroAnimation.DYING;

            m_DyingDisplayTime += gameTime.ElapsedGameTime.Milliseconds / 1000f;

            if (m_DyingDisplayTime >= MAX_DYING_DISPLAY_TIME)
                m_IsDead = true;
        }

        /// <summary>
        /// The inflaminator and pulsator fire on every call while the button is held. Their looping
        /// sound starts only with ammo, because Fire itself plays the empty-gun sound. The other
        /// weapons fire once per press, on a released-to-pressed edge. Releasing the button stops
        /// continuous weapon sounds.
        /// </summary>
        public void CheckMouse()
        {
            if (m_IsDying)
                return;

            MouseState mouseState = Mouse.GetState();

            if (m_Weapon.WeaponType == WeaponType.INFLAMINATOR || m_Weapon.WeaponType == WeaponType.PULSATOR)
            {
                if (mouseState.LeftButton == ButtonState.Pressed)
                {
                    if (m_Weapon.WeaponType == WeaponType.INFLAMINATOR && HeroData.Ammo > 0)
                        Sound.Inflaminator();
                    if (m_Weapon.WeaponType == WeaponType.PULSATOR && HeroData.Ammo > 0)
                        Sound.Pulsator();

                    Fire();
                }
            }
            else
            {
                if (mouseState.LeftButton == ButtonState.Pressed &&
                    m_PreviousMouseState.LeftButton == ButtonState.Released)
                {
                    Fire();
                }
            }

            if (mouseState.LeftButton == ButtonState.Released && m_PreviousMouseState.LeftButton == ButtonState.Pressed)
                Sound.StopContinousWeaponSounds();

            // Stored last, so each call compares against the state seen by the previous call.
            // Calling this twice in one frame would make the second call miss the edges.
            m_PreviousMouseState = mouseState;
        }

        /// <summary>
        /// Same rules as CheckMouse, with any right-trigger value above 0 counting as pressed and
        /// exactly 0 as released.
        /// </summary>
        public void CheckGamePad()
        {
            if (m_IsDying)
                return;

            GamePadState gamePadState = GamePad.GetState(PlayerIndex.One);

            if (m_Weapon.WeaponType == WeaponType.INFLAMINATOR || m_Weapon.WeaponType == WeaponType.PULSATOR)
            {
                if (gamePadState.Triggers.Right > 0)
                {
                    if (m_Weapon.WeaponType == WeaponType.INFLAMINATOR && HeroData.Ammo > 0)
                        Sound.Inflaminator();
                    if (m_Weapon.WeaponType == WeaponType.PULSATOR && HeroData.Ammo > 0)
                        Sound.Pulsator();

                    Fire();
                }
            }
            else
            {
                if (gamePadState.Triggers.Right > 0 &&
                    m_PreviousGamePadState.Triggers.Right == 0)
                {
                    Fire();
                }
            }

            if (gamePadState.Triggers.Right == 0 && m_PreviousGamePadState.Triggers.Right > 0)
                Sound.StopContinousWeaponSounds();

            m_PreviousGamePadState = gamePadState;
        }

        /// <summary>
        /// Clamps the part healths at 0 and derives their effects. Broken legs slow the leg and
        /// jump clips and the current weapon clip to 0.65. Helmet health alone decides the shared
        /// Settings.AUTO_LOCK flag, which is rewritten every frame. Torso health drives dying and
        /// the damage texture.
        /// </summary>
        private void CheckDamage()
        {
            if (HeroData.HealthLegs <= 0)
            {
                const float reductionPercentValue = PENALTY_LEGS;

                m_AnimationIdleLegs.SpeedFactor = reductionPercentValue;
                m_AnimationRunningBackward.SpeedFactor = reductionPercentValue;
                m_AnimationRunningForward.SpeedFactor = reductionPercentValue;
                m_AnimationStrafingLeft.SpeedFactor = reductionPercentValue;
                m_AnimationStrafingRight.SpeedFactor = reductionPercentValue;
                // Only the weapon clip in the current slot is changed. A weapon chosen later gets
                // its speed here on the next frame.
                m_CurrentWeaponAnimation.SpeedFactor = reductionPercentValue;
                m_AnimationJumping.SpeedFactor = reductionPercentValue;
                HeroData.HealthLegs = 0;
            }
            else
            {
                m_AnimationIdleLegs.SpeedFactor = 1;
                m_AnimationRunningBackward.SpeedFactor = 1;
                m_AnimationRunningForward.SpeedFactor = 1;
                m_AnimationStrafingLeft.SpeedFactor = 1;
                m_AnimationStrafingRight.SpeedFactor = 1;
                m_CurrentWeaponAnimation.SpeedFactor = 1;
                m_AnimationJumping.SpeedFactor = 1;
            }

            if (HeroData.HealthHelmet <= 0)
            {
                Settings.AUTO_LOCK = false;
                HeroData.HealthHelmet = 0;
            }
            else
                Settings.AUTO_LOCK = true;

            if (HeroData.HealthArms <= 0)
            {
                HeroData.HealthArms = 0;
            }

            if (HeroData.HealthTorso <= 0)
                HeroData.HealthTorso = 0;

            // The !m_IsDying guard starts the sequence once, so the dying clip and display timer
            // are not restarted every frame.
            if (HeroData.HealthTorso <= 0 && !m_IsDying)
            {
                m_IsDying = true;
                m_AnimationDying.ElapsedTime = 0;
                m_AnimationDying.Enabled = true;
                m_CurrentAnimation = HeroAnimation.DYING;
                m_DyingDisplayTime = 0;
            }

            // For example, torso health 55 fails the checks for below 20 and below 40 but is below
            // 60, so it gets m_Texture60. Health of 80 or more restores the original texture.
            if (HeroData.HealthTorso < 20)
                ChangeDiffuseTexture(m_Texture20);
            else if (HeroData.HealthTorso < 40)
                ChangeDiffuseTexture(m_Texture40);
            else if (HeroData.HealthTorso < 60)
                ChangeDiffuseTexture(m_Texture60);
            else if (HeroData.HealthTorso < 80)
                ChangeDiffuseTexture(m_Texture80);
            else
                RevertToOriginalDiffuseTexture();
        }

        public bool IsDying()
        {
            return m_IsDying;
        }

        /// <summary>
        /// Forces IDLE and advances the animations at once, without a physics step or the rest of
        /// Update.
        /// </summary>
        public void GoIdle(GameTime gameTime)
        {
            m_CurrentAnimation = HeroAnimation.IDLE;

            UpdateAnimations(gameTime);
        }

        /// <summary>
        /// The inflaminator uses whole-body clips. Every other weapon plays leg clips under an arm
        /// clip from the current weapon slot. The combined states blend run and strafe legs at 0.5
        /// and align the strafe clip's time with the run clip so their steps match. FALLING has no
        /// branch here, so no clip is applied for it in this method.
        /// </summary>
        private void UpdateAnimations(GameTime gameTime)
        {
            if (m_CurrentAnimation == HeroAnimation.IDLE)
            {
                if (m_Weapon.WeaponType == WeaponType.INFLAMINATOR)
                    m_BonePoseCollector.AnimateTotal(m_AnimationIdleInflaminator);
                else
                {
                    m_BonePoseCollector.AnimateLegs(m_CurrentIdleLegsAnimation);
                    m_BonePoseCollector.AnimateArms(m_CurrentIdleArmsAnimation);
                }
            }
            else if (m_CurrentAnimation == HeroAnimation.RUNNING_FORWARD)
            {
                if (m_Weapon.WeaponType == WeaponType.INFLAMINATOR)
                    m_BonePoseCollector.AnimateTotal(m_AnimationWeaponInflaminator);
                else
                {
                    m_BonePoseCollector.AnimateLegs(m_AnimationRunningForward);
                    m_BonePoseCollector.AnimateArms(m_CurrentWeaponAnimation);
                }
            }
            else if (m_CurrentAnimation == HeroAnimation.RUNNING_BACKWARD)
            {
                if (m_Weapon.WeaponType == WeaponType.INFLAMINATOR)
                    m_BonePoseCollector.AnimateTotal(m_AnimationWeaponInflaminatorBackward);
                else
                {
                    m_BonePoseCollector.AnimateLegs(m_AnimationRunningBackward);
                    m_BonePoseCollector.AnimateArms(m_CurrentWeaponAnimation);
                }
            }
            else if (m_CurrentAnimation == HeroAnimation.STRAFING_LEFT)
            {
                if (m_Weapon.WeaponType == WeaponType.INFLAMINATOR)
                    m_BonePoseCollector.AnimateTotal(m_AnimationWeaponStrafingLeft);
                else
                {
                    m_BonePoseCollector.AnimateLegs(m_AnimationStrafingLeft);
                    m_BonePoseCollector.AnimateArms(m_CurrentWeaponAnimation);
                }
            }
            else if (m_CurrentAnimation == HeroAnimation.STRAFING_RIGHT)
            {
                if (m_Weapon.WeaponType == WeaponType.INFLAMINATOR)
                    m_BonePoseCollector.AnimateTotal(m_AnimationWeaponStrafingRight);

                else
                {
                    m_BonePoseCollector.AnimateLegs(m_AnimationStrafingRight);
                    m_BonePoseCollector.AnimateArms(m_CurrentWeaponAnimation);
                }
            }
            else if (m_CurrentAnimation == HeroAnimation.STRAFING_LEFT_AND_RUNNING_FORWARD)
            {
                if (m_Weapon.WeaponType == WeaponType.INFLAMINATOR)
                {
                    m_BonePoseCollector.AnimateTotal(m_AnimationWeaponInflaminator, m_AnimationWeaponStrafingLeft, 0.5f);

                    // The guard keeps the copied time inside the strafe clip's own length.
                    if (m_AnimationWeaponStrafingLeft.Duration >= m_AnimationWeaponInflaminator.ElapsedTime)
                        m_AnimationWeaponStrafingLeft.ElapsedTime = m_AnimationWeaponInflaminator.ElapsedTime;
                }
                else
                {
                    m_BonePoseCollector.AnimateLegs(m_AnimationRunningForward, m_AnimationStrafingLeft, 0.5f);
                    m_BonePoseCollector.AnimateArms(m_CurrentWeaponAnimation);

                    if (m_AnimationStrafingLeft.Duration >= m_AnimationRunningForward.ElapsedTime)
                        m_AnimationStrafingLeft.ElapsedTime = m_AnimationRunningForward.ElapsedTime;
                }                
            }
            else if (m_CurrentAnimation == HeroAnimation.STRAFING_RIGHT_AND_RUNNING_FORWARD)
            {
                if (m_Weapon.WeaponType == WeaponType.INFLAMINATOR)
                {
                    m_BonePoseCollector.AnimateTotal(m_AnimationWeaponInflaminator, m_AnimationWeaponStrafingRight, 0.5f);

                    if (m_AnimationWeaponStrafingRight.Duration >= m_AnimationWeaponInflaminator.ElapsedTime)
                        m_AnimationWeaponStrafingRight.ElapsedTime = m_AnimationWeaponInflaminator.ElapsedTime;
                }
                else
                {
                    m_BonePoseCollector.AnimateLegs(m_AnimationRunningForward, m_AnimationStrafingRight, 0.5f);
                    m_BonePoseCollector.AnimateArms(m_CurrentWeaponAnimation);

                    if (m_AnimationStrafingRight.Duration >= m_AnimationRunningForward.ElapsedTime)
                        m_AnimationStrafingRight.ElapsedTime = m_AnimationRunningForward.ElapsedTime;
                }
            }
            else if (m_CurrentAnimation == HeroAnimation.STRAFING_LEFT_AND_RUNNING_BACKWARD)
            {
                if (m_Weapon.WeaponType == WeaponType.INFLAMINATOR)
                {
                    m_BonePoseCollector.AnimateTotal(m_AnimationWeaponInflaminatorBackward, m_AnimationWeaponStrafingLeft, 0.5f);

                    if (m_AnimationWeaponStrafingLeft.Duration >= m_AnimationWeaponInflaminatorBackward.ElapsedTime)
                        m_AnimationWeaponStrafingLeft.ElapsedTime = m_AnimationWeaponInflaminatorBackward.ElapsedTime;
                }
                else
                {
                    m_BonePoseCollector.AnimateLegs(m_AnimationRunningBackward, m_AnimationStrafingLeft, 0.5f);
                    m_BonePoseCollector.AnimateArms(m_CurrentWeaponAnimation);

                    // Backward running mirrors the time into the strafe clip. A run clip of length
                    // 1.0 at 0.3 sets the strafe clip to 0.7, which plays it against the run's
                    // direction of motion.
                    if (m_AnimationStrafingLeft.Duration >= m_AnimationRunningBackward.ElapsedTime)
                        m_AnimationStrafingLeft.ElapsedTime = m_AnimationRunningBackward.Duration - m_AnimationRunningBackward.ElapsedTime;
                }
            }
            else if (m_CurrentAnimation == HeroAnimation.STRAFING_RIGHT_AND_RUNNING_BACKWARD)
            {
                if (m_Weapon.WeaponType == WeaponType.INFLAMINATOR)
                {
                    m_BonePoseCollector.AnimateTotal(m_AnimationWeaponInflaminatorBackward, m_AnimationWeaponStrafingRight, 0.5f);

                    if (m_AnimationWeaponStrafingRight.Duration >= m_AnimationWeaponInflaminatorBackward.ElapsedTime)
                        m_AnimationWeaponStrafingRight.ElapsedTime = m_AnimationWeaponInflaminatorBackward.ElapsedTime;
                }
                else
                {
                    m_BonePoseCollector.AnimateLegs(m_AnimationRunningBackward, m_AnimationStrafingRight, 0.5f);
                    m_BonePoseCollector.AnimateArms(m_CurrentWeaponAnimation);

                    if (m_AnimationStrafingRight.Duration >= m_AnimationRunningBackward.ElapsedTime)
                        m_AnimationStrafingRight.ElapsedTime = m_AnimationRunningBackward.Duration - m_AnimationRunningBackward.ElapsedTime;
                }
            }
            else if (m_CurrentAnimation == HeroAnimation.JUMPING)
            {
                m_BonePoseCollector.AnimateLegs(m_AnimationJumping);
                m_BonePoseCollector.AnimateArms(m_CurrentWeaponAnimation);
            }
            else if (m_CurrentAnimation == HeroAnimation.DYING)
            {
                m_BonePoseCollector.AnimateTotal(m_AnimationDying);
            }

            // The first IDLE frame starts the count and later frames add to it. Past 40000 ms, a
            // head idle plays and the count restarts. Leaving IDLE clears the count and puts the
            // plain legs idle back.
            if (m_CurrentAnimation == HeroAnimation.IDLE)
            {
                if (m_IdleTimer == 0)
                    m_IdleTimer += gameTime.ElapsedGameTime.Milliseconds;
                else if (m_IdleTimer > 40000)
                {
                    m_IdleTimer = 0;
                    IdleTimerElapsed();
                }
                else
                    m_IdleTimer += gameTime.ElapsedGameTime.Milliseconds;
            }
            else if (m_IdleTimer > 0)
            {
                m_IdleTimer = 0;
                m_CurrentIdleLegsAnimation = m_AnimationIdleLegs;
            }

            // Uses up the movement flag. The next frame stays IDLE unless a movement call, the
            // physics override or dying sets another state first.
            if (!m_Idle)
            {
                m_Idle = true;
                m_CurrentAnimation = HeroAnimation.IDLE;
            }
        }

        /// <summary>
        /// Picks one of the two head idle clips with even odds, restarts it and places it in the
        /// legs slot, which the IDLE branch plays for every weapon but the inflaminator.
        /// </summary>
        private void IdleTimerElapsed()
        {
            m_CurrentIdleLegsAnimation = m_Random.Next(0, 2) == 0 ? m_AnimationIdleHead1 : m_AnimationIdleHead2;
            m_CurrentIdleLegsAnimation.ElapsedTime = 0;
            // The handler is detached before it is attached, so a controller chosen repeatedly
            // holds it once.
            m_CurrentIdleLegsAnimation.AnimationEnded -= m_CurrentIdleAnimation_AnimationEnded;
            m_CurrentIdleLegsAnimation.AnimationEnded += m_CurrentIdleAnimation_AnimationEnded;
        }

        /// <summary>
        /// When the one-shot head clip ends, the looping legs idle takes over again.
        /// </summary>
        private void m_CurrentIdleAnimation_AnimationEnded(object sender, EventArgs e)
        {
            m_CurrentIdleLegsAnimation = m_AnimationIdleLegs;
        }

        /// <summary>
        /// Physics decides whether a jump can start and reports it. The JUMPING state and the
        /// restart of the jump clip happen only when it did.
        /// </summary>
        public void Jump()
        {
            float jumpStrength = JUMP_STRENGTH;

            if (HeroData.HealthLegs <= 0)
            {
                const float reductionPercentValue = PENALTY_LEGS;
                jumpStrength *= reductionPercentValue;
            }

            bool jumped = m_Physics.Jump(jumpStrength);

            if (jumped)
            {
                m_Idle = false;
                m_CurrentAnimation = HeroAnimation.JUMPING;
                m_AnimationJumping.ElapsedTime = 0;
            }
        }

        /// <summary>
        /// With no ammo, plays the empty sound and returns, spending nothing. With auto-lock on,
        /// aims from the hero's position at the closest enemy found from the bullet spawn point
        /// within the look frustum, otherwise along Direction. Broken arms halve the bullet's
        /// damage, and one ammo is spent per bullet added.
        /// </summary>
        public void Fire()
        {
            if (HeroData.Ammo <= 0)
            {
                Sound.EmptyGun();
                Sound.StopContinousWeaponSounds();
                return;
            }

            Vector3 direction = Direction;
            Vector3? shotAtPosition = null;

            if (Settings.AUTO_LOCK)
            {
                var viewFrustrum = new BoundingFrustum(Matrix.CreateLookAt(Position, Position + Direction, Vector3.Up) * m_HeroLookatFrustrumProjection);
                shotAtPosition = EnemyGroupManager.GetClosestEnemyPosition(m_Weapon.GetBulletSpawningPoint(), viewFrustrum);

                if (shotAtPosition != null)
                {
                    direction = shotAtPosition.Value - Position;
                    direction.Normalize();
                }
            }

            Bullet bullet = null;

            switch (m_Weapon.WeaponType)
            {
                case WeaponType.BIOBUBBLER:
                    bullet = new BulletBiobubbler();
                    break;
                case WeaponType.FROSTER:
                    bullet = new BulletFroster();
                    break;
                case WeaponType.INFLAMINATOR:
                    bullet = BulletInflaminator.GetBullet();
                    break;
                case WeaponType.PULSATOR:
                    bullet = BulletPulsator.GetBullet();
                    break;
            }

            // If no bullet was obtained, nothing is fired and no ammo is spent.
            if (bullet == null)
                return;

            bullet.Init(m_Weapon.GetBulletSpawningPoint(), direction, this, shotAtPosition);

            if (HeroData.HealthArms <= 0)
                bullet.Damage /= 2;

            BulletManager.Add(bullet);
            HeroData.Ammo--;
            PlayFireSound(bullet);
        }

        /// <summary>
        /// Only the single-shot weapons get a sound here. The inflaminator and pulsator sounds come
        /// from CheckMouse and CheckGamePad.
        /// </summary>
        private static void PlayFireSound(Bullet bullet)
        {
            if (bullet is BulletBiobubbler)
                Sound.Biobubbler();
            else if (bullet is BulletFroster)
                Sound.Froster();
        }

        /// <summary>
        /// A turn alone clears m_Idle, so the next physics step is told the hero is active.
        /// </summary>
        public void CalcDirection()
        {
            m_Physics.CalcDirection();
            m_Idle = false;
        }

        public Weapon GetWeapon()
        {
            return m_Weapon;
        }

        public void EnablePhysics(bool enable)
        {
            m_EnablePhysics = enable;
        }

        /// <summary>
        /// Adds a random height from 0 to 2.25 in steps of 0.01, because the upper bound of Next is
        /// exclusive.
        /// </summary>
        public Vector3 GetRandomHitPosition()
        {
            Vector3 pos = Position;

            pos.Y = pos.Y + m_Random.Next(0, 226)/100f;

            return pos;
        }

        /// <summary>
        /// Ignores the hero's own bullets. A hit puts 80% of the damage on the zone picked by
        /// height and 20% on the torso. For example, damage 10 below the leg limit takes 8 from the
        /// legs and 2 from the torso.
        /// </summary>
        public bool CheckCollision(Bullet bullet)
        {
            if (bullet.GetOwner() == this)
                return false;

            if (BoundingBox.Intersects(bullet.BoundingSphere))
            {
                float legHealthLimit = HERO_HEIGHT/3f + Position.Y;
                float torsoHealthLimit = HERO_HEIGHT*2f/3f + Position.Y;

                if (bullet is BulletBomb)
                    Sound.EnemyBombExplosion();
                else if (bullet is BulletBossCanon)
                    Sound.BigBossBombHit();

                if (bullet.Position.Y < legHealthLimit)
                {
                    HeroData.HealthLegs -= bullet.Damage*0.8f;
                    HeroData.HealthTorso -= bullet.Damage*0.2f;
                }
                else if (bullet.Position.Y < torsoHealthLimit)
                {
                    HeroData.HealthArms -= bullet.Damage*0.8f;
                    HeroData.HealthTorso -= bullet.Damage*0.2f;
                }
                else
                {
                    HeroData.HealthHelmet -= bullet.Damage*0.8f;
                    HeroData.HealthTorso -= bullet.Damage*0.2f;
                }

                GotHit = true;
                return true;
            }

            return false;
        }

        /// <summary>
        /// Clears the dying flags and resets the shared HeroData. m_DyingDisplayTime is not cleared
        /// here, because CheckDamage zeroes it when the next dying sequence starts.
        /// </summary>
        public override void Reset(Vector3 position)
        {
            base.Reset(position);

            Rotation = Vector3.Zero;
            CalcDirection();
            m_IsDying = false;
            m_IsDead = false;
            HeroData.Reset();
        }

        /// <summary>
        /// Returns to the froster and its clips without touching ammo or the enabled weapons.
        /// </summary>
        public void ResetWeapon()
        {
            m_Weapon.WeaponType = WeaponType.FROSTER;
            m_CurrentWeaponAnimation = m_AnimationWeaponFroster;
            m_CurrentIdleArmsAnimation = m_AnimationIdleFroster;
        }

        /// <summary>
        /// The sign of the scroll picks the direction. A zero scroll keeps the weapon but still
        /// resyncs the animation slots and stops continuous sounds.
        /// </summary>
        public void ChangeWeapon(int diffMouseScroll)
        {
            if (diffMouseScroll < 0)
                m_Weapon.PreviousWeapon();
            else if (diffMouseScroll > 0)
                m_Weapon.NextWeapon();

            switch (m_Weapon.WeaponType)
            {
                case WeaponType.BIOBUBBLER:
                    m_CurrentWeaponAnimation = m_AnimationWeaponBiobubbler;
                    m_CurrentIdleArmsAnimation = m_AnimationIdleBiobubbler;
                    break;
                case WeaponType.FROSTER:
                    m_CurrentWeaponAnimation = m_AnimationWeaponFroster;
                    m_CurrentIdleArmsAnimation = m_AnimationIdleFroster;
                    break;
                case WeaponType.INFLAMINATOR:
                    m_CurrentWeaponAnimation = m_AnimationWeaponInflaminator;
                    m_CurrentIdleArmsAnimation = m_AnimationIdleInflaminator;
                    break;
                case WeaponType.PULSATOR:
                    m_CurrentWeaponAnimation = m_AnimationWeaponPulsator;
                    m_CurrentIdleArmsAnimation = m_AnimationIdlePulsator;
                    break;
            }

            Sound.StopContinousWeaponSounds();
        }

        /// <summary>
        /// The current-animation slots only point at these controllers, so they are not disposed
        /// separately.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                m_AnimationIdleHead1.Dispose();
                m_AnimationIdleHead2.Dispose();
                m_AnimationIdleLegs.Dispose();
                m_AnimationJumping.Dispose();
                m_AnimationRunningBackward.Dispose();
                m_AnimationRunningForward.Dispose();
                m_AnimationStrafingLeft.Dispose();
                m_AnimationStrafingRight.Dispose();
                m_AnimationWeaponBiobubbler.Dispose();
                m_AnimationWeaponFroster.Dispose();
                m_AnimationWeaponPulsator.Dispose();
                m_AnimationWeaponInflaminator.Dispose();
                m_AnimationWeaponInflaminatorBackward.Dispose();
                m_AnimationWeaponStrafingRight.Dispose();
                m_AnimationWeaponStrafingLeft.Dispose();
                m_AnimationIdleFroster.Dispose();
                m_AnimationIdleBiobubbler.Dispose();
                m_AnimationIdlePulsator.Dispose();
                m_AnimationIdleInflaminator.Dispose();
                m_AnimationSwitch.Dispose();
                m_AnimationDying.Dispose();
                m_Weapon.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Enables and restarts the one-shot weapon switch clip on the arms.
        /// </summary>
        public void PlaySwitch()
        {
            m_AnimationSwitch.Enabled = true;
            m_AnimationSwitch.ElapsedTime = 0;
            m_BonePoseCollector.AnimateArms(m_AnimationSwitch);
        }

        /// <summary>
        /// Ammo pickups set the weapon type before adding to HeroData.Ammo, and the type held on
        /// entry is restored at the end for every pickup. Weapon pickups enable the weapon and post
        /// a HUD message. Pickup types not listed change nothing.
        /// </summary>
        public void PickedUpPickup(PickupType pickupType, int amount)
        {
            WeaponType currentWeaponType = m_Weapon.WeaponType;

            switch (pickupType)
            {
                case PickupType.AMMO_BIOBUBBLER:
                    m_Weapon.WeaponType = WeaponType.BIOBUBBLER;
                    HeroData.Ammo += amount;
                    break;
                case PickupType.AMMO_FLAMINATOR:
                    m_Weapon.WeaponType = WeaponType.INFLAMINATOR;
                    HeroData.Ammo += amount;
                    break;
                case PickupType.AMMO_FROSTER:
                    m_Weapon.WeaponType = WeaponType.FROSTER;
                    HeroData.Ammo += amount;
                    break;
                case PickupType.AMMO_PULSATOR:
                    m_Weapon.WeaponType = WeaponType.PULSATOR;
                    HeroData.Ammo += amount;
                    break;
                case PickupType.REPAIR:
                    {
                        // Integer division: a repair of 60 gives the torso 30 and the other parts
                        // 10 each, while a repair of 5 gives the torso 2 and the others nothing.
                        HeroData.HealthTorso += amount / 2;
                        HeroData.HealthArms += amount / 6;
                        HeroData.HealthHelmet += amount / 6;
                        HeroData.HealthLegs += amount / 6;
                    }
                    break;
                case PickupType.SCRAP:
                    HeroData.ScrapAmount += amount;
                    break;
                case PickupType.WEAPON_INFLAMINATOR:
                    m_Weapon.InflaminatorEnabled = true;

                    var m1 = new InformaticMessage(InformaticMessageType.PICKED_UP_INFLAMINATOR);
                    HUD.AddInformaticMessage(m1);
                    break;
                case PickupType.WEAPON_BIOBUBBLER:
                    m_Weapon.BiobubblerEnabled = true;

                    var m2 = new InformaticMessage(InformaticMessageType.PICKED_UP_BIOBUBBLER);
                    HUD.AddInformaticMessage(m2);

                    break;
            }

            m_Weapon.WeaponType = currentWeaponType;
        }
    }
}
