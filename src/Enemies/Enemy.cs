/*
 * Drives a ranged enemy that holds a standoff distance from the hero and fires in a repeating
 * cycle. Update advances a state machine: WAITING counts up to m_WaitingTimeBetweenShots,
 * CHECK_FIRE_POSIBILITY tests range and line of sight, and RELOAD calls the subclass's Reload and
 * parks in NONE until FiringFinished restarts the wait. Subclasses supply the spawn point, the
 * bullet, the hit position, the ghost instance and Reload, which in EnemyGun calls Fire. Load must
 * run before Active, UpdateAnimations or Dispose, because it creates their animation controllers.
 * Once Dying is set, only the party clip runs, and the enemy is dead after five seconds or when
 * that clip ends.
 */
using System;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Bash.Bullets;
using Bash.GameObjects;
using Xclna.Xna.Animation;
using Bash.Bosses;
using Bash.Utils;
using Bash.Managers;

namespace Bash.Enemies
{
    public abstract class Enemy : AnimatedGameObject
    {
        /// <summary>
        /// Preferred distance to the hero; UpdateMovement keeps the enemy within 0.5 of it.
        /// </summary>
        private const float DISTANCE_FROM_HERO = 15.0f;
        /// <summary>
        /// Seconds an enemy may spend dying before IsDead reports true.
        /// </summary>
        private const float MAX_DYING_TIME = 5f;

        protected AnimationController m_AnimationMovingForward;
        protected AnimationController m_AnimationMovingBackwards;
        protected AnimationController m_AnimationIdle;
        protected AnimationController m_AnimationParty;

        /// <summary>
        /// Static, so all enemies draw from one generator.
        /// </summary>
        static Random m_Random = new Random();
        protected EnemyAnimation m_CurrentAnimation;
        private AnimationController m_CurrentLegsAnimation;

        //state machine
        protected EnemyState m_EnemyState = EnemyState.WAITING;
        private bool m_IsDead;
        protected bool m_Active;

        //waiting logic
        private float m_WaitingTime;
        /// <summary>
        /// Seconds spent in WAITING between the end of one firing cycle and the next line-of-sight
        /// check.
        /// </summary>
        protected float m_WaitingTimeBetweenShots;

        private float m_DyingTime;
        private int m_PointsWhenKilled;
        private int m_Health;
        private int m_MaxHealth;
        private EnemyGroup m_EnemyGroup;

        public bool Attack { get; set; }
        private bool m_Dying = false;
        private bool m_IsAbleToProduceGhost;

        protected Enemy() : base(true)
        {
            Attack = true;
            m_Physics = new Physics(this);
            base.Scale = 1.3f;
        }


        public bool Dying
        {
            get { return m_Dying; }
            set
            {
                m_Dying = value;
            }
        }

        public bool IsAbleToProduceGhost
        {
            get { return m_IsAbleToProduceGhost; }
            set { m_IsAbleToProduceGhost = value; }
        }

        public int PointsWhenKilled
        {
            get { return m_PointsWhenKilled; }
            set { m_PointsWhenKilled = value; }
        }

        public int Health
        {
            get { return m_Health; }
            set { m_Health = value; }
        }

        public int MaxHealth
        {
            get { return m_MaxHealth; }
            set
            {
                m_MaxHealth = value;
            }
        }

        public bool Active
        {
            get { return m_Active; }
            set
            {
                // Setting the value it already has does nothing, so the offsets below are
                // re-randomized only when the enemy actually becomes active.
                if (!this.m_Active && !value)
                    return;
                if (this.m_Active && value)
                    return;
                this.Animator.Enabled = value;
                this.m_Active = value;
                if (!this.m_Active)
                {
                    AnimationHelper.RunController(this.Animator, null);
                }
                else
                {
                    // Starting the rolling clips at random points keeps enemies activated together
                    // from rolling in step. Random.Next gives 0 up to the truncated duration minus
                    // one.
                    this.m_AnimationMovingForward.ElapsedTime = m_Random.Next((int)this.m_AnimationMovingForward.Duration);
                    this.m_AnimationMovingBackwards.ElapsedTime = m_Random.Next((int)this.m_AnimationMovingBackwards.Duration);
                }
            }
        }

