/*
 * Shows a full-screen quit confirmation image with a yes and a no button side by side, and lets
 * the arrow keys, d-pad or left stick move the highlight between them. LoadContent loads the
 * textures and builds the buttons, and each Update reads input, follows the active button's
 * Left/Right link, re-applies hover and stores the highlighted button's target screen in
 * m_NextScreenType. Yes targets QUITFORREAL and no targets the type passed to LoadContent. Edge
 * detection compares against GameScreenManager's previous input states, which the manager
 * refreshes only after this screen's Update has run.
 */
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Content;
using System.Collections.Generic;
using Bash.Managers;
using Bash.Utils;

namespace Bash.GameScreens
{
	/// <summary>
	/// This is our quit confirmation screen. It deals with moving between the yes and no buttons.
	/// </summary>
	public class QuitScreen : GameScreen
	{
		/// <summary>
		/// Unscaled pixel gap each button keeps from the horizontal centre; OFFSET_Y lifts both
		/// buttons above the vertical centre. Both are multiplied by Main's scale factors.
		/// </summary>
		private const int OFFSET_X = 10;
		private const int OFFSET_Y = 50;   
		
		// Menu logic n stuff
		private Texture2D m_PauseQuitMenuTexture;
		private Rectangle m_QuitYesButtonNormalRect;
		private Rectangle m_QuitYesButtonHoverRect;
		private Rectangle m_QuitNoButtonNormalRect;
		private Rectangle m_QuitNoButtonHoverRect;

		/// <summary>
		/// ActionIndices values index into this list, with -1 meaning there is no neighbour in that
		/// direction.
		/// </summary>
		private List<ScreenButton> m_MenuButtons;
		private int m_CurrentActiveItem;

		/// <summary>
		/// quitScreenType is where the no button leads and is also the next screen until the first
		/// Update. The sprite sheet and graphics device must be set before SetupButtons, which
		/// reads both.
		/// </summary>
		public override void LoadContent (ContentManager content, GraphicsDevice graphicsDevice, Effect shader, GAMESCREENTYPE quitScreenType)
		{
			m_GraphicsDevice = graphicsDevice;
			m_PauseQuitMenuTexture = content.Load<Texture2D>("Screens/menu-pause-quitmessage");
			m_ScreenType = GAMESCREENTYPE.QUITYESNO;
			m_QuitScreenType = quitScreenType;
			m_NextScreenType = quitScreenType;
            
			m_SpriteSheet = content.Load<SpriteSheetRuntime.SpriteSheet>("Screens/SpriteSheet");
			SetupButtons();
		}

		/// <summary>
		/// Example at 1280x720 with scale 1 and a 200-pixel-wide yes image: yes x = 640 - 200 - 10
		/// = 430, no x = 640 + 10 = 650, both y = 360 - 50 = 310. This leaves a 20-pixel gap
		/// centred on the screen. Each scaled term is truncated separately by its int cast.
		/// </summary>
		protected void SetupButtons()
		{
			m_MenuButtons = new List<ScreenButton>();
					
			m_QuitYesButtonNormalRect = m_SpriteSheet.SourceRectangle("menu-pause-quitmessage-yes-normal");
			m_QuitYesButtonHoverRect = m_SpriteSheet.SourceRectangle("menu-pause-quitmessage-yes-hover");
			
			m_QuitNoButtonNormalRect = m_SpriteSheet.SourceRectangle("menu-pause-quitmessage-no-normal");
			m_QuitNoButtonHoverRect = m_SpriteSheet.SourceRectangle("menu-pause-quitmessage-no-hover");
    
			ScreenButton screenButton = new ScreenButton(m_SpriteSheet.Texture, m_QuitYesButtonNormalRect, m_QuitYesButtonHoverRect,
			                                                  	GAMESCREENTYPE.QUITFORREAL, 
			                                                  	m_GraphicsDevice.Viewport.Width / 2 -
			                                                    (int)(m_QuitYesButtonNormalRect.Width * Main.SCALE_FACTOR_WIDTH) -
			                                                    (int)(OFFSET_X * Main.SCALE_FACTOR_WIDTH),
			                                                    m_GraphicsDevice.Viewport.Height / 2 -
			                                                    (int)(OFFSET_Y * Main.SCALE_FACTOR_HEIGHT));
			// Yes sits at index 0 and points right to no; no, at index 1, points left back to it.
			screenButton.ActionIndices.Right = 1;
			m_MenuButtons.Add(screenButton);
    
			screenButton = new ScreenButton(m_SpriteSheet.Texture, m_QuitNoButtonNormalRect, m_QuitNoButtonHoverRect,
		                                    m_QuitScreenType, 
		                                    m_GraphicsDevice.Viewport.Width / 2 +
		                                    (int)(OFFSET_X  * Main.SCALE_FACTOR_WIDTH),
		                                    m_GraphicsDevice.Viewport.Height / 2 -
		                                    (int)(OFFSET_Y * Main.SCALE_FACTOR_HEIGHT));

			screenButton.ActionIndices.Left = 0;
			m_MenuButtons.Add(screenButton);
			
			// Starting on no means a confirm press before any movement does not quit.
			m_CurrentActiveItem = 1;                                                                   
			m_MenuButtons[m_CurrentActiveItem].SetHovered(true);   
		}

