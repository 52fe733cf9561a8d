/*
 * Builds and runs the OilRig level on top of Level. Initialize loads collision, terrain, water,
 * animated props, enemy groups, hotzones and pickups, then hands the level to
 * OilRigCutSceneActions. Hotzones tie player positions to callbacks that activate enemy groups,
 * open garage doors, launch ELECTRIFY minigames or queue cutscene steps in m_QueueItems, each
 * guarded by m_InCutSceneMode. Every Update swings the bones of m_Kraan and m_Kraan2 and their
 * OOBBs, watches the garage door animations to release enemy groups, and keeps the helicopter
 * sound going; HitTest uses the swung OOBBs to carry the hero along. The kraan state is static and
 * filled by InitBones, so LoadTerrainModels must run before Update or HitTest.
 */
using System;
using System.Collections.Generic;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Xclna.Xna.Animation;
using Bash.Lighting;
using Bash.Enemies;
using Bash.Managers;
using Bash.HeroNS;
using Bash.Minigames;
using Bash.Pickups;
using Bash.CameraNS;
using Bash.GameObjects;
using Bash.HUDNS;
using Bash.Utils;

namespace Bash.Levels
{
	public class OilRig : Level
	{
		
		
		/// <summary>
		/// Angle step in radians per elapsed millisecond, shared by UpdateKranen and
		/// RotateHeroWithKraan so the hero turns exactly as far as the bone each frame. A 16 ms
		/// frame moves 0.0016 rad, so one sweep from -π/4 to π/4 (about 1.571 rad) takes roughly
		/// 15.7 seconds.
		/// </summary>
		private const float KRAAN_MOVING_SPEED = 0.0001f;
		
		
		/// <summary>
		/// Half the side of the water quad: vertices sit at ±4000 on X and Z, so the quad is 8000
		/// units across. Negating this uint gives a long (-4000), which then converts to float for
		/// Vector3.
		/// </summary>
		private const uint WATER_SIZE = 4000;
		
		
		/// <summary>
		/// Y of every water vertex; the plane lies flat at this height.
		/// </summary>
		private const int WATER_HEIGHT = -30;
		
		
		GameObject m_Kraan = null;
		
		
		GameObject m_Kraan2 = null;
		
		
		AnimatedGameObject m_Pomp = null;
		
		
		AnimatedGameObject m_Satelliet = null;

		
		public AnimatedGameObject m_Lift = null;

		
		public AnimatedGameObject m_LiftSchakelaar = null;

		
		public AnimatedGameObject m_KraanSchakelaar = null;

		
		AnimatedGameObject m_GaragePoorten = null;
		
		
		AnimatedGameObject m_Helicopter = null;
		
		
		/// <summary>
		/// Bone of m_Kraan found by name in InitBones; UpdateKranen overwrites its Transform each
		/// frame. Because it is static, every OilRig instance shares it, and the last one to run
		/// InitBones owns it.
		/// </summary>
		static ModelBone m_KraanBone = null;
		
		
		static ModelBone m_Kraan2Bone = null;
		
		
		/// <summary>
		/// Bone transform captured once in InitBones. UpdateKranen multiplies a fresh rotation onto
		/// it each frame, so rotations never pile up on top of each other.
		/// </summary>
		static Matrix m_KraanTransform;
		
		
		static Matrix m_Kraan2Transform;
		
		
		/// <summary>
		/// Current swing angle in radians. UpdateKranen keeps it between -π/4 and π/4, give or take
		/// one frame's step.
		/// </summary>
		static float m_KraanRotation = 0.0f;
		
		
		/// <summary>
		/// Starts at the upper limit π/4, where UpdateKranen gives the OOBB of m_Kraan2 zero
		/// rotation.
		/// </summary>
		static float m_Kraan2Rotation = (float) (Math.PI / 4);
		
		
		/// <summary>
		/// Swing direction: true makes UpdateKranen raise the angle and makes RotateHeroWithKraan
		/// turn the hero by a positive angle; false lowers it.
		/// </summary>
		static bool m_KraanMovingLeft = false;
		
		
		static bool m_Kraan2MovingLeft = false;
		
		
		/// <summary>
		/// m_Kraan2 holds still until ActivateKraan2 sets this, and Reset clears it. HitTest only
		/// carries the hero on m_Kraan2 while it is set.
		/// </summary>
		static bool m_MoveKraan2 = false;
		
		
		/// <summary>
		/// Box over the top of m_Kraan, built in InitBones from fixed corners and the parent bone's
		/// translation. UpdateKranen sets its Rotation each frame, and HitTest turns it into a
		/// frustum.
		/// </summary>
		static OOBB m_KraanBB = null;
		
		
		static OOBB m_Kraan2BB = null;
		
		
		/// <summary>
		/// Rebuilt from the OOBB on every HitTest call that passes the start box check.
		/// </summary>
		static BoundingFrustum m_KraanBF = null;
		
		
		static BoundingFrustum m_Kraan2BF = null;
		
		
		/// <summary>
		/// Coarse box around both kraan models and their swing; HitTest skips all frustum work
		/// while the hero's box doesn't touch it. Its X range of 7.881 to 235.715 spans both OOBBs
		/// (18.503 to 106.659 and 110.649 to 198.804).
		/// </summary>
		static BoundingBox m_KraanBBsStartCollisionDetection;
		
		
		VertexDeclaration m_WaterVertexDecl = null;
		
		
		/// <summary>
		/// Six vertices forming two triangles, already in world coordinates; filled by
		/// LoadExternalModels.
		/// </summary>
		VertexPositionTexture[] m_WaterVertices = null;
		
		
		/// <summary>
		/// Same Effect instance that is passed into Initialize. DrawWater switches its technique to
		/// the water one before drawing.
		/// </summary>
		Effect waterEffect = null;
		
		
		/// <summary>
		/// Looping controller started in LoadAnimatedModels and never stopped here; it is disposed
		/// in Dispose.
		/// </summary>
		AnimationController m_PompWorking = null;
		
		
		AnimationController m_SatellietRotating = null;
		
		
		/// <summary>
		/// The four door controllers are non-looping, and each disables itself when its animation
		/// ends. Enabled is what UpdateGaragepoorten checks.
		/// </summary>
		AnimationController m_GaragePoortenOpenFirstDoor = null;
		
		
		AnimationController m_GaragePoortenCloseFirstDoor = null;
		
		
		AnimationController m_GaragePoortenOpenSecondDoor = null;
		
		
		AnimationController m_GaragePoortenCloseSecondDoor = null;
		
		
		AnimationController m_HelicopterTwirling = null;
		
		
		/// <summary>
		/// Not activated by a hotzone directly: UpdateGaragepoorten activates it once the first
		/// door's opening animation is far enough along.
		/// </summary>
		EnemyGroup m_EnemyGroupGaragepoort1 = null;
		
		
		EnemyGroup m_EnemyGroupGaragepoort2 = null;
		
		
		EnemyGroup m_EnemyGroupBoss = null;
		
		
		/// <summary>
		/// The three m_Eiland2 groups are kept in fields so StartElevatorMinigame can check them
		/// with EnemyGroupManager before loading the minigame.
		/// </summary>
		EnemyGroup m_Eiland2BenedenGroep = null;
		
		
		EnemyGroup m_Eiland2BovenGroep = null;
		
		
		EnemyGroup m_Eiland2BovenDakGroep = null;
		
		
		/// <summary>
		/// Set by the boss cutscenes and by opening the second garage door. UpdateSounds clears it
		/// when the hero is dying or dead, and ResetFromDying clears it too.
		/// </summary>
		bool m_PlayHelicopterSound = false;
		
		
		/// <summary>
		/// Kept so the hotzone can be taken out of m_HotZones once its minigame is won, which stops
		/// the minigame from being offered again.
		/// </summary>
		HotZone m_ElevatorSwitch;
		
		
		HotZone m_KraanSwitch;
		
		
		/// <summary>
		/// Held so ResetFromDying can remove these weapon pickups once the weapon is already
		/// enabled.
		/// </summary>
		Pickup m_InflaminatorPickup;
		
		
		Pickup m_BiobubblerPickup;
		