        public EnemyGroup EnemyGroup
        {
            get { return m_EnemyGroup; }
            set
            {
                m_EnemyGroup = value;
            }
        }

        public override void Load(string filename, Effect shader)
        {
            // The model must contain the clips rolling, rolling_backwards, idle and party; all
            // start disabled, and idle is the first legs clip.
            base.Load(filename, shader);
            m_AnimationMovingForward = new AnimationController(GameObject.Game,
                Animator.Animations["rolling"]);
            this.m_AnimationMovingForward.Enabled = false;
            m_AnimationMovingBackwards = new AnimationController(GameObject.Game,
                Animator.Animations["rolling_backwards"]);
            this.m_AnimationMovingBackwards.Enabled = false;
            m_AnimationIdle = new AnimationController(GameObject.Game, Animator.Animations["idle"]);
            this.m_AnimationIdle.Enabled = false;
            m_AnimationParty = new AnimationController(GameObject.Game, Animator.Animations["party"]);
            this.m_AnimationParty.Enabled = false;
            // Party plays once, and its end finishes dying early.
            this.m_AnimationParty.IsLooping = false;
            this.m_AnimationParty.AnimationEnded += new EventHandler(m_AnimationParty_AnimationEnded);
            m_CurrentLegsAnimation = m_AnimationIdle;
            this.Animator.Enabled = false;
        }

        void m_AnimationParty_AnimationEnded(object sender, EventArgs e)
        {
            // Jumping to the maximum makes the next Update set m_IsDead, even when
            // IsAbleToProduceGhost rather than Dying started the party clip.
            m_DyingTime = MAX_DYING_TIME;
        }

        /// <summary>
        /// True only when attacking is on, the hero is within 100 units of the spawn point, no
        /// other enemy blocks the ray, and no obstacle found by Physics lies closer than the hero.
        /// </summary>
        private bool IsAbleToFire()
        {
            if (!Attack)
                return false;

            Vector3 bulletSpawningPoint = GetBulletSpawningPoint();
            // The target is a random point on the hero; Fire picks another one, so the checked
            // line and the shot's line can differ.
            Vector3 heroPos = Main.GetHero().GetRandomHitPosition() - bulletSpawningPoint;

            Vector3 direction = heroPos;
            if (direction.Length() > 100.0f)
            {
                return false;
            }

            direction.Normalize();

            Ray ray = new Ray(bulletSpawningPoint, direction);

            if (EnemyGroupManager.CheckCollision(ray, this))
                return false;

            float? distanceBetweenPositionAndObject;

            bool isCollidingWithHero;

            Physics.GetDirectionalDistanceBetweenPositionAndObject(bulletSpawningPoint, direction, out distanceBetweenPositionAndObject, out isCollidingWithHero);

            // A null distance means nothing was hit along the ray, so firing is allowed.
            if (distanceBetweenPositionAndObject < heroPos.Length() && distanceBetweenPositionAndObject != null)
            {
                return false;
            }
            return true;
        }

        protected abstract Vector3 GetBulletSpawningPoint();

        protected abstract Bullet GetNewBullet();

        /// <summary>
        /// Ignored while dying. The velocity is the unit direction to a random hero hit point, or
        /// GetBulletDirection when that is non-zero, scaled by FireStrength. The hero point is also
        /// passed as the target, which beam bullets use for their length.
        /// </summary>
        protected void Fire()
        {
            if (Dying)
                return;

            Vector3 bulletSpawningPoint = GetBulletSpawningPoint();
            Vector3 heroPos = Main.GetHero().GetRandomHitPosition();
            Vector3 velocity = (GetBulletDirection() == Vector3.Zero) ? heroPos - bulletSpawningPoint : GetBulletDirection();

            velocity.Normalize();
            velocity *= FireStrength();

            Bullet bullet = GetNewBullet();
            bullet.Init(bulletSpawningPoint, velocity, this, heroPos);

            BulletManager.Add(bullet);

            PlayFireSound(bullet);
        }

        protected virtual float FireStrength()
        {
            return 1f;
        }