		public override void Update(GameTime gameTime)
		{
			CheckKeyboard();
			CheckGamePad();
		
			// Every hover is cleared and only the active button is set again, so exactly one
			// button is highlighted.
			foreach (ScreenButton button in m_MenuButtons)
			{
				button.SetHovered(false);
			}

			m_MenuButtons[m_CurrentActiveItem].SetHovered(true);
			m_NextScreenType = m_MenuButtons[m_CurrentActiveItem].GetScreenType();
			
		}

		private void CheckKeyboard()
		{
			KeyboardState keyState = Keyboard.GetState();
			// Acts only on the frame the key goes from up to down, so holding the key moves the
			// highlight once.
			if (keyState.IsKeyDown(Keys.Right) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Right))
			{
				if (m_MenuButtons[m_CurrentActiveItem].ActionIndices.Right != -1)
				{
					Sound.MenuClick();
					m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Right;
				}
			}
            
			if (keyState.IsKeyDown(Keys.Left) && GameScreenManager.PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Left))
			{
				if (m_MenuButtons[m_CurrentActiveItem].ActionIndices.Left != -1)
				{
					Sound.MenuClick();
					m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Left;
				}
			}
		}

		private void CheckGamePad()
		{
			GamePadState gamePadState = GamePad.GetState(PlayerIndex.One);
			// && binds tighter than ||. Crossing 0.5 counts as one press: previous X 0.3 and now
			// 0.7 moves the highlight, but the next frame at 0.8 does not, because the previous
			// value 0.7 is not below 0.5.
			if (gamePadState.IsButtonDown(Buttons.DPadRight) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadRight) ||
			    gamePadState.ThumbSticks.Left.X > 0.5f && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.X < 0.5f)
			{
				if (m_MenuButtons[m_CurrentActiveItem].ActionIndices.Right != -1)
				{
					Sound.MenuClick();
					m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Right;
				}
			}
            
			if (gamePadState.IsButtonDown(Buttons.DPadLeft) && GameScreenManager.PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.DPadLeft) ||
			    gamePadState.ThumbSticks.Left.X < -0.5f && GameScreenManager.PREVIOUS_GAMEPAD_STATE.ThumbSticks.Left.X > -0.5f)
			{
				if (m_MenuButtons[m_CurrentActiveItem].ActionIndices.Left != -1)
				{
					Sound.MenuClick();
					m_CurrentActiveItem = m_MenuButtons[m_CurrentActiveItem].ActionIndices.Left;
				}
			}
		}

		public override void Draw (GameTime gameTime, SpriteBatch batch)
		{
			// The quit image is stretched over the whole viewport, and the buttons are drawn over
			// it.
			batch.Draw(m_PauseQuitMenuTexture, new Rectangle(0, 0, m_GraphicsDevice.Viewport.Width, m_GraphicsDevice.Viewport.Height), Color.White);

			foreach (ScreenButton button in m_MenuButtons)
			{
				button.Draw(batch);
			}
		}
		
		/// <summary>
		/// The manager consults IsDone only for the intro screen.
		/// </summary>
		public override bool IsDone() {
			return true;
		}
	}
}
