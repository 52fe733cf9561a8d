/*
 * Shows a menu of four weapon slots beside a spinning preview of the game's weapon, and applies
 * the chosen weapon type when the screen is reset. LoadContent must run first: it stores the
 * graphics device and sprite sheet that the three setup methods read, builds the buttons, info
 * panels and preview rectangle, and records the weapon's original type and animation. Each Update
 * reads keyboard and gamepad presses to move the active slot, highlights only that slot and swaps
 * the preview weapon to the slot's type. Reset either commits a confirmed, unlocked choice or
 * restores the original type, then restores the earlier animation.
 */
using System.Collections.Generic;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Bash.Managers;
using Bash.GameObjects;
using Bash.Utils;
using SpriteSheetRuntime;
using Bash.HeroNS;

namespace Bash.GameScreens
{
	public class WeaponsScreen : GameScreen
	{
		// INIT

		private int m_ButtonSpacingY = 30;
		/// <summary>
		/// These layout values, with m_ButtonSpacingY, are pixels; only m_ButtonOffsetX and
		/// m_ButtonHeigt are multiplied by the scale factors in SetupButtons, so spacing and
		/// vertical offset stay the same at every resolution.
		/// </summary>
		private int m_ButtonOffsetY = 20;
		private int m_ButtonOffsetX = 65;
		private int m_ButtonHeigt = 104;
		

		private Texture2D m_WeaponsMenuTexture;

		private Rectangle m_WeaponInfo;
		private Rectangle m_WeaponFrosterButtonNormalRect;
		private Rectangle m_WeaponFrosterButtonHoverRect;
		private Rectangle m_WeaponInflaminatorButtonNormalRect;
		private Rectangle m_WeaponInflaminatorButtonHoverRect;
		private Rectangle m_WeaponBiobubblerButtonNormalRect;
		private Rectangle m_WeaponBiobubblerButtonHoverRect;
		private Rectangle m_WeaponPulsatorButtonNormalRect;
		private Rectangle m_WeaponPulsatorButtonHoverRect;
		private Rectangle m_WeaponEmptyButtonHoverRect;
		private Rectangle m_WeaponEmptyButtonNormalRect;
		private Rectangle m_WeaponInfoRect;
		private Rectangle m_RotatingWeaponRect;

		/// <summary>
		/// Weapon from Main.GetWeapon(); this screen changes its type, position, rotation and
		/// animation for the preview.
		/// </summary>
		private Weapon m_Weapon;

		/// <summary>
		/// Captured in SetupWeaponModel so Reset can put the animation back.
		/// </summary>
		private WeaponAnimation m_PrevAnimation;
		private RenderTarget2D m_RenderTarget;
		private Texture2D m_RotatingWeaponsTexture;

		/// <summary>
		/// Index is the slot, 0 at the top to 3 at the bottom; ActionIndices and m_WeaponInfos use
		/// the same indices.
		/// </summary>
		private List<ScreenButton> m_MenuButtons;

		private WeaponType m_CurrentWeaponType;
		/// <summary>
		/// Type the weapon had on entry; Reset falls back to it when no unlocked slot was
		/// confirmed.
		/// </summary>
		private WeaponType m_OriginalWeaponType;

		private List<Rectangle> m_WeaponInfos;

		/// <summary>
		/// Set by Enter or the A button and read by Reset to decide whether to commit the choice.
		/// </summary>
		private bool m_ChangeWeapon;
		/// <summary>
		/// Stays within 0..3 because it is only assigned from ActionIndices values, and every
		/// button here names a slot in that range.
		/// </summary>
		private int m_CurrentActiveItem;

		public override void LoadContent(ContentManager content, GraphicsDevice graphicsDevice, Effect shader, GAMESCREENTYPE quitScreenType)
		{
			m_GraphicsDevice = graphicsDevice;
			m_WeaponsMenuTexture = content.Load<Texture2D>("Screens/menu-weapons");
			m_SpriteSheet = content.Load<SpriteSheet>("Screens/SpriteSheet");
			m_ScreenType = GAMESCREENTYPE.WEAPONS;
			m_QuitScreenType = quitScreenType;
			// The weapon preview is rendered into this 512x512 target and then stretched to
			// m_RotatingWeaponRect.
			m_RenderTarget = RenderTargetHelper.CreateRenderTarget(m_GraphicsDevice, 512, 512);

			// The setup methods read m_SpriteSheet and m_GraphicsDevice, so both must be assigned
			// first.
			SetupButtons();
			SetupInfos();
			SetupWeaponModel();
		}