		#region Initialize
		
		/// <summary>
		/// Order matters: LoadTerrainModels fills the static bone state, and LoadEnemyGroups
		/// assigns Boss, which Update calls IsDead on.
		/// </summary>
		public override void Initialize(ContentManager Content, Effect shader)
		{
			Sun.Position = new Vector3(-200, 320, 200);
			Sun.Lookat = Vector3.Zero;
			
			// Load the collision model
			m_Collision = new GameObject();
			// Collision models are loaded with no shader, unlike the visible models below.
			m_Collision.Load("Models/Levels/OilRig/collision_oilrig", null);
			
			// Load the bullet collision model
			m_BulletCollision = new GameObject();
			m_BulletCollision.Load("Models/Levels/OilRig/bullet_collision_oilrig", null);
			
			// Load the skybox model
			MakeSkyBox(shader, Content.Load<Texture2D>("Models/Levels/OilRig/skybox"));

			LoadTerrainModels(shader);
			LoadExternalModels(shader);
			LoadAnimatedModels(shader);

			LoadEnemyGroups(shader);
			LoadHotZones(shader);
			LoadPickups(shader);
			
			// Runs after every load step, so the level it receives already has its objects,
			// hotzones and Boss in place.
			OilRigCutSceneActions.Init(GraphicsDevice, Game, this);
			
			BackgroundMusic = BackgroundMusicType.OILRIG;
		}

		#endregion

		#region LoadTerrainModels
		
		void LoadTerrainModels(Effect shader)
		{
			// Eleven models go into m_TerrainObjects. Only m_Kraan and m_Kraan2 also stay in
			// fields, because InitBones needs their bones.
			GameObject eiland1 = new GameObject();
			eiland1.Load("Models/Levels/OilRig/eiland1", shader);
			GameObject eiland2 = new GameObject();
			eiland2.Load("Models/Levels/OilRig/eiland2", shader);
			GameObject eiland3 = new GameObject();
			eiland3.Load("Models/Levels/OilRig/eiland3", shader);
			GameObject eiland4 = new GameObject();
			eiland4.Load("Models/Levels/OilRig/eiland4", shader);
			GameObject eiland5 = new GameObject();
			eiland5.Load("Models/Levels/OilRig/eiland5", shader);
			GameObject eiland67 = new GameObject();
			eiland67.Load("Models/Levels/OilRig/eiland6_7", shader);
			GameObject eiland2_containers = new GameObject();
			eiland2_containers.Load("Models/Levels/OilRig/eiland2_containers", shader);
			GameObject eiland5_containers = new GameObject();
			eiland5_containers.Load("Models/Levels/OilRig/eiland5_containers", shader);
			GameObject pilaren = new GameObject();
			pilaren.Load("Models/Levels/OilRig/pilaren", shader);

			m_Kraan = new GameObject();
			m_Kraan.Load("Models/Levels/OilRig/kraan", shader);
			m_Kraan2 = new GameObject();
			m_Kraan2.Load("Models/Levels/OilRig/kraan2", shader);

			m_TerrainObjects.Add(eiland1);
			m_TerrainObjects.Add(eiland2);
			m_TerrainObjects.Add(eiland3);
			m_TerrainObjects.Add(eiland4);
			m_TerrainObjects.Add(eiland5);
			m_TerrainObjects.Add(eiland67);
			m_TerrainObjects.Add(eiland2_containers);
			m_TerrainObjects.Add(eiland5_containers);
			m_TerrainObjects.Add(pilaren);
			m_TerrainObjects.Add(m_Kraan);
			m_TerrainObjects.Add(m_Kraan2);
			
			// Must follow the loading of m_Kraan and m_Kraan2, since it reads bones from their
			// models.
			InitBones();
		}

		#endregion

		#region InitBones
		
		void InitBones()
		{
			// The bone's Transform is read before UpdateKranen has ever rotated it, so
			// m_KraanTransform holds the unrotated pose.
			m_KraanBone = m_Kraan.Model.Bones["eiland-3-kraan-moving-RIGGED"];
			m_KraanTransform = m_KraanBone.Transform;
					
			m_Kraan2Bone = m_Kraan2.Model.Bones["eiland-4-kraan-moving-RIGGED"];
			m_Kraan2Transform = m_Kraan2Bone.Transform;

			Vector3 min = new Vector3(18.503f, 15.400f, -302.543f);
			Vector3 max = new Vector3(106.659f, 24.073f, -306.906f);
			m_KraanBB = new OOBB(min, max, m_KraanBone.Parent.Transform.Translation);

			min = new Vector3(110.649f, 15.400f, -302.122f);
			max = new Vector3(198.804f, 24.073f, -306.486f);			
			m_Kraan2BB = new OOBB(min, max, m_Kraan2Bone.Parent.Transform.Translation);

			m_KraanBBsStartCollisionDetection = new BoundingBox(new Vector3(7.881f, 10.485f, -421.824f), new Vector3(235.715f, 32.409f, -218.526f));
		}

		#endregion

		#region LoadAnimatedModels

		protected override void LoadAnimatedModels(Effect shader)
		{
			#region Load animated models

			// Pomp, satelliet and helicopter each run their first animation clip from load on,
			// through a controller handed to the animator's RunController.
			m_Pomp = new AnimatedGameObject(false);
			m_Pomp.Load("Models/Levels/OilRig/pomp", shader);

			m_PompWorking = new AnimationController(Game, m_Pomp.Animator.Animations[0]);
			m_Pomp.Animator.RunController(m_PompWorking);


			m_Satelliet = new AnimatedGameObject(false);
			m_Satelliet.Load("Models/Levels/OilRig/satelliet", shader);

			m_SatellietRotating = new AnimationController(Game, m_Satelliet.Animator.Animations[0]);
			m_Satelliet.Animator.RunController(m_SatellietRotating);

			m_Lift = new AnimatedGameObject(true);
			m_Lift.Load("Models/Levels/OilRig/lift", shader);

			m_LiftSchakelaar = new AnimatedGameObject(true);
			m_LiftSchakelaar.Load("Models/Levels/OilRig/lift_schakelaar", shader);

			m_KraanSchakelaar = new AnimatedGameObject(true);
			m_KraanSchakelaar.Load("Models/Levels/OilRig/kraan_schakelaar", shader);

			m_GaragePoorten = new AnimatedGameObject(true);
			m_GaragePoorten.Load("Models/Levels/OilRig/garagepoorten", shader);
			// The collector lets the garage doors be driven in parts: OpenFirstDoorGaragepoorten
			// attaches its controller through AnimateLegs, while the second-door controllers go
			// through AnimateArms.
			m_GaragePoorten.BonePoseCollector = new BonePoseCollector(m_GaragePoorten.Animator, BonePoseModelType.GARAGE_POORTEN);

			m_Helicopter = new AnimatedGameObject(true);
			m_Helicopter.Load("Models/Levels/OilRig/helicopter", shader);
			// Names the bone whose position feeds m_Helicopter.AudioEmitter, which UpdateSounds
			// passes to Sound.Helicopter.
			m_Helicopter.BoneAudioEmitter = "b_helicopter_schroef";
			m_GaragePoortenOpenFirstDoor = new AnimationController(Game, m_GaragePoorten.Animator.Animations["open_first_door"]);
			m_GaragePoortenOpenFirstDoor.IsLooping = false;
			m_GaragePoortenOpenFirstDoor.Enabled = false;
			// Each door controller's end handler only sets its own Enabled to false, which is how
			// UpdateGaragepoorten learns the animation is over.
			m_GaragePoortenOpenFirstDoor.AnimationEnded += new EventHandler(m_GaragePoortenOpenFirstDoor_AnimationEnded);
			
			m_GaragePoortenCloseFirstDoor = new AnimationController(Game, m_GaragePoorten.Animator.Animations["close_first_door"]);
			m_GaragePoortenCloseFirstDoor.IsLooping = false;
			m_GaragePoortenCloseFirstDoor.Enabled = false;
			m_GaragePoortenCloseFirstDoor.AnimationEnded += new EventHandler(m_GaragePoortenCloseFirstDoor_AnimationEnded);
			
			m_GaragePoortenOpenSecondDoor = new AnimationController(Game, m_GaragePoorten.Animator.Animations["open_second_door"]);
			m_GaragePoortenOpenSecondDoor.IsLooping = false;
			m_GaragePoortenOpenSecondDoor.Enabled = false;
			m_GaragePoortenOpenSecondDoor.AnimationEnded += new EventHandler(m_GaragePoortenOpenSecondDoor_AnimationEnded);
			
			m_GaragePoortenCloseSecondDoor = new AnimationController(Game, m_GaragePoorten.Animator.Animations["close_second_door"]);
			m_GaragePoortenCloseSecondDoor.IsLooping = false;
			// The only door controller enabled at load. It is attached at once through AnimateArms
			// and disables itself when it ends.
			m_GaragePoortenCloseSecondDoor.Enabled = true;
			m_GaragePoortenCloseSecondDoor.AnimationEnded += new EventHandler(m_GaragePoortenCloseSecondDoor_AnimationEnded);
			m_GaragePoorten.BonePoseCollector.AnimateArms(m_GaragePoortenCloseSecondDoor);
			
			m_HelicopterTwirling = new AnimationController(Game, m_Helicopter.Animator.Animations[0]);
			m_Helicopter.Animator.RunController(m_HelicopterTwirling);
			
			m_AnimatedObjects.Add(m_Pomp);
			m_AnimatedObjects.Add(m_Satelliet);
			m_AnimatedObjects.Add(m_Lift);
			m_AnimatedObjects.Add(m_LiftSchakelaar);
			m_AnimatedObjects.Add(m_KraanSchakelaar);
			m_AnimatedObjects.Add(m_GaragePoorten);
			m_AnimatedObjects.Add(m_Helicopter);

			#endregion
		}
		
