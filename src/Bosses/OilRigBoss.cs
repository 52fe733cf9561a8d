/*
 * Drives a boss that alternates between a CANON attack and a MINIGUN attack by chaining one-shot
 * skeletal animations through their AnimationEnded events. Reload starts an attack. Each chain
 * calls Fire at its shot and ends with FiringFinished followed by CheckNumberTimesAttacked, which
 * switches mode after three canon shots or thirty minigun shots and plays the transition
 * animation. While a transition runs, the switching flag makes Reload do nothing, because the
 * transition's end handler starts the next attack itself. The current mode also picks the spawn
 * bone, bullet type and fire strength, while Update bobs the boss up and down and Draw adds fire
 * billboards at its reactor bones.
 */
using System;
using System.Linq;
using Xclna.Xna.Animation;
using Microsoft.Xna.Framework;
using Bash.Utils;
using Bash.Bullets;
using Bash.Enemies;
using Bash.GameObjects;
using Microsoft.Xna.Framework.Graphics;

namespace Bash.Bosses
{
    public class OilRigBoss : Enemy
    {
		/// <summary>
		/// True while Update is raising the boss; Update flips it at the 0.9 and 1.1 height limits.
		/// </summary>
		private bool m_BounceUp;
		
		/// <summary>
		/// Passes of the looping barrel animation in the current burst, reset to 0 when it reaches
		/// MAX_MINIGUN_NUMBER_TIMES_SHOT.
		/// </summary>
		private int m_NumberTimesShot = 0;
		private const int MAX_MINIGUN_NUMBER_TIMES_SHOT = 10;
		
		/// <summary>
		/// Shots fired in the current mode, one per canon shot or barrel pass;
		/// CheckNumberTimesAttacked compares it with 3 or 30 and resets it on a switch.
		/// </summary>
		private int m_NumberTimesAttackUsed = 0;
		
		/// <summary>
		/// Set while a transition animation plays so Reload won't start a second chain; cleared at
		/// the start of every CheckNumberTimesAttacked call.
		/// </summary>
		private bool m_IsSwitchingAttackMode = false;
		
		/// <summary>
		/// The animation for the start of a shooting (left arm with miniguns turning up).
		/// </summary>
		AnimationController m_AnimationStartShootingSequence;
		
		/// <summary>
		/// The animation looped while shooting with miniguns.
		/// </summary>
		AnimationController m_AnimationShooting;
		
		/// <summary>
		/// The animation for the end of a shooting (left arm with miniguns turning down).
		/// </summary>
		AnimationController m_AnimationEndShootingSequence;
		
		/// <summary>
		/// The canon chain is canon_shot then end_canon_sequence; the last two controllers play the
		/// switch between weapons.
		/// </summary>
		AnimationController m_AnimationCanonShot;
		AnimationController m_AnimationEndCanonSequence;
		AnimationController m_AnimationCanonToGun;
		AnimationController m_AnimationGunToCanon;
		
		/// <summary>
		/// Starting in CANON makes the first Reload play a canon shot.
		/// </summary>
		OilRigBossAttack m_CurrentAttack = OilRigBossAttack.CANON;
		
		public OilRigBossAttack AttackMode
		{
			get { return m_CurrentAttack; }
		}
		
