using System;
using System.Collections.Generic;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Graphics;

using Bash.Utils;
using Bash.GameObjects;
using Bash.Managers;
using Bash.Enemies;
using Bash.HUDNS;
using Bash.HeroNS;

namespace Bash.Levels
{
	/// <summary>
	/// Base class for level loaders. All level loaders must derive from this class.
	/// </summary>
	public abstract class Level : IDisposable
	{
		#region Data fields
		//--- Constants
		public const int MAX_HEIGHT_BLACK_BORDERS = 80;

		//--- Engine references
		public static GraphicsDevice GraphicsDevice;	// Reference to graphics device.
		public static ContentManager Content;			// Reference to content manager.
		public static Game Game;						// Reference to the game object.
		private static SpriteBatch m_SpriteBatch;

		//--- Level data
		protected Vector3 m_LightPos;

		//--- Vertex buffers for collision and static objects
		protected GameObject m_Collision;
		/// <summary>
		/// The skybox is static and shared by all levels. MakeSkyBox must run before the first Draw
		/// or Update.
		/// </summary>
		private static GameObject m_Skybox;
		/// <summary>
		/// Checkpoint data is static, so it survives reloading or replacing the level instance.
		/// </summary>
		private static Vector3 m_LastSavePosition = Vector3.Zero;
		protected List<GameObject> m_TerrainObjects;
		protected List<AnimatedGameObject> m_AnimatedObjects;

		//--- hot zones (events on the level - open a door, start a cut scene, etc.)
		protected List<HotZone> m_HotZones;
		protected List<QueueItem> m_QueueItems;

		protected GameObject m_BulletCollision;
		private bool m_ShowCollisionMesh;
		protected bool m_RenderShadowMap;

		//--- Cut scene variables.
		// All level loading code MUST call SwitchToCutSceneCamera whenever a cut scene is to be displayed.
		protected bool m_InCutSceneMode;
		private int m_BlackBordersHeight;
		private float m_BlackBorderMovementSpeed = 1;
		private Texture2D m_CutSceneBorder;
		private bool m_FadeToBlack;

		private static float m_LastSaveRotation = 0;

		//--- Level data
		protected bool m_IsFinished;

		private BackgroundMusicType m_BackgroundMusic;

		private Enemy m_Boss;
		#endregion

		#region Abstract methods
		//--- Overload this
		public abstract void Initialize(ContentManager Content,  Effect shader);
		public abstract void HitTest(GameTime gameTime);
		#endregion

		#region Protected abstract methods
		//--- Overload this
		protected abstract void LoadEnemyGroups(Effect shader);
		protected abstract void LoadHotZones(Effect shader);
		/// <summary>
		/// Reload all pickup items.
		/// </summary>
		protected abstract void LoadPickups(Effect shader);
		protected abstract void LoadAnimatedModels(Effect shader);
		#endregion

		#region Public properties
		public bool FadeToBlack
		{
			get
			{
				return m_FadeToBlack;
			}
			set
			{
				m_FadeToBlack = value;
			}
		}

		public int BlackBordersHeight
		{
			get
			{
				return m_BlackBordersHeight;
			}
			set
			{
				m_BlackBordersHeight = value;
			}
		}

		public float BlackBorderMovementSpeed
		{
			get
			{
				return m_BlackBorderMovementSpeed;
			}
			set
			{
				m_BlackBorderMovementSpeed = value;
			}
		}

		public static Vector3 LastSavePosition
		{
			get
			{
				return m_LastSavePosition;
			}
			set
			{
				m_LastSavePosition = value;
			}
		}

		public static float LastSaveRotation
		{
			get
			{
				return m_LastSaveRotation;
			}
			set
			{
				m_LastSaveRotation = value;
			}
		}

		public bool IsFinished
		{
			get
			{
				return m_IsFinished;
			}
			set
			{
				m_IsFinished = value;
			}
		}