        /// <summary>
        /// Bombs play the ready-to-throw sound from this enemy's emitter. Other bullets play the
        /// normal shot from the bullet's emitter, except for the oil rig boss, which plays a sound
        /// for its attack mode instead.
        /// </summary>
        protected void PlayFireSound(Bullet bullet)
        {
            bullet.AudioEmitter.Position = this.Position;
            if (bullet is BulletBomb)
            {
                Sound.EnemyReadyToThrowBomb(this.AudioEmitter);                
            }
            else if (!(this is OilRigBoss))
            {
                Sound.EnemyBullit(bullet.AudioEmitter);
            }

            OilRigBoss thisAsOilRigBoss = this as OilRigBoss;
            if (thisAsOilRigBoss != null)
            {
                if (thisAsOilRigBoss.AttackMode == OilRigBossAttack.MINIGUN)
                {
                    Sound.BigBossMinigun(thisAsOilRigBoss.AudioEmitter);
                }

                if (thisAsOilRigBoss.AttackMode == OilRigBossAttack.CANON)
                {
                    Sound.BigBossBombShot(thisAsOilRigBoss.AudioEmitter);
                }
            }
        }

        /// <summary>
        /// Subclasses call this when their firing animation ends; the timer reset means the next
        /// check comes m_WaitingTimeBetweenShots seconds later.
        /// </summary>
        protected void FiringFinished()
        {
            m_EnemyState = EnemyState.WAITING;
            m_WaitingTime = 0;
        }

        /// <summary>
        /// Vector3.Zero means aim at the hero; overrides return a fixed direction.
        /// </summary>
        protected virtual Vector3 GetBulletDirection()
        {
            return Vector3.Zero;
        }

        public override void Update(GameTime gameTime)
        {
            if (Dying)
                m_DyingTime += gameTime.ElapsedGameTime.Milliseconds / 1000f;

            // Checked on every update, so the party-end handler can mark the enemy dead even
            // without Dying.
            if (m_DyingTime >= MAX_DYING_TIME)
                m_IsDead = true;


            // While dying, base.Update, the state machine and movement are skipped, and GotHit is
            // cleared each update.
            if (Dying)
            {
                m_CurrentAnimation = EnemyAnimation.IDLE;
                UpdateAnimations();
                GotHit = false;
            }
            else
            {
                base.Update(gameTime);
                UpdateStates(gameTime);
                UpdateAnimations();
            }
        }

        protected void UpdateAnimations()
        {
            // Any of these forces the party clip. Once it is enabled, nothing in this class
            // disables it again, so the legs clips stop being applied.
            if (Dying || m_IsAbleToProduceGhost || m_IsDead)
                m_CurrentAnimation = EnemyAnimation.PARTY;

            switch (m_CurrentAnimation)
            {
                case EnemyAnimation.IDLE:
                    m_CurrentLegsAnimation = this.m_AnimationIdle;
                    break;
                case EnemyAnimation.MOVING_FORWARD:
                    m_CurrentLegsAnimation = m_AnimationMovingForward;
                    break;
                case EnemyAnimation.MOVING_BACKWARD:
                    m_CurrentLegsAnimation = m_AnimationMovingBackwards;
                    break;
                case EnemyAnimation.PARTY:
                    this.m_AnimationParty.Enabled = true;
                    m_BonePoseCollector.AnimateTotal(this.m_AnimationParty, null, 0);
                    break;
            }
            // All legs clips are disabled, and only the chosen one is re-enabled below, so at most
            // one runs at a time.
            this.m_AnimationIdle.Enabled = false;
            this.m_AnimationMovingForward.Enabled = false;
            this.m_AnimationMovingBackwards.Enabled = false;
            if (!this.m_AnimationParty.Enabled)
            {
                this.m_CurrentLegsAnimation.Enabled = true;
                m_BonePoseCollector.AnimateLegs(this.m_CurrentLegsAnimation, null, 0);
            }
        }

        public void UpdateMovement(GameTime gameTime)
        {
            RotateTowardsHero();

            m_Physics.CalcDirection();

            float distance = Vector3.Distance(Main.GetHero().Position, Position);

            // With the 15-unit standoff, 20 units gives factor 1 (forward) and 10 gives -1
            // (backward). Anywhere from 14.5 to 15.5 gives 0 (idle), a band rather than a single
            // point.
            float factor = 0;
            if (distance > DISTANCE_FROM_HERO + 0.5f)
                factor = 1;
            else if (distance < DISTANCE_FROM_HERO - 0.5f)
                factor = -1;

            MoveForward(gameTime, factor);
        }