		/// <summary>
		/// All four handlers follow one pattern: they clear Enabled so the controller stops
		/// counting as running. ElapsedTime is left as is and is reset when the door is opened
		/// again or on Reset.
		/// </summary>
		void m_GaragePoortenCloseFirstDoor_AnimationEnded(object sender, EventArgs e)
		{
			m_GaragePoortenCloseFirstDoor.Enabled = false;
		}

		void m_GaragePoortenCloseSecondDoor_AnimationEnded(object sender, EventArgs e)
		{
			m_GaragePoortenCloseSecondDoor.Enabled = false;
		}
		
		void m_GaragePoortenOpenSecondDoor_AnimationEnded(object sender, EventArgs e)
		{
			m_GaragePoortenOpenSecondDoor.Enabled = false;
		}
		
		void m_GaragePoortenOpenFirstDoor_AnimationEnded(object sender, EventArgs e)
		{
			m_GaragePoortenOpenFirstDoor.Enabled = false;
		}
		
		#endregion

		#region LoadExternalModels
		
		void LoadExternalModels(Effect shader)
		{	
			// Two triangles over the same square: vertices 0-1-2 and 3-4-5, where 3 and 4 repeat 2
			// and 1, so both triangles share the diagonal from (4000, -4000) to (-4000, 4000) in
			// X,Z. Texture coordinates run 0 to 1 once across the whole quad.
			m_WaterVertices = new VertexPositionTexture[6];
			
			m_WaterVertices[0] 
				= new VertexPositionTexture(new Vector3(-WATER_SIZE, WATER_HEIGHT, -WATER_SIZE), new Vector2(0, 0));
			m_WaterVertices[1] 
				= new VertexPositionTexture(new Vector3(WATER_SIZE, WATER_HEIGHT, -WATER_SIZE), new Vector2(1, 0));
			m_WaterVertices[2] 
				= new VertexPositionTexture(new Vector3(-WATER_SIZE, WATER_HEIGHT, WATER_SIZE), new Vector2(0, 1));
			m_WaterVertices[3] 
				= new VertexPositionTexture(new Vector3(-WATER_SIZE, WATER_HEIGHT, WATER_SIZE), new Vector2(0, 1));
			m_WaterVertices[4] 
				= new VertexPositionTexture(new Vector3(WATER_SIZE, WATER_HEIGHT, -WATER_SIZE), new Vector2(1, 0));
			m_WaterVertices[5] 
				= new VertexPositionTexture(new Vector3(WATER_SIZE, WATER_HEIGHT, WATER_SIZE), new Vector2(1, 1));

			// Disposed in Dispose; DrawWater sets it on the device in every pass.
			m_WaterVertexDecl = new VertexDeclaration(GraphicsDevice, VertexPositionTexture.VertexElements);
			waterEffect = shader;
		}

		#endregion

		#region LoadEnemyGroups
		