		public OilRigBoss(Effect shader)
		{
			base.Load(@"Models/Bosses/oilrig_boss", shader);
			
			// Load in the bone pose for the enemy.
			m_BonePoseCollector = new BonePoseCollector(Animator,
				                                    BonePoseModelType.OILRIG_BOSS);
			
			this.Health = 4000;
			this.MaxHealth = 4000;
			this.PointsWhenKilled = 2000;
			this.m_WaitingTimeBetweenShots = 1.0f;
			// With Scale 3, minigun bullets get scale 1.5 and canon bullets 3 in GetNewBullet, and
			// the flame offsets in Draw triple.
			Scale = 3.0f;
			
			this.BoneAudioEmitter = "b_reactor_main";
			// Vertical physics is off, and Update moves Position.Y directly to bob.
			this.m_Physics.DisableVertically();
			
			// Load needed shader textures.
			LoadShaderTextures(shader);
			
			// Only the barrel loop keeps its default looping flag, so its AnimationEnded runs once
			// per pass; every controller starts disabled until a handler or Reload enables it.
			m_AnimationShooting = new AnimationController(GameObject.Game,
			                   Animator.Animations["shooting"]);
			m_AnimationShooting.AnimationEnded += m_AnimationShooting_AnimationEnded;
			m_AnimationShooting.Enabled = false;
			
			m_AnimationStartShootingSequence = new AnimationController(GameObject.Game,
			                   Animator.Animations["start_shooting_sequence"]);
			m_AnimationStartShootingSequence.IsLooping = false;
			m_AnimationStartShootingSequence.AnimationEnded += m_AnimationStartShootingSequence_AnimationEnded;
			m_AnimationStartShootingSequence.Enabled = false;
			
			m_AnimationEndShootingSequence = new AnimationController(GameObject.Game,
			                   Animator.Animations["end_shooting_sequence"]);
			m_AnimationEndShootingSequence.IsLooping = false;
			m_AnimationEndShootingSequence.AnimationEnded += m_AnimationEndShootingSequence_AnimationEnded;
			m_AnimationEndShootingSequence.Enabled = false;
			
			m_AnimationCanonShot = new AnimationController(GameObject.Game,
			                   Animator.Animations["canon_shot"]);
			m_AnimationCanonShot.IsLooping = false;
			m_AnimationCanonShot.AnimationEnded += m_AnimationCanonShot_AnimationEnded;
			m_AnimationCanonShot.Enabled = false;
			
			m_AnimationEndCanonSequence = new AnimationController(GameObject.Game,
			                   Animator.Animations["end_canon_sequence"]);
			m_AnimationEndCanonSequence.IsLooping = false;
			m_AnimationEndCanonSequence.AnimationEnded += m_AnimationEndCanonSequence_AnimationEnded;
			m_AnimationEndCanonSequence.Enabled = false;
			
			m_AnimationCanonToGun = new AnimationController(GameObject.Game,
			                   Animator.Animations["canon_to_gun"]);
			m_AnimationCanonToGun.IsLooping = false;
			m_AnimationCanonToGun.AnimationEnded += m_AnimationCanonToGun_AnimationEnded;
			m_AnimationCanonToGun.Enabled = false;
			
			m_AnimationGunToCanon = new AnimationController(GameObject.Game,
			                   Animator.Animations["gun_to_canon"]);
			m_AnimationGunToCanon.IsLooping = false;
			m_AnimationGunToCanon.AnimationEnded += m_AnimationGunToCanon_AnimationEnded;
			m_AnimationGunToCanon.Enabled = false;
		}

		/// <summary>
		/// The end of the gun-to-canon transition starts the first canon shot directly, because
		/// Reload is blocked by the switching flag.
		/// </summary>
		void m_AnimationGunToCanon_AnimationEnded(object sender, EventArgs e)
		{
			m_AnimationGunToCanon.Enabled = false;
			
			// Rewinding to 0 before enabling makes the reused controller play from its first frame
			// every time.
			m_AnimationCanonShot.ElapsedTime = 0;
			m_AnimationCanonShot.Enabled = true;
			Animator.RunController(m_AnimationCanonShot);
		}

		/// <summary>
		/// The end of the canon-to-gun transition raises the minigun arm directly, skipping Reload
		/// for the same reason.
		/// </summary>
		void m_AnimationCanonToGun_AnimationEnded(object sender, EventArgs e)
		{
			m_AnimationCanonToGun.Enabled = false;
			
			m_AnimationStartShootingSequence.ElapsedTime = 0;
			m_AnimationStartShootingSequence.Enabled = true;
			Animator.RunController(m_AnimationStartShootingSequence);
		}