		public BackgroundMusicType BackgroundMusic
		{
			get
			{
				return m_BackgroundMusic;
			}
			set
			{
				m_BackgroundMusic = value;
			}
		}

		public Enemy Boss
		{
			get
			{
				return m_Boss;
			}
			set
			{
				m_Boss = value;
			}
		}
		#endregion

		#region Constructor
		/// <summary>
		/// Default constructor.
		/// </summary>
		protected Level()
		{
			m_Collision = new GameObject();
			m_TerrainObjects = new List<GameObject>();
			m_AnimatedObjects = new List<AnimatedGameObject>();
			m_HotZones = new List<HotZone>();
			m_QueueItems = new List<QueueItem>();

			// The static Content and GraphicsDevice must be assigned before any level is
			// constructed. The static sprite batch is recreated by each new level.
			m_CutSceneBorder = Content.Load<Texture2D>(@"HUD/cutscene");
			m_SpriteBatch = new SpriteBatch(Level.GraphicsDevice);
		}
		#endregion

		#region Generic level methods

		/// <summary>
		/// Creates an in-memory object for the skybox & loads level textures.
		/// </summary>
		protected static void MakeSkyBox(Effect shader, Texture2D texture)
		{
			m_Skybox = new GameObject();
			m_Skybox.Load(@"Models/Levels/skybox", shader);
			m_Skybox.Technique = TECHNIQUE.Basic;
			m_Skybox.ChangeDiffuseTexture(texture);
			m_Skybox.Scale = 1.35f;
		}

		public GameObject CollisionObject
		{
			get
			{
				return m_Collision;
			}
		}

		/// <summary>
		/// Draws the level.
		/// <param name="gameTime">Game time object give by XNA.</param>
		/// </summary>
		public virtual void Draw(GameTime gameTime)
		{
			if (m_ShowCollisionMesh)
			{
				m_Collision.Draw(gameTime);
			}
			else
			{
				foreach (GameObject go in m_TerrainObjects)
				{
					go.EnableShadowMapRendering(m_RenderShadowMap);
					go.Draw(gameTime);
				}
			}

			foreach (AnimatedGameObject obj in m_AnimatedObjects)
			{
				obj.EnableShadowMapRendering(m_RenderShadowMap);
				obj.Draw(gameTime);
			}

			PickupManager.Draw(gameTime, m_RenderShadowMap);

			// The skybox is left out of the shadow map pass.
			if (!m_RenderShadowMap)
			{
				m_Skybox.Draw(gameTime);
			}

			EnemyGroupManager.Draw(gameTime, m_RenderShadowMap);

			// Disable Alpha Blending
			GraphicsDevice.RenderState.AlphaBlendEnable = false;
		}

		/// <summary>
		/// Draws the hot zones in a level in order to see the borders of these virtual objects.
		/// </summary>
		/// <param name="gameTime">Game time object give by XNA.</param>
		public void DrawHotZones(GameTime gameTime)
		{
			GraphicsDevice.RenderState.AlphaBlendEnable = true;

			foreach (HotZone zone in m_HotZones)
			{
				if (!m_RenderShadowMap)
				{
					zone.Draw(gameTime);
				}
			}

			GraphicsDevice.RenderState.AlphaBlendEnable = false;
		}