		/// <summary>
		/// Each block follows one pattern: an EnemyGroup over a region box, enemies added at fixed
		/// positions, and a HotZone whose callback runs when the hero enters its box. The group
		/// then goes to EnemyGroupManager and the hotzone to m_HotZones. Most callbacks are the
		/// group's own Activate; the two garage groups use the door openers instead.
		/// </summary>
		protected override void LoadEnemyGroups(Effect shader)
		{
			BoundingBox bb;
			
			bb = new BoundingBox(new Vector3(-37.207f, -1.191f, -145.013f), new Vector3(35.676f, 13.928f, -77.463f));
			m_Eiland2BenedenGroep = new EnemyGroup(bb);
			m_Eiland2BenedenGroep.AddEnemy(EnemyType.ENEMY_BOMB, new Vector3(1.801f, 1.123f, -112.828f), shader);
			m_Eiland2BenedenGroep.AddEnemy(EnemyType.ENEMY_GUN, new Vector3(26.869f, 1.123f, -111.346f), shader);
			m_Eiland2BenedenGroep.AddEnemy(EnemyType.ENEMY_BOMB, new Vector3(-14.479f, 1.123f, -115.682f), shader);
			m_Eiland2BenedenGroep.AddEnemy(EnemyType.ENEMY_BOMB, new Vector3(2.941f, 6.125f, -122.179f), shader);			
			m_Eiland2BenedenGroep.AddEnemy(EnemyType.ENEMY_BOMB, new Vector3(-25.003f, 1.123f, -126.904f), shader);
			
			// The trigger box lies outside the group's region (Z -73.180 to -68.725 versus
			// -145.013 to -77.463), so the group wakes before the hero reaches it.
			HotZone hotzone = new HotZone(shader, new BoundingBox(new Vector3(-13.570f, -0.507f, -73.180f), new Vector3(-8.441f, 6.019f, -68.725f)), m_Eiland2BenedenGroep.Activate, true, false);
			
			EnemyGroupManager.Add(m_Eiland2BenedenGroep);
			m_HotZones.Add(hotzone);
			
			
			bb = new BoundingBox(new Vector3(-30.843f, 15.835f, -143.389f), new Vector3(34.298f, 27.691f, -79.086f));
			m_Eiland2BovenGroep = new EnemyGroup(bb);
			m_Eiland2BovenGroep.AddEnemy(EnemyType.ENEMY_GUN, new Vector3(-20.336f, 16.342f, -90.713f), shader);
			m_Eiland2BovenGroep.AddEnemy(EnemyType.ENEMY_BOMB, new Vector3(-33.619f, 17.911f, -110.907f), shader);
			m_Eiland2BovenGroep.AddEnemy(EnemyType.ENEMY_GUN, new Vector3(8.103f, 16.342f, -132.342f), shader);
			
			hotzone = new HotZone(shader, new BoundingBox(new Vector3(10.175f, 7.799f, -124.708f), new Vector3(15.305f, 14.325f, -97.833f)), m_Eiland2BovenGroep.Activate, true, false);
			
			EnemyGroupManager.Add(m_Eiland2BovenGroep);
			m_HotZones.Add(hotzone);
			
			
			bb = new BoundingBox(new Vector3(-9.315f, 20.000f, -146.111f), new Vector3(-1.212f, 27.390f, -138.828f));
			m_Eiland2BovenDakGroep = new EnemyGroup(bb);
			m_Eiland2BovenDakGroep.AddEnemy(EnemyType.ENEMY_BOMB, new Vector3(-6.559f, 23.000f, -142.429f), shader);
			
			hotzone = new HotZone(shader,new BoundingBox(new Vector3(4.656f, 8.526f, -103.734f), new Vector3(9.785f, 15.052f, -97.833f)), m_Eiland2BovenDakGroep.Activate, true, false);
			
			EnemyGroupManager.Add(m_Eiland2BovenDakGroep);
			m_HotZones.Add(hotzone);

			
			bb = new BoundingBox(new Vector3(-15.564f, 14.362f, -334.756f), new Vector3(4.015f, 27.099f, -272.838f));
			EnemyGroup eiland3_boven_garage = new EnemyGroup(bb);
			eiland3_boven_garage.AddEnemy(EnemyType.ENEMY_GUN, new Vector3(-13.530f, 16.568f, -321.400f), shader);
			eiland3_boven_garage.AddEnemy(EnemyType.ENEMY_GUN, new Vector3(-3.124f, 16.568f, -321.400f), shader);
            // Same box as the first SaveZone in LoadHotZones, so entering that save area also
            // activates this group.
            hotzone = new HotZone(shader, new BoundingBox(new Vector3(-19.274f, 15.770f, -282.882f), new Vector3(7.726f, 25, -270.701f)), eiland3_boven_garage.Activate, true, false);
			
			EnemyGroupManager.Add(eiland3_boven_garage);
			m_HotZones.Add(hotzone);
			

			bb = new BoundingBox(new Vector3(253.799f, 15.705f, -473.714f), new Vector3(289.866f, 21.831f, -435.927f));
			EnemyGroup eiland3_kraan = new EnemyGroup(bb);
			eiland3_kraan.AddEnemy(EnemyType.ENEMY_GUN, new Vector3(272.236f, 16.568f, -442.262f), shader);
			eiland3_kraan.AddEnemy(EnemyType.ENEMY_GUN, new Vector3(270.295f, 16.568f, -468.232f), shader);
			eiland3_kraan.AddEnemy(EnemyType.ENEMY_BOMB, new Vector3(277.164f, 16.568f, -446.564f), shader);
			eiland3_kraan.AddEnemy(EnemyType.ENEMY_BOMB, new Vector3(277.942f, 16.568f, -442.262f), shader);
			// Same box as the second SaveZone, so that save area also wakes this group.
			hotzone = new HotZone(shader, new BoundingBox(new Vector3(217.103f, 15.705f, -435.714f), new Vector3(234.404f, 22, -422.906f)), eiland3_kraan.Activate, true, false);
			
			EnemyGroupManager.Add(eiland3_kraan);
			m_HotZones.Add(hotzone);
			
			
			bb = new BoundingBox(new Vector3(227.352f, 15.705f, -514.104f), new Vector3(252.952f, 21.831f, -477.751f));
			EnemyGroup eiland3_kraan_2 = new EnemyGroup(bb);
			eiland3_kraan_2.AddEnemy(EnemyType.ENEMY_GUN, new Vector3(232.996f, 16.568f, -491.136f), shader);
			eiland3_kraan_2.AddEnemy(EnemyType.ENEMY_GUN, new Vector3(237.862f, 16.568f, -490.220f), shader);
			eiland3_kraan_2.AddEnemy(EnemyType.ENEMY_GUN, new Vector3(242.104f, 16.568f, -490.935f), shader);
			hotzone = new HotZone(shader, new BoundingBox(new Vector3(260.007f, 15.705f, -514.918f), new Vector3(268.398f, 21.831f, -502.110f)), eiland3_kraan_2.Activate, true, false);
			
			EnemyGroupManager.Add(eiland3_kraan_2);
			m_HotZones.Add(hotzone);
			
			
			bb = new BoundingBox(new Vector3(193.155f, 15.705f, -514.104f), new Vector3(218.755f, 21.831f, -477.751f));
			EnemyGroup eiland3_kraan_3 = new EnemyGroup(bb);
			eiland3_kraan_3.AddEnemy(EnemyType.ENEMY_BOMB, new Vector3(212.759f, 16.568f, -490.220f), shader);
			eiland3_kraan_3.AddEnemy(EnemyType.ENEMY_BOMB, new Vector3(207.150f, 16.568f, -495.749f), shader);
			eiland3_kraan_3.AddEnemy(EnemyType.ENEMY_BOMB, new Vector3(203.684f, 16.568f, -502.027f), shader);
			eiland3_kraan_3.AddEnemy(EnemyType.ENEMY_BOMB, new Vector3(200.893f, 16.568f, -505.610f), shader);
			hotzone = new HotZone(shader, new BoundingBox(new Vector3(225.365f, 15.705f, -493.441f), new Vector3(252.018f, 21.831f, -485.049f)), eiland3_kraan_3.Activate, true, false);
			
			EnemyGroupManager.Add(eiland3_kraan_3);
			m_HotZones.Add(hotzone);
			
		
			bb = new BoundingBox(new Vector3(153.575f, 15.705f, -548.108f), new Vector3(176.160f, 21.831f, -511.755f));
			EnemyGroup eiland3_kraan_4 = new EnemyGroup(bb);
			eiland3_kraan_4.AddEnemy(EnemyType.ENEMY_BOMB, new Vector3(158.229f, 16.568f, -537.896f), shader);
			eiland3_kraan_4.AddEnemy(EnemyType.ENEMY_BOMB, new Vector3(163.568f, 16.568f, -537.896f), shader);
			hotzone = new HotZone(shader, new BoundingBox(new Vector3(181.189f, 15.705f, -531.644f), new Vector3(192.168f, 21.831f, -510.381f)), eiland3_kraan_4.Activate, true, false);
			
			EnemyGroupManager.Add(eiland3_kraan_4);
			m_HotZones.Add(hotzone);
			
			
			bb = new BoundingBox(new Vector3(169.864f, 15.705f, -571.438f), new Vector3(286.792f, 21.831f, -541.775f));
			m_EnemyGroupGaragepoort1 = new EnemyGroup(bb);
			m_EnemyGroupGaragepoort1.AddEnemy(EnemyType.ENEMY_BOMB, new Vector3(203.752f, 16.568f, -568.627f), shader);
			m_EnemyGroupGaragepoort1.AddEnemy(EnemyType.ENEMY_GUN, new Vector3(206.615f, 16.568f, -568.992f), shader);
			m_EnemyGroupGaragepoort1.AddEnemy(EnemyType.ENEMY_BOMB, new Vector3(209.091f, 16.568f, -568.627f), shader);
			m_EnemyGroupGaragepoort1.AddEnemy(EnemyType.ENEMY_GUN, new Vector3(211.954f, 16.568f, -568.992f), shader);
			
			// This hotzone opens the first garage door rather than activating the group.
			// UpdateGaragepoorten activates m_EnemyGroupGaragepoort1 once the door animation is a
			// fifth done.
			hotzone = new HotZone(shader, new BoundingBox(new Vector3(197.078f, 15.705f, -563.003f), new Vector3(222.187f, 21.831f, -541.507f)), OpenFirstDoorGaragepoorten, true, false);

			EnemyGroupManager.Add(m_EnemyGroupGaragepoort1);
			m_HotZones.Add(hotzone);
			
			
			// Reuses bb from the first garage group, so both groups cover the same region.
			m_EnemyGroupGaragepoort2 = new EnemyGroup(bb);
			m_EnemyGroupGaragepoort2.AddEnemy(EnemyType.ENEMY_BOMB, new Vector3(238.245f, 16.568f, -567.932f), shader);
			m_EnemyGroupGaragepoort2.AddEnemy(EnemyType.ENEMY_GUN, new Vector3(241.107f, 16.568f, -568.297f), shader);
			m_EnemyGroupGaragepoort2.AddEnemy(EnemyType.ENEMY_BOMB, new Vector3(243.584f, 16.568f, -567.932f), shader);
			m_EnemyGroupGaragepoort2.AddEnemy(EnemyType.ENEMY_GUN, new Vector3(246.446f, 16.568f, -568.297f), shader);
			m_EnemyGroupGaragepoort2.AddEnemy(EnemyType.ENEMY_BOMB, new Vector3(248.855f, 16.568f, -567.932f), shader);
			m_EnemyGroupGaragepoort2.AddEnemy(EnemyType.ENEMY_GUN, new Vector3(251.717f, 16.568f, -568.297f), shader);
			
			hotzone = new HotZone(shader, new BoundingBox(new Vector3(231.322f, 15.705f, -562.688f), new Vector3(247.895f, 21.831f, -541.507f)), OpenSecondDoorGaragepoorten, true, false);

			EnemyGroupManager.Add(m_EnemyGroupGaragepoort2);
			m_HotZones.Add(hotzone);
			
			
			bb = new BoundingBox(new Vector3(420.000f, 1.369f, -500), new Vector3(520, 21.369f, -400));
			m_EnemyGroupBoss = new EnemyGroup(bb);
			
			// AddEnemy returns the added enemy. Boss keeps it so Update can check IsDead and
			// EnableBoss can start its animation; it is placed at
			// OilRigCutSceneActions.BOSS_END_POSITION.
			Boss = m_EnemyGroupBoss.AddEnemy(EnemyType.OILRIG_BOSS, OilRigCutSceneActions.BOSS_END_POSITION, shader);
			
			EnemyGroupManager.Add(m_EnemyGroupBoss);
			
			hotzone = new HotZone(shader, new BoundingBox(new Vector3(465.170f, 1.000f, -453.683f), new Vector3(475.170f, 20.000f, -443.683f)), m_EnemyGroupBoss.Activate, true, false);
			
			m_HotZones.Add(hotzone);
		}