		/// <summary>
		/// The shot is counted and fired as the end sequence begins; that sequence's end then runs
		/// the mode check.
		/// </summary>
		void m_AnimationCanonShot_AnimationEnded(object sender, EventArgs e)
		{
			m_AnimationCanonShot.Enabled = false;
			
			m_AnimationEndCanonSequence.ElapsedTime = 0;
			m_AnimationEndCanonSequence.Enabled = true;
			Animator.RunController(m_AnimationEndCanonSequence);
			m_NumberTimesAttackUsed++;
			
			Fire();
		}

		/// <summary>
		/// After the third canon shot (count 3) the boss switches to MINIGUN, and after three full
		/// bursts (10 + 10 + 10 = 30 passes) it switches back to CANON. A switch resets the count,
		/// starts the transition and sets the flag so Reload is skipped; otherwise the flag stays
		/// false and the next Reload repeats the same attack.
		/// </summary>
		void CheckNumberTimesAttacked()
		{
			m_IsSwitchingAttackMode = false;
			
			if(m_CurrentAttack == OilRigBossAttack.CANON)
			{
				if(m_NumberTimesAttackUsed >= 3)
				{
					m_CurrentAttack = OilRigBossAttack.MINIGUN;
					m_NumberTimesAttackUsed = 0;
					
					m_AnimationCanonToGun.ElapsedTime = 0;
					m_AnimationCanonToGun.Enabled = true;
					Animator.RunController(m_AnimationCanonToGun);
					
					m_IsSwitchingAttackMode = true;
				}
			}
			else if(m_CurrentAttack == OilRigBossAttack.MINIGUN)
			{
				if(m_NumberTimesAttackUsed >= 30)
				{
					m_CurrentAttack = OilRigBossAttack.CANON;
					m_NumberTimesAttackUsed = 0;
					
					m_AnimationGunToCanon.ElapsedTime = 0;
					m_AnimationGunToCanon.Enabled = true;
					Animator.RunController(m_AnimationGunToCanon);
					
					m_IsSwitchingAttackMode = true;
				}
			}
		}

		/// <summary>
		/// Ends one canon attack by reporting firing finished, then lets CheckNumberTimesAttacked
		/// choose the next step.
		/// </summary>
		void m_AnimationEndCanonSequence_AnimationEnded(object sender, EventArgs e)
		{
			m_AnimationEndCanonSequence.Enabled = false;
			FiringFinished();
			
			CheckNumberTimesAttacked();
		}

		/// <summary>
		/// The raised arm leads straight into the barrel loop.
		/// </summary>
		void m_AnimationStartShootingSequence_AnimationEnded(object sender, EventArgs e)
		{
			m_AnimationStartShootingSequence.Enabled = false;
			
			m_AnimationShooting.ElapsedTime = 0;
			m_AnimationShooting.Enabled = true;
			Animator.RunController(m_AnimationShooting);
		}

		/// <summary>
		/// Runs at the end of each loop of the barrel animation. A shot is fired on every pass,
		/// including the pass that starts the end sequence, so every burst fires 10 shots.
		/// </summary>
		void m_AnimationShooting_AnimationEnded(object sender, EventArgs e)
		{
			m_NumberTimesShot++;
			if(m_NumberTimesShot >= MAX_MINIGUN_NUMBER_TIMES_SHOT)
			{
				m_NumberTimesShot = 0;
				
				// Stop the barrel loop animation.
				m_AnimationShooting.Enabled = false;
				
				// Lower down the minigun barrel.
				m_AnimationEndShootingSequence.ElapsedTime = 0;
				m_AnimationEndShootingSequence.Enabled = true;
				Animator.RunController(m_AnimationEndShootingSequence);
			}
			
			// Every pass is counted, including the last one, so each burst adds 10 here.
			m_NumberTimesAttackUsed++;
			Fire();
		}
		