		/// <summary>
		/// Updates the level.
		/// <param name="gameTime">Game time object give by XNA.</param>
		/// </summary>
		public virtual void Update(GameTime gameTime)
		{
			// During a cut scene, enemies, hot zones and the HUD are frozen. Animated objects,
			// pickups, the skybox and the bars keep updating.
			if (!m_InCutSceneMode)
			{
				EnemyGroupManager.Update(gameTime);

				foreach (HotZone zone in m_HotZones)
				{
					// Execute is called only while the hero overlaps the zone. The zone is marked
					// for removal only when Execute returns true and the zone can self-destruct.
					if (Main.GetHero().BoundingBox.Intersects(zone.BoundingBox) && zone.Execute(gameTime))
					{
						if (zone.IsCapableOfSelfDestruction())
						{
							zone.ShouldBeRemoved = true;
						}
					}
				}

				// Removal happens after the loop because the list cannot change during foreach.
				m_HotZones.RemoveAll(delegate(HotZone zone)
				{
					return zone.ShouldBeRemoved;
				});

				HUD.Update();
			}

			foreach (AnimatedGameObject obj in m_AnimatedObjects)
			{
				obj.Update(gameTime);
			}

			PickupManager.Update(gameTime);

			// The skybox follows the hero in X and Z only, so the hero never approaches its walls;
			// its height stays fixed.
			m_Skybox.Position.X = Main.GetHero().Position.X;
			m_Skybox.Position.Z = Main.GetHero().Position.Z;

			UpdateCutScene(gameTime);
		}

		public void SwitchCollisionMesh()
		{
			m_ShowCollisionMesh = !m_ShowCollisionMesh;
		}

		public GameObject GetBulletHitMesh()
		{
			return m_BulletCollision;
		}

		public void EnableShadowMapRendering(bool enable)
		{
			m_RenderShadowMap = enable;
		}

		/// <summary>
		/// Transition in into the cut scene mode - through black borders around the screen.
		/// </summary>
		public void GoIntoCutSceneMode()
		{
			m_InCutSceneMode = true;
			// The bars start at 0 so that they slide in.
			m_BlackBordersHeight = 0;
			Main.GetHero().EnablePhysics(false);
		}

		/// <summary>
		/// Transition out of the cut scene mode - through black borders around the screen.
		/// </summary>
		public void GoOutOfCutSceneMode()
		{
			m_InCutSceneMode = false;
			Main.GetHero().EnablePhysics(true);
			Main.GetHero().CalcDirection();
		}

		/// <summary>
		/// Check if we are in cut scene mode.
		/// </summary>
		/// <returns>true if cut scene is active.</returns>
		public bool IsInCutSceneMode()
		{
			return m_InCutSceneMode;
		}

		/// <summary>
		/// Draws black bars around the screen.
        /// This function blocks out the parts of the screen that shouldn't be visible during cutscene playback.
		/// </summary>
		public void DrawBlackBorders()
		{
			if (!m_InCutSceneMode && m_BlackBordersHeight <= 0)
			{
				return;
			}

			int height, width;

			height = Level.GraphicsDevice.Viewport.Height;
			width = Level.GraphicsDevice.Viewport.Width;
			m_SpriteBatch.Begin(SpriteBlendMode.None, SpriteSortMode.Deferred, SaveStateMode.None);
			m_SpriteBatch.Draw(m_CutSceneBorder, new Rectangle(0, 0, width, m_BlackBordersHeight), Color.White);
            m_SpriteBatch.Draw(m_CutSceneBorder, new Rectangle(0, height - m_BlackBordersHeight, width, m_BlackBordersHeight), Color.White);
			m_SpriteBatch.End();

			// SpriteBatch turns the depth buffer off and SaveStateMode.None does not restore it,
			// so it is re-enabled here for 3D drawing.
			Level.GraphicsDevice.RenderState.DepthBufferEnable = true;
		}