        private void RotateTowardsHero()
        {
            if (m_Dying)
                return;

            HeroNS.Hero hero = Main.GetHero();

            // Yaw toward the hero from the X and Z differences, plus half a turn.
            Rotation.Y = MathHelper.Pi + (float)Math.Atan2(hero.Position.X - Position.X, hero.Position.Z - Position.Z);
        }

        private void MoveForward(GameTime gameTime, float factor)
        {
            if (m_Dying)
                return;
            // Only the sign of factor picks the clip, so MoveTowards' -2 shows the backwards roll.
            if (factor > 0)
                m_CurrentAnimation = EnemyAnimation.MOVING_FORWARD;
            else if (factor < 0)
                m_CurrentAnimation = EnemyAnimation.MOVING_BACKWARD;
            else
                m_CurrentAnimation = EnemyAnimation.IDLE;

            // The step is elapsed milliseconds / 500 times factor: a 16 ms frame gives 0.032 with
            // factor 1 and -0.064 with -2.
            m_Physics.MoveForward(gameTime.ElapsedGameTime.Milliseconds / 500f * factor);

            m_Physics.Update(gameTime, m_Active);
        }

        private void UpdateStates(GameTime gameTime)
        {
            switch (m_EnemyState)
            {


                case EnemyState.NONE:
                    break;

                case EnemyState.CHECK_FIRE_POSIBILITY:
                    if (IsAbleToFire())
                        m_EnemyState = EnemyState.RELOAD;
                    else
                    {
                        m_EnemyState = EnemyState.WAITING;
                        m_WaitingTime = 0;
                    }
                    break;


                case EnemyState.RELOAD:
                    Reload();
                    m_EnemyState = EnemyState.NONE;
                    break;


                case EnemyState.WAITING:
                    m_WaitingTime += gameTime.ElapsedGameTime.Milliseconds / 1000f;
                    if (m_WaitingTime >= m_WaitingTimeBetweenShots)
                    {
                        m_EnemyState = EnemyState.CHECK_FIRE_POSIBILITY;
                    }
                    break;
            }
        }

        protected abstract void Reload();

        public void MoveTowards(Vector3 position, GameTime gameTime)
        {
            // Direction points from the target back to this enemy, and it is paired with the
            // negative factor passed next.
            Direction = Position - position;
            Direction.Normalize();

            MoveForward(gameTime, -2);
        }

        public void Move(Vector3 direction, GameTime gameTime)
        {
            direction.Normalize();
            Direction = direction;
            // Faces the hero whatever direction it is moving in.
            RotateTowardsHero();

            MoveForward(gameTime, 1);
        }

        public override void Draw(GameTime gameTime, Matrix? view, Matrix? projection)
        {
            base.Draw(gameTime, view, projection);
        }

        public abstract Vector3 GetEnemyHitPosition();

        protected abstract Enemy GetNewInstance(Effect shader);

        /// <summary>
        /// Plays the resurrection sound and returns a new instance of the same subclass at this
        /// enemy's hit position. It keeps the same rotation and direction, is shrunk to 0.8, is
        /// unskinned and is drawn with the Ghost technique.
        /// </summary>
        public Enemy GetGhost()
        {
            Sound.EnemyRessurection();

            Enemy enemy = GetNewInstance(Main.GetShader());
            enemy.Position = GetEnemyHitPosition();
            enemy.Rotation = this.Rotation;
            enemy.Direction = this.Direction;
            enemy.Scale = 0.8f;
            enemy.Skinned = false;

            enemy.Technique = TECHNIQUE.Ghost;

            return enemy;
        }

        public bool IsDead()
        {
            // Falling below Y = -1000 also counts as dead.
            return m_IsDead || this.Position.Y < -1000;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // These are the four controllers created in Load.
                this.m_AnimationMovingForward.Dispose();
                this.m_AnimationMovingBackwards.Dispose();
                this.m_AnimationIdle.Dispose();
                this.m_AnimationParty.Dispose();
            }


            base.Dispose(disposing);
        }
    }


}