		#endregion
		
		#region LoadHotZones
		
		/// <summary>
		/// Holds the zones that run level actions rather than enemy groups: two vendomatic zones,
		/// the two minigame switches kept in fields, two save zones and the boss fight trigger.
		/// </summary>
		protected override void LoadHotZones(Effect shader)
		{
			HotZone hotzone;
            BoundingBox bb;
			
			// Vendomatic x1 hotzone x1

            hotzone = new HotZone(shader, new BoundingBox(new Vector3(5.060f, 15.774f, -307.836f), new Vector3(7.213f, 18.393f, -305.313f)), GameScreenManager.ShowVendomatic, false);
            m_HotZones.Add(hotzone);

            hotzone = new HotZone(shader, new BoundingBox(new Vector3(297.857f, 15.770f, -555.869f), new Vector3(299.857f, 18.422f, -553.869f)), GameScreenManager.ShowVendomatic, false);
            m_HotZones.Add(hotzone);
			
			// Start minigame to enter elevator
            m_ElevatorSwitch = new HotZone(shader, new BoundingBox(new Vector3(-4.527f, 15.633f, -147.640f), new Vector3(-3.151f, 17.125f, -145.661f)), StartElevatorMinigame, false);
            m_HotZones.Add(m_ElevatorSwitch);
			
			// Save hotzone
            bb = new BoundingBox(new Vector3(-19.274f, 15.770f, -282.882f), new Vector3(7.726f, 25, -270.701f));
            Vector3 position = new Vector3(-7.048f, 15.770f, -276.569f);
            // SaveZone gets the box to stand in, Level.SaveGame as its action, and a respawn
            // position with a Y rotation: 0 here and -π/2 for the second one.
            SaveZone saveZone = new SaveZone(shader, bb, Level.SaveGame, position, 0f);
            m_HotZones.Add(saveZone);
			
			// Start minigame to switch on kraan on eiland 2
            m_KraanSwitch = new HotZone(shader, new BoundingBox(new Vector3(216.637f, 15.770f, -318.19f), new Vector3(220.447f, 20.466f, -314.865f)), StartKraanMinigame, false);
            m_HotZones.Add(m_KraanSwitch);
			
			// Save hotzone
            bb = new BoundingBox(new Vector3(217.103f, 15.705f, -435.714f), new Vector3(234.404f, 22, -422.906f));
            position = new Vector3(225.531f, 15.770f, -432.296f);
            saveZone = new SaveZone(shader, bb, Level.SaveGame, position, -(float) Math.PI / 2);
            m_HotZones.Add(saveZone);
			
			// Start Final bossfight
			bb = new BoundingBox(new Vector3(345.772f, 10.373f, -569.378f), new Vector3(362.165f, 22.225f, -527.263f));
            // Entering the box starts the boss cutscene. StartBossFightAnimation ignores the call
            // while a cutscene is already playing.
            hotzone = new HotZone(shader, bb, StartBossFightAnimation, true, false);
            m_HotZones.Add(hotzone);
		}

		#endregion

		#region LoadPickups

		/// <summary>
		/// Only the two weapon pickups are stored in fields, for ResetFromDying; the ammo and
		/// repair pickups go straight to PickupManager.
		/// </summary>
		protected override void LoadPickups(Effect shader)
		{
			PickupManager.AddPickup(new PickupAmmoFroster(new Vector3(-16.440f, 0f, -20.055f), shader));
			PickupManager.AddPickup(new PickupAmmoPulsator(new Vector3(-0.619f, 6f, -98.259f), shader));
			PickupManager.AddPickup(new PickupRepair(new Vector3(-48.512f, 12.034f, -111.925f), shader));
			PickupManager.AddPickup(new PickupRepair(new Vector3(33.903f, 17f, -117.515f), shader));
			PickupManager.AddPickup(new PickupAmmoBiobubbler(new Vector3(42.493f, 0f, -118.356f), shader));
            PickupManager.AddPickup(new PickupAmmoFroster(new Vector3(-25.539f, 2f, -139.771f), shader));
			PickupManager.AddPickup(new PickupAmmoPulsator(new Vector3(-1.144f, 17f, -320.479f), shader));
			PickupManager.AddPickup(new PickupAmmoPulsator(new Vector3(192.833f, 17, -452.424f), shader));
			PickupManager.AddPickup(new PickupRepair(new Vector3(303.595f, 17, -470.495f), shader));
			PickupManager.AddPickup(new PickupAmmoBiobubbler(new Vector3(250.827f, 17, -470.667f), shader));
			PickupManager.AddPickup(new PickupAmmoFlaminator(new Vector3(165.942f, 17, -525.492f), shader));
			PickupManager.AddPickup(new PickupRepair(new Vector3(219.117f, 17, -529.852f), shader));
			m_InflaminatorPickup = new PickupWeaponInflaminator(new Vector3(251.829f, 17f, -323.534f), shader);
			PickupManager.AddPickup(m_InflaminatorPickup);
			m_BiobubblerPickup = new PickupWeaponBiobubbler(new Vector3(-52.961f, 19.067f, -111.743f), shader);
			PickupManager.AddPickup(m_BiobubblerPickup);
		}

		#endregion
		
		#region Start animations
		
		/// <summary>
		/// Called from Update once Boss is dead. The m_InCutSceneMode check stops the same scene
		/// from being queued twice. The steps are appended to m_QueueItems in this order, ending
		/// with SetLevelFinished and the credits.
		/// </summary>
		void StartFinalEndScene()
		{
			if (m_InCutSceneMode) return;
			
			// Set before the cutscene so UpdateSounds keeps the helicopter playing through it.
			m_PlayHelicopterSound = true;
			GoIntoCutSceneMode();
			
			m_QueueItems.Add(new QueueItem(2f, OilRigCutSceneActions.ShakeBoss));
			m_QueueItems.Add(new QueueItem(3f, OilRigCutSceneActions.ExplodeBoss));
			m_QueueItems.Add(new QueueItem(100f, OilRigCutSceneActions.FadeToBlackWithExplodingBoss));

			m_QueueItems.Add(new QueueItem(5, SetLevelFinished));
			
			m_QueueItems.Add(new QueueItem(5, GameScreenManager.ShowCredits));
		}

		
		
		
		