		private void SetupButtons()
		{
			m_MenuButtons = new List<ScreenButton>();

			m_WeaponFrosterButtonNormalRect = m_SpriteSheet.SourceRectangle("menu-weapons-froster-normal");
			m_WeaponFrosterButtonHoverRect = m_SpriteSheet.SourceRectangle("menu-weapons-froster-hover");
			m_WeaponInflaminatorButtonNormalRect = m_SpriteSheet.SourceRectangle("menu-weapons-inflaminator-normal");
			m_WeaponInflaminatorButtonHoverRect = m_SpriteSheet.SourceRectangle("menu-weapons-inflaminator-hover");
			m_WeaponBiobubblerButtonNormalRect = m_SpriteSheet.SourceRectangle("menu-weapons-biobubbler-normal");
			m_WeaponBiobubblerButtonHoverRect = m_SpriteSheet.SourceRectangle("menu-weapons-biobubbler-hover");
			m_WeaponPulsatorButtonNormalRect = m_SpriteSheet.SourceRectangle("menu-weapons-pulsator-normal");
			m_WeaponPulsatorButtonHoverRect = m_SpriteSheet.SourceRectangle("menu-weapons-pulsator-hover");
			m_WeaponEmptyButtonNormalRect = m_SpriteSheet.SourceRectangle("menu-weapons-empty-normal");
			m_WeaponEmptyButtonHoverRect = m_SpriteSheet.SourceRectangle("menu-weapons-empty-hover");

			// Slot 0 sits two button heights plus two spacings above the vertical centre. Slots 1
			// and 2 sit one height and zero heights above it, and slot 3 sits one height plus
			// spacing below it.
			ScreenButton b = new ScreenButton(m_SpriteSheet.Texture, m_WeaponFrosterButtonNormalRect, m_WeaponFrosterButtonHoverRect, GAMESCREENTYPE.PAUSE, (int)(m_ButtonOffsetX * Main.SCALE_FACTOR_WIDTH), ((m_GraphicsDevice.Viewport.Height / 2) - (int)(m_ButtonHeigt * 2 * Main.SCALE_FACTOR_HEIGHT) - 2 * m_ButtonSpacingY -  m_ButtonOffsetY));
			// Down steps 0→1→2→3→0 and Up goes the reverse way, so the selection wraps at both
			// ends.
			b.ActionIndices.Up = 3;
			b.ActionIndices.Down = 1;
			b.CustomAttribute = WeaponType.FROSTER;
			m_MenuButtons.Add(b);

			// A locked slot gets the empty sprite, screen type WEAPONS and CustomAttribute NONE;
			// Reset treats NONE as no choice.
			if (Main.GetWeapon().InflaminatorEnabled)
			{
				b = new ScreenButton(m_SpriteSheet.Texture, m_WeaponInflaminatorButtonNormalRect, m_WeaponInflaminatorButtonHoverRect, GAMESCREENTYPE.PAUSE, (int)(m_ButtonOffsetX * Main.SCALE_FACTOR_WIDTH), ((m_GraphicsDevice.Viewport.Height / 2) - (int)(m_ButtonHeigt * Main.SCALE_FACTOR_HEIGHT) - m_ButtonSpacingY - m_ButtonOffsetY));
				b.ActionIndices.Up = 0;
				b.ActionIndices.Down = 2;
				b.CustomAttribute = WeaponType.INFLAMINATOR;
				m_MenuButtons.Add(b);
			}
			else
			{
				b = new ScreenButton(m_SpriteSheet.Texture, m_WeaponEmptyButtonNormalRect, m_WeaponEmptyButtonHoverRect, GAMESCREENTYPE.WEAPONS, (int)(m_ButtonOffsetX * Main.SCALE_FACTOR_WIDTH), ((m_GraphicsDevice.Viewport.Height / 2) - (int)(m_ButtonHeigt * Main.SCALE_FACTOR_HEIGHT) - m_ButtonSpacingY - m_ButtonOffsetY));
				b.ActionIndices.Up = 0;
				b.ActionIndices.Down = 2;
				b.CustomAttribute = WeaponType.NONE;
				m_MenuButtons.Add(b);
			}

			if (Main.GetWeapon().BiobubblerEnabled)
			{
				b = new ScreenButton(m_SpriteSheet.Texture, m_WeaponBiobubblerButtonNormalRect, m_WeaponBiobubblerButtonHoverRect, GAMESCREENTYPE.PAUSE, (int)(m_ButtonOffsetX * Main.SCALE_FACTOR_WIDTH), ((m_GraphicsDevice.Viewport.Height / 2) - m_ButtonOffsetY));
				b.ActionIndices.Up = 1;
				b.ActionIndices.Down = 3;
				b.CustomAttribute = WeaponType.BIOBUBBLER;
				m_MenuButtons.Add(b);
			}
			else
			{
				b = new ScreenButton(m_SpriteSheet.Texture, m_WeaponEmptyButtonNormalRect, m_WeaponEmptyButtonHoverRect, GAMESCREENTYPE.WEAPONS, (int)(m_ButtonOffsetX * Main.SCALE_FACTOR_WIDTH), ((m_GraphicsDevice.Viewport.Height / 2) - m_ButtonOffsetY));
				b.ActionIndices.Up = 1;
				b.ActionIndices.Down = 3;
				b.CustomAttribute = WeaponType.NONE;
				m_MenuButtons.Add(b);
			}

			b = new ScreenButton(m_SpriteSheet.Texture, m_WeaponPulsatorButtonNormalRect, m_WeaponPulsatorButtonHoverRect, GAMESCREENTYPE.PAUSE, (int)(m_ButtonOffsetX * Main.SCALE_FACTOR_WIDTH), ((m_GraphicsDevice.Viewport.Height / 2) + (int)(m_ButtonHeigt * Main.SCALE_FACTOR_HEIGHT) + m_ButtonSpacingY - m_ButtonOffsetY));
			b.ActionIndices.Up = 2;
			b.ActionIndices.Down = 0;
			b.CustomAttribute = WeaponType.PULSATOR;
			m_MenuButtons.Add(b);

			// Highlights the starting slot so it is marked even before the first Update.
			m_MenuButtons[m_CurrentActiveItem].SetHovered(true);
		}