		/// <summary>
		/// Ends a minigun burst with the same finish as the canon end sequence.
		/// </summary>
		void m_AnimationEndShootingSequence_AnimationEnded(object sender, EventArgs e)
		{
			m_AnimationEndShootingSequence.Enabled = false;
			FiringFinished();
			
			CheckNumberTimesAttacked();
		}
		
		/// <summary>
		/// Loads three fire textures through the shared content manager and binds them to the
		/// shader that the constructor also passes to base.Load.
		/// </summary>
		private static void LoadShaderTextures(Effect shader)
		{
			Texture2D fireBaseTexture = GameObject.Content.Load<Texture2D>("Shaders/FireBase");
			Texture2D fireDistortionTexture = GameObject.Content.Load<Texture2D>("Shaders/FireDistortion");
			Texture2D fireOpacityTexture = GameObject.Content.Load<Texture2D>("Shaders/FireOpacity");
			
			shader.Parameters["FireBaseTexture"].SetValue(fireBaseTexture);
			shader.Parameters["FireDistortionTexture"].SetValue(fireDistortionTexture);
			shader.Parameters["FireOpacityTexture"].SetValue(fireOpacityTexture);
		}
		
		protected override Vector3 GetBulletSpawningPoint ()
		{
			switch(m_CurrentAttack)
			{
				case OilRigBossAttack.MINIGUN:
					// Transforming the origin by the bone's absolute transform times World gives
					// that barrel bone's world position; any other mode yields the world origin.
					return Vector3.Transform(Vector3.Zero, 
						Animator.GetAbsoluteTransform(Animator.BonePoses["b_gun_barrel"].Index) * Animator.World);
				case OilRigBossAttack.CANON:
					return Vector3.Transform(Vector3.Zero, 
						Animator.GetAbsoluteTransform(Animator.BonePoses["b_canon_barrel"].Index) * Animator.World);
				default:
					return Vector3.Zero;
			}
		}
		
		/// <summary>
		/// Starts one attack in the current mode unless a transition is playing, since the
		/// transition's end handler starts that attack itself.
		/// </summary>
		protected override void Reload ()
		{
			if(m_IsSwitchingAttackMode)
				return;
			
			switch(m_CurrentAttack)
			{
				case OilRigBossAttack.MINIGUN:
					m_AnimationStartShootingSequence.ElapsedTime = 0;
					m_AnimationStartShootingSequence.Enabled = true;
					Animator.RunController(m_AnimationStartShootingSequence);
					break;
					
				case OilRigBossAttack.CANON:
					m_AnimationCanonShot.ElapsedTime = 0;
					m_AnimationCanonShot.Enabled = true;
					Animator.RunController(m_AnimationCanonShot);
					break;
			}
		}
		
		public override void Draw (GameTime gameTime, Matrix? view, Matrix? projection)
		{
			base.Draw (gameTime, view, projection);
			
			// Flames are placed from bone transforms, so they are drawn only for the skinned
			// model.
			if(!Skinned)
				return;
			
			// Each flame sits below its reactor bone by an offset scaled by Scale: at Scale 3 the
			// main flame is 1.68 lower and 3.15 by 4.2 in size, and the side flames are 1.26 lower
			// and 1.68 by 2.52.
			Vector3 fireCoord = Vector3.Transform(Vector3.Zero,
			                  Animator.GetAbsoluteTransform(Animator.BonePoses["b_reactor_main"].Index) * Animator.World);
			fireCoord.Y -= 0.56f * this.Scale;
			Billboard.Draw(fireCoord, 1.05f * this.Scale, 1.4f * this.Scale, BillboardRotation.OneEighty,
				TECHNIQUE.FightFireWithFire);
			
			fireCoord = Vector3.Transform(Vector3.Zero,
			                  Animator.GetAbsoluteTransform(Animator.BonePoses["b_aux_reactor_rechts"].Index) * Animator.World);
			fireCoord.Y -= 0.42f * this.Scale;
			Billboard.Draw(fireCoord, 0.56f * this.Scale, 0.84f * this.Scale, BillboardRotation.OneEighty,
				TECHNIQUE.FightFireWithFire);
			
			fireCoord = Vector3.Transform(Vector3.Zero,
			                  Animator.GetAbsoluteTransform(Animator.BonePoses["b_aux_reactor_links"].Index) * Animator.World);
			fireCoord.Y -= 0.42f * this.Scale;
			Billboard.Draw(fireCoord, 0.56f * this.Scale, 0.84f * this.Scale, BillboardRotation.OneEighty,
				TECHNIQUE.FightFireWithFire);
			
			// Alpha blending is left off for whatever draws next.
			GameObject.GraphicsDevice.RenderState.AlphaBlendEnable = false;
		}
		