		/// <summary>
		/// Hotzone callback for the boss trigger. It queues the chopper camera steps, shows the
		/// boss, fades out, moves to the final battlefield and closes with EndBigBossScene.
		/// </summary>
		void StartBossFightAnimation(GameTime gameTime)
		{
			if (m_InCutSceneMode) return;
			
			m_PlayHelicopterSound = true;
			GoIntoCutSceneMode();
			
			m_QueueItems.Add(new QueueItem(0.5f, OilRigCutSceneActions.CameraLookAtChopper));
			m_QueueItems.Add(new QueueItem(1.5f, OilRigCutSceneActions.ZoomOutCameraFromChopper));

			m_QueueItems.Add(new QueueItem(100f, OilRigCutSceneActions.ShowBoss));

			m_QueueItems.Add(new QueueItem(100f, OilRigCutSceneActions.FadeToBlack));

			m_QueueItems.Add(new QueueItem(100f, OilRigCutSceneActions.GoToFinalBattleField));

			
			m_QueueItems.Add(new QueueItem(0.1f, OilRigCutSceneActions.EndBigBossScene));
		}

		
		/// <summary>
		/// Only reached through ElevatorMinigameSucceeded. The steps work the elevator switch, move
		/// the hero in, move the elevator and move the hero out, ending with EndElevatorScene.
		/// </summary>
		void StartElevatorAnimation()
		{
			if (m_InCutSceneMode) return;
			
			GoIntoCutSceneMode();

			m_QueueItems.Add(new QueueItem(0.5f, OilRigCutSceneActions.ShowElevatorSwitch));
			m_QueueItems.Add(new QueueItem(1f, OilRigCutSceneActions.ActivateElevatorSwitch));
			m_QueueItems.Add(new QueueItem(1f, OilRigCutSceneActions.ShowElevator));
			m_QueueItems.Add(new QueueItem(1f, OilRigCutSceneActions.OpenFirstDoorElevator));
			m_QueueItems.Add(new QueueItem(100f, OilRigCutSceneActions.MoveHeroIntoElevator));
			m_QueueItems.Add(new QueueItem(1f, OilRigCutSceneActions.CloseFirstDoorElevator));
			m_QueueItems.Add(new QueueItem(100f, OilRigCutSceneActions.MoveElevator));
			m_QueueItems.Add(new QueueItem(1f, OilRigCutSceneActions.OpenSecondDoorElevator));
			m_QueueItems.Add(new QueueItem(100f, OilRigCutSceneActions.MoveHeroOutElevator));
			m_QueueItems.Add(new QueueItem(0.5f, OilRigCutSceneActions.CloseSecondDoorElevator));
			
			m_QueueItems.Add(new QueueItem(0.1f, OilRigCutSceneActions.EndElevatorScene));
		}
		
		
		
		#endregion

		#region Elevator Minigame
		/// <summary>
		/// If EnemyGroupManager.ContaintsOneOff reports true for the three m_Eiland2 groups, the
		/// hero gets a FORGOT_TO_KILL_SOME_ENEMIES message and no minigame loads. The hotzone
		/// stays, so entering it again repeats the check.
		/// </summary>
		void StartElevatorMinigame(GameTime gameTime)
		{
			// Als de hero nog een enemygroup moet doorgaan hiervoor
			if (EnemyGroupManager.ContaintsOneOff(m_Eiland2BenedenGroep, m_Eiland2BovenGroep, m_Eiland2BovenDakGroep))
			{
				HUD.AddInformaticMessage(new InformaticMessage(InformaticMessageType.FORGOT_TO_KILL_SOME_ENEMIES));
				return;
			}
			
			InformaticMessage won = new InformaticMessage(InformaticMessageType.ELEVATOR_WON);
			InformaticMessage lost = new InformaticMessage(InformaticMessageType.ELEVATOR_LOST);
			// Loads the ELECTRIFY minigame with 1 as its second argument, passing the success and
			// failure callbacks and a message for each outcome.
			MinigameManager.Load(MinigameType.ELECTRIFY, 1, ElevatorMinigameSucceeded, ElevatorMinigameFailed, won, lost);
		}

		void ElevatorMinigameSucceeded()
		{
			// Removing the switch before the cutscene means re-entering its box can't load the
			// minigame again.
			m_HotZones.Remove(m_ElevatorSwitch);
			StartElevatorAnimation();
		}

		/// <summary>
		/// Failing leaves m_ElevatorSwitch in m_HotZones, so the hero can try again.
		/// </summary>
		void ElevatorMinigameFailed()
		{
		}
		#endregion

		#region Kraan Minigame
		/// <summary>
		/// Unlike the elevator switch, no enemy group check is made here. It uses the same
		/// ELECTRIFY type, with 2 as the second argument.
		/// </summary>
		void StartKraanMinigame(GameTime gameTime)
		{
			InformaticMessage won = new InformaticMessage(InformaticMessageType.KRAAN_WON);
			InformaticMessage lost = new InformaticMessage(InformaticMessageType.KRAAN_LOST);
			MinigameManager.Load(MinigameType.ELECTRIFY, 2, KraanMinigameSucceeded, KraanMinigameFailed, won, lost);
		}

		void KraanMinigameSucceeded()
		{
			m_HotZones.Remove(m_KraanSwitch);
			StartKraanSwitchAnimation();
		}

		/// <summary>
		/// Failing keeps m_KraanSwitch active for another try.
		/// </summary>
		void KraanMinigameFailed()
		{
		}

		/// <summary>
		/// Runs after the kraan minigame is won. It places the camera at the switch, plays the
		/// switch, moves the hero onto the platform in two parts and ends with EndKraanSwitchScene.
		/// </summary>
		void StartKraanSwitchAnimation()
		{
			if (m_InCutSceneMode) return;
			
			GoIntoCutSceneMode();
			
			m_QueueItems.Add(new QueueItem(0.5f, OilRigCutSceneActions.SetCameraKraanSwitchPosition));
			
			m_QueueItems.Add(new QueueItem(0.5f, OilRigCutSceneActions.ShowKraanSwitch));
			m_QueueItems.Add(new QueueItem(1f, OilRigCutSceneActions.ActivateKraanSwitch));
			
			m_QueueItems.Add(new QueueItem(100f, OilRigCutSceneActions.MoveHeroToKraanPlatformPartOne));
			m_QueueItems.Add(new QueueItem(100f, OilRigCutSceneActions.MoveHeroToKraanPlatformPartTwo));

			m_QueueItems.Add(new QueueItem(0.1f, OilRigCutSceneActions.EndKraanSwitchScene));
		}

		#endregion
		
		/// <summary>
		/// Static, so it can be called without an OilRig reference. It resets both swing angles to
		/// their starting values but leaves the direction flags and m_MoveKraan2 unchanged.
		/// </summary>
		public static void PrepareKranenForActivation()
		{
			m_KraanRotation = 0.0f;
			m_Kraan2Rotation = (float) (Math.PI / 4);
		}
		
		/// <summary>
		/// Calling it again does nothing while m_MoveKraan2 is set. It restarts m_Kraan at 0 and
		/// m_Kraan2 at π/4, with both heading toward -π/4.
		/// </summary>
		public static void ActivateKraan2()
		{
			if (m_MoveKraan2)
				return;
			
			m_MoveKraan2 = true;
			
			m_KraanRotation = 0.0f;
			m_Kraan2Rotation  = (float) (Math.PI / 4);
			
			m_KraanMovingLeft = false;
			m_Kraan2MovingLeft = false;
		}
		
		/// <summary>
		/// base.Update runs first. The kraan, door and sound updates then run every frame, cutscene
		/// or not, while the boss check only happens outside cutscenes.
		/// </summary>
		public override void Update(GameTime gameTime)
		{
			base.Update(gameTime);
		
			UpdateKranen(gameTime);
			UpdateGaragepoorten(gameTime);
			UpdateSounds();
			
			if (m_InCutSceneMode)
			{
				return;
			}
			
			// Check of de boss is verslagen
			if (Boss.IsDead() && !m_IsFinished)
			{
				// Reached on every non-cutscene frame after Boss dies, until m_IsFinished is set.
				// The cutscene check inside StartFinalEndScene stops repeats once the scene has
				// begun.
				StartFinalEndScene();
			}
		
		}
		