		private void SetupInfos()
		{
			m_WeaponInfos = new List<Rectangle>();

			m_WeaponInfo = m_SpriteSheet.SourceRectangle("menu-weapons-froster-info");
			m_WeaponInfos.Add(m_WeaponInfo);
			m_WeaponInfo = m_SpriteSheet.SourceRectangle("menu-weapons-inflaminator-info");
			m_WeaponInfos.Add(m_WeaponInfo);
			m_WeaponInfo = m_SpriteSheet.SourceRectangle("menu-weapons-biobubbler-info");
			m_WeaponInfos.Add(m_WeaponInfo);
			m_WeaponInfo = m_SpriteSheet.SourceRectangle("menu-weapons-pulsator-info");
			m_WeaponInfos.Add(m_WeaponInfo);

			// The panel's right edge sits at the horizontal centre and it is centred vertically,
			// sized from the first info sprite for all four. Example: width 1280, a 400-pixel-wide
			// sprite at scale 1 gives x = 640-400 = 240.
			m_WeaponInfoRect = new Rectangle(m_GraphicsDevice.Viewport.Width / 2 - (int)(m_WeaponInfos[0].Width * Main.SCALE_FACTOR_WIDTH), (m_GraphicsDevice.Viewport.Height / 2 - (int)((m_WeaponInfos[0].Height / 2) * Main.SCALE_FACTOR_HEIGHT)), (int)(m_WeaponInfos[0].Width * Main.SCALE_FACTOR_WIDTH), (int)(m_WeaponInfos[0].Height * Main.SCALE_FACTOR_HEIGHT));
		}

		private void SetupWeaponModel()
		{
			m_Weapon = Main.GetWeapon();
			m_PrevAnimation = m_Weapon.CurrentAnimation;
			m_OriginalWeaponType = m_Weapon.WeaponType;
			// Placed at the origin for the render into m_RenderTarget in Draw.
			m_Weapon.Position = Vector3.Zero;
			m_Weapon.CurrentAnimation = WeaponAnimation.GAMESCREEN;

			// Left edge at the horizontal centre. Height/2 is integer-divided before the 0.3
			// factor, so 720 gives 360*0.3 = 108 at scale 1.
			m_RotatingWeaponRect = new Rectangle(m_GraphicsDevice.Viewport.Width / 2, (int)(m_GraphicsDevice.Viewport.Height / 2 * 0.3 * Main.SCALE_FACTOR_HEIGHT), (int)(550 * Main.SCALE_FACTOR_WIDTH), (int)(550 * Main.SCALE_FACTOR_HEIGHT));
		}

		// UPDATE

		public override void Update(GameTime gameTime)
		{
			CheckKeyboard();
			CheckGamePad();

			// Adds milliseconds as thousandths: a 16 ms frame adds 0.016, about one unit of
			// rotation per second.
			m_Weapon.Rotation.Y += gameTime.ElapsedGameTime.Milliseconds / 1000f;

			// All highlights are cleared first so only the active slot stays highlighted after
			// navigation.
			foreach (ScreenButton button in m_MenuButtons)
				button.SetHovered(false);

			m_MenuButtons[m_CurrentActiveItem].SetHovered(true);

			// PAUSE for an unlocked slot, WEAPONS for a locked one.
			m_NextScreenType = m_MenuButtons[m_CurrentActiveItem].GetScreenType();

			// Swaps the type only when the slot changes, so the GAMESCREEN animation is not
			// restarted every frame; a locked slot previews NONE.
			if (m_CurrentWeaponType != (WeaponType)m_MenuButtons[m_CurrentActiveItem].CustomAttribute)
			{
				m_CurrentWeaponType = (WeaponType)m_MenuButtons[m_CurrentActiveItem].CustomAttribute;
				m_Weapon.WeaponType = m_CurrentWeaponType;
				m_Weapon.CurrentAnimation = WeaponAnimation.GAMESCREEN;
			}
		}