		/// <summary>
		/// While in cut scene mode, executes queued event scrips.
		/// </summary>
		/// <param name="gameTime">Game time object.</param>
		private void UpdateCutScene(GameTime gameTime)
		{
			// While FadeToBlack is set the bars keep growing past MAX_HEIGHT_BLACK_BORDERS with no
			// upper limit. Otherwise growth stops once the height reaches 80, and it may
			// overshoot, e.g. 79 + 2 = 81.
			if (m_InCutSceneMode && (m_BlackBordersHeight < MAX_HEIGHT_BLACK_BORDERS || m_FadeToBlack))
			{
				// Each frame the bars move by ceil(ms / 50) steps times the speed, truncated to
				// int. A 16 ms frame gives ceil(0.32) = 1, so at speed 1 the bars reach 80 px in
				// about 80 frames. At speed 0.5 and 1 step, (int)0.5 = 0 and the bars do not move
				// at all.
				m_BlackBordersHeight += (int)(Math.Ceiling(gameTime.ElapsedGameTime.Milliseconds / 50f) * m_BlackBorderMovementSpeed);
			}
			else if ((!m_InCutSceneMode && m_BlackBordersHeight > 0) || (m_InCutSceneMode && !m_FadeToBlack && m_BlackBordersHeight > MAX_HEIGHT_BLACK_BORDERS))
			{
				m_BlackBordersHeight -= (int)(Math.Ceiling(gameTime.ElapsedGameTime.Milliseconds / 50f) * m_BlackBorderMovementSpeed);
			}

			if (!m_InCutSceneMode)
			{
				return;
			}

			// An empty queue ends the cut scene on the next Update. Queue items must be added
			// before that Update runs, or the scene exits at once.
			if (m_QueueItems.Count == 0)
			{
				GoOutOfCutSceneMode();
			}
			else if (!m_QueueItems[0].HasFinished())
			{
				m_QueueItems[0].Execute(gameTime);
			}
			else
			{
				m_QueueItems.RemoveAt(0);
			}
		}

		/// <summary>
		/// Ends the current cut scene - but only if it has fully initialized first.
		/// </summary>
		public void SkipCutScene()
		{
			// Skipping is ignored until the bars have fully slid in.
			if (m_BlackBordersHeight < MAX_HEIGHT_BLACK_BORDERS)
			{
				return;
			}

			// The last item is kept and still runs to completion, so skipping never leaves the
			// queue empty by itself.
			if (m_QueueItems.Count > 1)
			{
				m_QueueItems.RemoveRange(0, m_QueueItems.Count - 1);
			}
		}

		public bool SetLevelFinished(GameTime gameTime)
		{
			m_IsFinished = true;
			// Clearing the fade lets oversized bars shrink back to 80.
			m_FadeToBlack = false;

			return true;
		}

		/// <summary>
		/// Reloads enemy groups and pickups after the player has died.
		/// </summary>
		public virtual void ResetFromDying()
		{
			// Managers are cleared before reloading so that enemies and pickups are not
			// duplicated.
			EnemyGroupManager.Clear();
			LoadEnemyGroups(Main.GetShader());
			PickupManager.Clear();
			LoadPickups(Main.GetShader());
		}


		/// <summary>
		/// Resets the level: reloads hot zones, animated models, enemies and pickups.
		/// </summary>
		public virtual void Reset()
		{
			m_HotZones.Clear();
			LoadHotZones(Main.GetShader());

			m_AnimatedObjects.Clear();
			LoadAnimatedModels(Main.GetShader());

			m_IsFinished = false;

			// Hot zones and animated models are reloaded first; then enemies and pickups are
			// reloaded as after a death.
			ResetFromDying();
		}

		/// <summary>
		/// Stores the current game status - updated only when the player reaches a checkpoint.
		/// </summary>
		/// <param name="gameTime">Game time object.</param>
		/// <param name="spawnPoint">Current location of the player.</param>
		/// <param name="spawnRotation">The player's facing.</param>
		protected static void SaveGame(GameTime gameTime, Vector3 spawnPoint, float spawnRotation)
		{
			LastSavePosition = spawnPoint;
			LastSaveRotation = spawnRotation;

			HeroData.ScrapAmountAtLastSavePoint = HeroData.ScrapAmount;

			InformaticMessage message = new InformaticMessage(InformaticMessageType.SAVE_CHECKPOINT);
			HUD.AddInformaticMessage(message);
		}
		#endregion

		protected virtual void Dispose(bool disposing)
		{
		}

		/// <summary>
		/// Disposes of all memory allocated by the level.
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
}