		/// <summary>
		/// Activate is called on every frame while an opening door is enabled and past a fifth of
		/// its Duration, not just once. For example, with a Duration of 500, activation starts once
		/// ElapsedTime passes 100 and continues until the end handler disables the controller.
		/// </summary>
		private void UpdateGaragepoorten(GameTime gameTime)
		{
			// Check of deze garagepoort open gaat, als de eerste poort voor de helft open staat, mag er een enemy komen
			if (m_GaragePoortenOpenFirstDoor.Enabled && m_GaragePoortenOpenFirstDoor.ElapsedTime > m_GaragePoortenOpenFirstDoor.Duration / 5f)
				m_EnemyGroupGaragepoort1.Activate(gameTime);
			if (m_GaragePoortenOpenSecondDoor.Enabled && m_GaragePoortenOpenSecondDoor.ElapsedTime > m_GaragePoortenOpenSecondDoor.Duration / 5f)
				m_EnemyGroupGaragepoort2.Activate(gameTime);
			
			
		}
		
		/// <summary>
		/// The death check runs first, so in a frame where the hero is dying the flag is cleared
		/// before it is read and the sound is not restarted. Passing the emitter every frame keeps
		/// the sound at the bone named in BoneAudioEmitter.
		/// </summary>
		void UpdateSounds()
		{
			if (Main.GetHero().IsDying() || Main.GetHero().IsDead())
			{
				m_PlayHelicopterSound = false;
				Sound.StopHelicopter();
			}
			
			if (m_PlayHelicopterSound)
				Sound.Helicopter(m_Helicopter.AudioEmitter);
		}

		#region OilRig Special BoundingBox
		/// <summary>
		/// Decides whether the hero stands on one of the moving kraan tops. Frustums are rebuilt on
		/// each call because UpdateKranen changes the OOBB rotations. A hero fully inside the
		/// m_Kraan frustum wins and returns early; otherwise the m_Kraan2 frustum is tried, and a
		/// hero on neither has the ground cleared and the camera set to EASE_OUT. Outside the start
		/// box, nothing here changes the ground or the camera.
		/// </summary>
		public override void HitTest(GameTime gameTime)
		{
			Hero hero = Main.GetHero();
			
			// Check of de hero in de BJB van de Kraan zit, zo niet, kan de code langsgelaten worden
			if (!m_KraanBBsStartCollisionDetection.Intersects(hero.BoundingBox))
				return;
			
			m_KraanBF = GetBoundingFrustum(m_KraanBB);
			m_Kraan2BF = GetBoundingFrustum(m_Kraan2BB);
			
			// Bovenop Kraan 1
			if (m_KraanBF.Contains(hero.BoundingBox) == ContainmentType.Contains)
			{
				// SetGroundAt is static on Hero; the ground height is the bottom of the OOBB's
				// translated box. Full containment is required: a hero box that only overlaps the
				// frustum counts as off.
				Hero.SetGroundAt(m_KraanBB.TranslatedAABB.Min.Y);
				Camera.CameraMovement = CameraMovement.FOLLOW;
				RotateHeroWithKraan(hero, m_KraanBB, m_KraanMovingLeft, gameTime);
				return;
			}

			// Bovenop Kraan 2
			if (m_Kraan2BF.Contains(hero.BoundingBox) == ContainmentType.Contains)
			{
				Hero.SetGroundAt(m_Kraan2BB.TranslatedAABB.Min.Y);
				Camera.CameraMovement = CameraMovement.FOLLOW;
				// m_Kraan2 only carries the hero while it is swinging. Before ActivateKraan2 it is
				// still ground that doesn't move.
				if (m_MoveKraan2)
				{
					RotateHeroWithKraan(hero, m_Kraan2BB, m_Kraan2MovingLeft, gameTime);
				}
			} else {
				// De hero is niet op de kraan gesprongen
				Hero.SetGroundAt(null);
				Camera.CameraMovement = CameraMovement.EASE_OUT;
			}
		}

		/// <summary>
		/// Turns an OOBB into an orthographic frustum along its long axis. The corners are moved
		/// into world space; nearpoint and farpoint are the midpoints of the bottom edges at the
		/// minimum and maximum X ends (corners 3 and 7, and 2 and 6, in BoundingBox.GetCorners
		/// order), each lifted by 4. A height of 12 centred on that lifted line spans 2 below to 10
		/// above the bottom, and the width is 8. Depth runs from 2.5 behind nearpoint to 92 ahead,
		/// past m_KraanBB's 88.156-unit X span.
		/// </summary>
		static BoundingFrustum GetBoundingFrustum(OOBB oobb)
		{
			Vector3[] corners = oobb.AABB.GetCorners();
			for (int i = 0; i < corners.Length; i++)
				corners[i] = Vector3.Transform(corners[i], oobb.World);
			Vector3 nearpoint = (corners[3] + corners[7]) / 2;
			Vector3 farpoint = (corners[2] + corners[6]) / 2;
			nearpoint.Y += 4;
			farpoint.Y += 4;
			BoundingFrustum bf = new BoundingFrustum(
												
									
									Matrix.CreateLookAt(
													nearpoint,
													farpoint,
													Vector3.Up) * 
									
									Matrix.CreateOrthographic(
														8,
														12, 
														-2.5f,
														92)

				);
			return bf;
		}

		/// <summary>
		/// Carries the hero around the OOBB's RotationPoint by the same angle step UpdateKranen
		/// uses. Writing the pivot into Position and adding toRotationPoint (position minus twice
		/// the pivot) leaves the hero's offset from the pivot. That offset is rotated about Y and
		/// moved back by the pivot; Y is untouched. Example: with the pivot at X 10, the hero at X
		/// 14 and Z 0, toRotationPoint.X is -6, so Position.X becomes 10 - 6 = 4, and after a
		/// 0.0016 rad turn it lands back near X 14.
		/// </summary>
		static void RotateHeroWithKraan(Hero hero, OOBB kraanBB, bool kraanMovingLeft, GameTime gameTime)
		{
			Vector3 toRotationPoint = Vector3.Zero;
			toRotationPoint.X = hero.Position.X - 2 * kraanBB.RotationPoint.X;
			toRotationPoint.Z = hero.Position.Z - 2 * kraanBB.RotationPoint.Z;
			
			Vector3 pointOfRotation = Vector3.Zero;
			pointOfRotation.X = kraanBB.RotationPoint.X;
			pointOfRotation.Z = kraanBB.RotationPoint.Z;
			
			float angle = KRAAN_MOVING_SPEED * gameTime.ElapsedGameTime.Milliseconds * (kraanMovingLeft ? 1 : -1);
			
			Matrix res = Matrix.CreateTranslation(toRotationPoint) * 
						 Matrix.CreateRotationY(angle) *
						 Matrix.CreateTranslation(pointOfRotation);
			
			hero.Position.X = kraanBB.RotationPoint.X;
			hero.Position.Z = kraanBB.RotationPoint.Z;
			
			Vector3.Transform(ref hero.Position, ref res, out hero.Position);
			
			// Turning the hero's facing by the same angle keeps its heading fixed relative to the
			// platform; CalcDirection then runs on the updated rotation.
			hero.Rotation.Y += angle;
			
			hero.CalcDirection();
		}