		public override void Update (GameTime gameTime)
		{
			base.Update (gameTime);
			
			// Bobs between heights 0.9 and 1.1 by 0.005 per Update call, not per second, so a full
			// climb or drop takes about 40 calls; reaching a limit flips m_BounceUp through the
			// else branches.
			if(m_BounceUp && Position.Y < 1.1f)
			{
				Position.Y += 0.005f;
			}
			else
			{
				m_BounceUp = false;
			}
			
			if(Position.Y > 0.9f && m_BounceUp == false)
			{
				Position.Y -= 0.005f;
			}
			else
			{
				m_BounceUp = true;
			}
			
			// On every Update, plays the fire sound at the reactor emitter while active and the
			// boss-down sound otherwise.
			if(m_Active)
			   Sound.BigBossFire(AudioEmitter);
			else 
			   Sound.BigBossIsDown();
		}

        /// <summary>
        /// The hit position is the pelvis bone's world position.
        /// </summary>
        public override Vector3 GetEnemyHitPosition()
        {
			return Vector3.Transform(Vector3.Zero,
			                Animator.GetAbsoluteTransform(Animator.BonePoses["b_pelvis"].Index) * Animator.World);
        }

        protected override Enemy GetNewInstance(Effect shader)
        {
            return new OilRigBoss(shader);
        }

        /// <summary>
        /// All seven controllers are disposed only on explicit disposal, before the base cleanup.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                m_AnimationStartShootingSequence.Dispose();
			    m_AnimationShooting.Dispose();
			    m_AnimationEndShootingSequence.Dispose();
				m_AnimationCanonShot.Dispose();
				m_AnimationEndCanonSequence.Dispose();
				m_AnimationCanonToGun.Dispose();
				m_AnimationGunToCanon.Dispose();
            }

            base.Dispose(disposing);
        }
		
		/// <summary>
		/// Minigun bullets are half the boss's scale and canon bullets full scale; any other mode
		/// returns null.
		/// </summary>
		protected override Bullet GetNewBullet ()
		{
			Bullet b = null;
			switch(m_CurrentAttack)
			{
				case OilRigBossAttack.MINIGUN:
					b = new BulletMinigun();
					b.Scale = Scale / 2.0f;
					break;
				case OilRigBossAttack.CANON:
					b = new BulletBossCanon();
					b.Scale = Scale;
					break;
			};
			
			return b;
		}
		
		/// <summary>
		/// The minigun uses a fixed strength of 1.5; canon and any other mode use the base
		/// strength.
		/// </summary>
		protected override float FireStrength ()
		{
			switch(m_CurrentAttack)
			{
				case OilRigBossAttack.CANON:
					return base.FireStrength ();
				case OilRigBossAttack.MINIGUN:
					return 1.5f;
			}
			
			return base.FireStrength ();
		}
		
		protected override Vector3 GetBulletDirection ()
		{
			return base.GetBulletDirection ();
		}
    }
}