		private void CheckKeyboard()
		{
			KeyboardState ks = Keyboard.GetState();

			// Compares with GameScreenManager's previous state so a held key moves the selection
			// only once.
			if (ks.IsKeyDown(Keys.Down) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Down))
				if (m_MenuButtons[m_CurrentActiveItem].ActionIndices.Down != -1)
				{
					Sound.MenuClick();
					m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Down;
				}
			if (ks.IsKeyDown(Keys.Up) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Up))
				if (m_MenuButtons[m_CurrentActiveItem].ActionIndices.Up != -1)
				{
					Sound.MenuClick();
					m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Up;
				}

			// Confirms even on a locked slot; Reset then keeps the original type.
			if (ks.IsKeyDown(Keys.Enter) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Enter))
			{
				m_ChangeWeapon = true;
				GameScreenManager.ShowScreen(GAMESCREENTYPE.NONE);
			}
		}

		private void CheckGamePad()
		{
			GamePadState gps = GamePad.GetState(PlayerIndex.One);

			// The stick counts only when it crosses -0.5 between frames: going from -0.3 to -0.7
			// moves once, and staying at -0.7 does not move again.
			if ((gps.IsButtonDown(Buttons.DPadDown) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadDown)) || (gps.ThumbSticks.Left.Y < -0.5f && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.Y > -0.5f))
				if (m_MenuButtons[m_CurrentActiveItem].ActionIndices.Down != -1)
				{
					Sound.MenuClick();
					m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Down;
				}

			// Same crossing rule upward at +0.5, alongside the D-pad.
			if ((gps.IsButtonDown(Buttons.DPadUp) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadUp)) || (gps.ThumbSticks.Left.Y > 0.5f && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.Y < 0.5f))
				if (m_MenuButtons[m_CurrentActiveItem].ActionIndices.Up != -1)
				{
					Sound.MenuClick();
					m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Up;
				}

			if (gps.IsButtonDown(Buttons.A) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.A))
			{
				m_ChangeWeapon = true;
				GameScreenManager.ShowScreen(GAMESCREENTYPE.NONE);
			}
		}

		// RENDER

		public override void Draw(GameTime gameTime, SpriteBatch batch)
		{
			GameObject gameObject = (GameObject)m_Weapon;
			// The weapon is drawn into the off-screen target first, and its texture is fetched
			// afterwards for the sprite batch.
			RenderTargetHelper.RenderToTexture(gameObject, m_RenderTarget, gameTime, m_GraphicsDevice, Vector3.Zero, new Vector3(0, 0, -2.4f));
			m_RotatingWeaponsTexture = m_RenderTarget.GetTexture();
			// Clears colour to white, depth to 1 and stencil to 0 once the preview has been
			// captured.
			m_GraphicsDevice.Clear(ClearOptions.Target | ClearOptions.DepthBuffer, Color.White, 1.0f, 0);

			batch.Draw(m_WeaponsMenuTexture, new Rectangle(0, 0, m_GraphicsDevice.Viewport.Width, m_GraphicsDevice.Viewport.Height), Color.White);

			// The info panel is drawn only when InflaminatorEnabled is set, and shows the panel
			// for the active slot.
			if (m_Weapon.InflaminatorEnabled)
				batch.Draw(m_SpriteSheet.Texture, m_WeaponInfoRect, m_WeaponInfos[m_CurrentActiveItem], Color.White);

			batch.Draw(m_RotatingWeaponsTexture, m_RotatingWeaponRect, Color.White);

			// Buttons are drawn last, on top of the background, info panel and preview.
			foreach (ScreenButton button in m_MenuButtons)
				button.Draw(batch);
		}

		public override void Reset()
		{
			// Commits the confirmed choice unless it is NONE; otherwise the type from
			// SetupWeaponModel is restored.
			Sound.MenuFadeOut();

			// A confirmed choice of a locked slot keeps the original weapon.
			if (m_ChangeWeapon && (WeaponType)m_MenuButtons[m_CurrentActiveItem].CustomAttribute != WeaponType.NONE)
				m_Weapon.WeaponType = (WeaponType)m_MenuButtons[m_CurrentActiveItem].CustomAttribute;
			else
				m_Weapon.WeaponType = m_OriginalWeaponType;

			// Puts back the animation saved in SetupWeaponModel, replacing the GAMESCREEN preview
			// animation.
			m_Weapon.CurrentAnimation = m_PrevAnimation;
		}

		/// <summary>
		/// Returns true unconditionally.
		/// </summary>
		public override bool IsDone()
		{
			return true;
		}
	}
}