		/// <summary>
		/// Applies the current angles before advancing them, so bones and OOBBs show the previous
		/// step's values. The bone turns about Z and the OOBB about Y. The OOBB rotation of
		/// m_Kraan2 is offset by -π/4, so at its starting angle of π/4 that OOBB has no rotation.
		/// </summary>
		static void UpdateKranen(GameTime gameTime)
		{
			m_KraanBone.Transform = m_KraanTransform * Matrix.CreateRotationZ(m_KraanRotation);
			m_Kraan2Bone.Transform = m_Kraan2Transform * Matrix.CreateRotationZ(m_Kraan2Rotation);
			
			m_KraanBB.Rotation = Matrix.CreateRotationY(m_KraanRotation);
			m_Kraan2BB.Rotation = Matrix.CreateRotationY(m_Kraan2Rotation - (float) (Math.PI / 4));

			// When the limit is hit, the flag flips and the second if below runs in the same
			// frame, so the angle turns back at once; it can pass a limit by up to one step.
			// Example: at 0.7850 moving left, a 16 ms frame gives 0.7866. On the next frame 0.7866
			// is not below π/4 (about 0.7854), so the flag goes false and the same frame subtracts
			// 0.0016.
			if (m_KraanMovingLeft && m_KraanRotation < (float) (Math.PI / 4))
			{
				m_KraanRotation += KRAAN_MOVING_SPEED * gameTime.ElapsedGameTime.Milliseconds;
			} else if (m_KraanMovingLeft) {
				m_KraanMovingLeft = false;
			}
			
			if (!m_KraanMovingLeft && m_KraanRotation > -(float) (Math.PI / 4))
			{
				m_KraanRotation -= KRAAN_MOVING_SPEED * gameTime.ElapsedGameTime.Milliseconds;
			} else if (!m_KraanMovingLeft) {
				m_KraanMovingLeft = true;
			}
			
			// Same ping-pong for m_Kraan2, but only while m_MoveKraan2 is set. Otherwise its angle
			// stays where ActivateKraan2, Reset or PrepareKranenForActivation left it.
			if (m_MoveKraan2)
			{
				if (m_Kraan2MovingLeft && m_Kraan2Rotation < (float) (Math.PI / 4))
				{
					m_Kraan2Rotation += KRAAN_MOVING_SPEED * gameTime.ElapsedGameTime.Milliseconds;
				} else if (m_Kraan2MovingLeft) {
					m_Kraan2MovingLeft = false;
				}
				
				if (!m_Kraan2MovingLeft && m_Kraan2Rotation > -(float) (Math.PI / 4))
				{
					m_Kraan2Rotation -= KRAAN_MOVING_SPEED * gameTime.ElapsedGameTime.Milliseconds;
				} else if (!m_Kraan2MovingLeft) {
					m_Kraan2MovingLeft = true;
				}
			}
		}
		#endregion

		#region Draw Water
		/// <summary>
		/// The water is skipped in the shadow map pass and drawn before base.Draw, so the rest of
		/// the level is drawn after it.
		/// </summary>
		public override void Draw(GameTime gameTime)
		{
			if (!m_RenderShadowMap)
				DrawWater();
			
			base.Draw(gameTime);
		}

		private void DrawWater()
		{
			// World is identity because the water vertices are already in world coordinates; View
			// and Projection come from the camera.
			waterEffect.CurrentTechnique = waterEffect.Techniques[EffectHelper.GetTechnique(TECHNIQUE.Water)];
			waterEffect.Parameters["World"].SetValue(Matrix.Identity);
			waterEffect.Parameters["Projection"].SetValue(Camera.Projection);
			waterEffect.Parameters["View"].SetValue(Camera.View);
			
			waterEffect.Begin();
			foreach (EffectPass pass in waterEffect.CurrentTechnique.Passes)
			{
				pass.Begin();

				// The vertex declaration is set inside each pass, right before the draw call.
				GraphicsDevice.VertexDeclaration = m_WaterVertexDecl;

				// Six vertices in a TriangleList give 6 / 3 = 2 primitives.
				GraphicsDevice.DrawUserPrimitives<VertexPositionTexture>(PrimitiveType.TriangleList, m_WaterVertices, 0, m_WaterVertices.Length / 3);

				pass.End();
			}
			waterEffect.End();
		}
		#endregion

		#region Events
		
		/// <summary>
		/// Restarts the first door's opening from ElapsedTime 0 and enables it. Enemies are
		/// activated not here but in UpdateGaragepoorten, once the animation is far enough along.
		/// The audio emitter moves to the b_garagepoort_links bone for the garage sound.
		/// </summary>
		void OpenFirstDoorGaragepoorten(GameTime gameTime)
		{
			m_GaragePoortenOpenFirstDoor.ElapsedTime = 0;
			m_GaragePoortenOpenFirstDoor.Enabled = true;
			m_GaragePoorten.BonePoseCollector.AnimateLegs(m_GaragePoortenOpenFirstDoor);
			m_GaragePoorten.BoneAudioEmitter = "b_garagepoort_links";
			Sound.Garage();
		}
		
		/// <summary>
		/// Same as the first door, but it attaches through AnimateArms, uses the
		/// b_garagepoort_rechts bone as emitter, and also turns on m_PlayHelicopterSound.
		/// </summary>
		void OpenSecondDoorGaragepoorten(GameTime gameTime)
		{
			m_GaragePoortenOpenSecondDoor.ElapsedTime = 0;
			m_GaragePoortenOpenSecondDoor.Enabled = true;
			m_GaragePoorten.BonePoseCollector.AnimateArms(m_GaragePoortenOpenSecondDoor);
			m_PlayHelicopterSound = true;
			m_GaragePoorten.BoneAudioEmitter = "b_garagepoort_rechts";
			Sound.Garage();
		}
		
		/// <summary>
		/// Public entry for starting the boss: it activates the boss group and enables Boss's
		/// animation.
		/// </summary>
		public void EnableBoss(GameTime gameTime)
		{
			m_EnemyGroupBoss.Activate(gameTime);
			Boss.EnableAnimation();
		}
		
		#endregion
		
		
		/// <summary>
		/// After base.ResetFromDying, each weapon pickup is removed if that weapon is already
		/// enabled, so the hero isn't offered it twice. The helicopter sound is stopped and its
		/// flag cleared so UpdateSounds doesn't restart it.
		/// </summary>
		public override void ResetFromDying()
		{
			base.ResetFromDying();

			// Verwijder de pickups indien de hero ze al opgenomen heeft
			if (Main.GetWeapon().InflaminatorEnabled)
				PickupManager.Remove(m_InflaminatorPickup);
			if (Main.GetWeapon().BiobubblerEnabled)
				PickupManager.Remove(m_BiobubblerPickup);
			
			Sound.StopHelicopter();
			m_PlayHelicopterSound = false;
		}
		
		/// <summary>
		/// Re-initializes the cutscene actions with this level and clears both weapon flags. It
		/// stops m_Kraan2 and puts it back at π/4, and rewinds all four door controllers to
		/// ElapsedTime 0, disabled, before base.Reset runs. The angle of m_Kraan and both direction
		/// flags are left as they are.
		/// </summary>
		public override void Reset()
		{
			OilRigCutSceneActions.Init(GraphicsDevice, Game, this);

			Main.GetWeapon().InflaminatorEnabled = false;
			Main.GetWeapon().BiobubblerEnabled = false;

			m_MoveKraan2 = false;
			m_Kraan2Rotation = (float) (Math.PI / 4);
			
			m_GaragePoortenCloseFirstDoor.ElapsedTime = 0;
			m_GaragePoortenCloseFirstDoor.Enabled = false;
			
			m_GaragePoortenCloseSecondDoor.ElapsedTime = 0;
			m_GaragePoortenCloseSecondDoor.Enabled = false;
			
			m_GaragePoortenOpenFirstDoor.ElapsedTime = 0;
			m_GaragePoortenOpenFirstDoor.Enabled = false;
			
			m_GaragePoortenOpenSecondDoor.ElapsedTime = 0;
			m_GaragePoortenOpenSecondDoor.Enabled = false;
			
			base.Reset();
		}
		
		#region Dispose
		/// <summary>
		/// Only when disposing: releases the seven animation controllers, the seven animated
		/// objects and the water vertex declaration. The water effect is the shader given to
		/// Initialize and isn't disposed here.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{	
				m_PompWorking.Dispose();
				m_SatellietRotating.Dispose();
				m_GaragePoortenOpenFirstDoor.Dispose();
				m_GaragePoortenCloseFirstDoor.Dispose();
				m_GaragePoortenOpenSecondDoor.Dispose();
				m_GaragePoortenCloseSecondDoor.Dispose();
				m_HelicopterTwirling.Dispose();

				m_Pomp.Dispose();
				m_Satelliet.Dispose();
				m_Lift.Dispose();
				m_LiftSchakelaar.Dispose();
				m_KraanSchakelaar.Dispose();
				m_GaragePoorten.Dispose();
				m_Helicopter.Dispose();
				m_WaterVertexDecl.Dispose();
			}

			base.Dispose(disposing);
		}
		
		#endregion
	}
}
