/*
 * Static controller that keeps a single menu screen over gameplay and decides which screen
 * replaces it. ShowScreen resets the old screen, builds the new one and calls its LoadContent with
 * a screen type chosen from the current state. NONE removes the screen, stops drawing and returns
 * control through Main. Each frame Update runs the current screen, then CheckKeyboard and
 * CheckGamePad, which use the shared PREVIOUS_* states for edge detection. Escape or Start opens
 * pause when nothing is shown, Enter/Space/A follow the screen's next screen, and the screen's
 * quit key or button follows its quit screen. Initialize must run before any other call.
 */
using System;
using Bash.GameScreens;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Bash.Utils;
namespace Bash.Managers
{
	/// <summary>
	/// Handles the state of our gamescreens (mainmenu, quitmessage, loadscreen, and gameplayscreen)
	/// </summary>
	public static class GameScreenManager
	{
		private static GameScreen m_CurrentGameScreen;
		private static GraphicsDevice m_GraphicsDevice;
		private static ContentManager m_Content;
		private static Effect m_Shader;
		/// <summary>
		/// Set by ShowVendomatic and consumed in Update, which opens the screen on a later frame;
		/// every ShowScreen call clears it.
		/// </summary>
		private static bool m_ShowVendomatic = false;
		private static bool m_ShowCredits = false;
		/// <summary>
		/// Picks START over PAUSE as the OPTIONSAPPLY target. Once m_HasQuitStartscreen is set by
		/// opening pause, ShowStartscreenNext forces it false.
		/// </summary>
		private static bool m_ShowStartscreenNext = false;
		private static bool m_HasQuitStartscreen = false;

		/// <summary>
		/// Public so screens can detect presses. These are written only in
		/// CheckKeyboard/CheckGamePad (mouse also in Update), after the current screen's Update.
		/// </summary>
		public static KeyboardState PREVIOUS_KEYBOARD_STATE;
		public static GamePadState PREVIOUS_GAMEPAD_STATE;
		public static MouseState PREVIOUS_MOUSE_STATE;

		/// <summary>
		/// True while a menu screen is up. It gates Draw and the intro/timer checks in Update, and
		/// it blocks Escape/Start from opening pause.
		/// </summary>
		private static bool m_Draw = false;
		/// <summary>
		/// Drawn at the origin behind the screen when set; NONE disposes and clears it.
		/// </summary>
		public static Texture2D m_Background = null;
		/// <summary>
		/// Milliseconds accumulated while drawing. Once above 100, m_TopLevelScreen lets the quit
		/// key or button act; both are reset only when pause opens from Escape/Start.
		/// </summary>
		private static int m_ElapsedTime = 0;

		private static bool m_TopLevelScreen = false;
		private static SpriteBatch m_SpriteBatch;

		public static void Initialize(ContentManager content, GraphicsDevice graphicsDevice, Effect shader)
		{
			m_GraphicsDevice =  graphicsDevice;
			m_Content = content;
			m_Shader = shader;
			PREVIOUS_KEYBOARD_STATE = Keyboard.GetState();
			PREVIOUS_GAMEPAD_STATE = GamePad.GetState(PlayerIndex.One);
			m_SpriteBatch = new SpriteBatch(graphicsDevice);
		}

		/// <summary>
		/// Every call turns drawing on and clears the vendomatic flag; only NONE turns drawing off.
		/// QUITFORREAL keeps the old screen object, and VENDOMATIC replaces it without Reset.
		/// </summary>
		public static void ShowScreen(GAMESCREENTYPE gameScreenType)
		{
			m_Draw = true; 
			m_ShowVendomatic = false;

			switch(gameScreenType)
			{
				case GAMESCREENTYPE.START:
					if(m_CurrentGameScreen != null) 
					{ 
						m_CurrentGameScreen.Reset();
					}
					m_ShowCredits = false;
					m_CurrentGameScreen = new StartScreen();
					m_CurrentGameScreen.LoadContent(m_Content, m_GraphicsDevice, m_Shader, GAMESCREENTYPE.START);
					break;
			
				case GAMESCREENTYPE.PAUSE:
					m_HasQuitStartscreen = true;
					if(m_CurrentGameScreen != null) 
					{ 
						m_CurrentGameScreen.Reset();
					}					
					m_CurrentGameScreen = new PauseScreen();
					// QuitScreen uses its LoadContent argument as the screen its no button returns
					// to; the other screens here receive a type the same way.
					m_CurrentGameScreen.LoadContent(m_Content, m_GraphicsDevice, m_Shader, GAMESCREENTYPE.NONE);
					break;
			
				case GAMESCREENTYPE.WEAPONS:
					if(m_CurrentGameScreen != null)
					{ 
						m_CurrentGameScreen.Reset();
					}
					m_CurrentGameScreen = new WeaponsScreen();
					m_CurrentGameScreen.LoadContent(m_Content, m_GraphicsDevice, m_Shader, GAMESCREENTYPE.PAUSE);
					break;
				

				case GAMESCREENTYPE.NONE:
					if(m_CurrentGameScreen != null) 
					{ 
						m_CurrentGameScreen.Reset();
					}
					m_Draw = false;
					if (m_Background != null)
					{
						m_Background.Dispose();
					}
					m_Background = null;
					m_CurrentGameScreen = null;
					// Hands control back to gameplay after the screen and background are released.
					Main.FromGamescreenToGame();
					break;

				case GAMESCREENTYPE.CREDITS:
					if(m_CurrentGameScreen != null) 
					{ 
						m_CurrentGameScreen.Reset();
					}
					
					m_CurrentGameScreen = new CreditsScreen();
					m_CurrentGameScreen.LoadContent(m_Content, m_GraphicsDevice, m_Shader, GAMESCREENTYPE.START);
				
					m_ShowCredits = true;
					break;

				// Where no leads: START if the current screen is the start screen, NONE (straight
				// back to the game) if no screen was showing, and PAUSE otherwise.
				case GAMESCREENTYPE.QUITYESNO:
					bool startscreenOrNone = false;
					if (m_CurrentGameScreen != null)
					{
						m_CurrentGameScreen.Reset();
					} else
					{
						startscreenOrNone = true;
					}
					
					if (m_CurrentGameScreen != null && m_CurrentGameScreen.GetScreenType() == GAMESCREENTYPE.START)
					{
						m_CurrentGameScreen = new QuitScreen();
						m_CurrentGameScreen.LoadContent(m_Content, m_GraphicsDevice, m_Shader, GAMESCREENTYPE.START);
					} else
					{
						m_CurrentGameScreen = new QuitScreen();
						if (startscreenOrNone)
						{
							m_CurrentGameScreen.LoadContent(m_Content, m_GraphicsDevice, m_Shader, GAMESCREENTYPE.NONE);
						} else
						{
							m_CurrentGameScreen.LoadContent(m_Content, m_GraphicsDevice, m_Shader, GAMESCREENTYPE.PAUSE);
						}
					}
					
					break;

				// The type is read after Reset, but before the screen is replaced, so options
				// returns to START only when opened from the start screen.
				case GAMESCREENTYPE.OPTIONS:
					if(m_CurrentGameScreen != null)
					{ 
						m_CurrentGameScreen.Reset();
					}
					GAMESCREENTYPE loadScreenType;
					if (m_CurrentGameScreen != null && m_CurrentGameScreen.GetScreenType() == GAMESCREENTYPE.START)
					{
						loadScreenType = GAMESCREENTYPE.START;
					} else
					{
						loadScreenType = GAMESCREENTYPE.PAUSE;
					}
					m_CurrentGameScreen = new OptionScreen();
					m_CurrentGameScreen.LoadContent(m_Content, m_GraphicsDevice, m_Shader, loadScreenType);
					break;

				case GAMESCREENTYPE.OPTIONSAPPLY:
					if(m_CurrentGameScreen != null)
					{ 
						m_CurrentGameScreen.Reset();
					}
					m_CurrentGameScreen = new OptionApplyScreen();
					loadScreenType = GAMESCREENTYPE.NONE;
					// The target is START only if ShowStartscreenNext(true) was called since the
					// last switch and pause has never been opened.
					if (m_CurrentGameScreen != null && m_ShowStartscreenNext)
					{
						loadScreenType = GAMESCREENTYPE.START;
					} else
					{
						loadScreenType = GAMESCREENTYPE.PAUSE;
					}
					m_CurrentGameScreen.LoadContent(m_Content, m_GraphicsDevice, m_Shader, loadScreenType);
					// Enter and A become the quit key and button because the Enter/Space/A
					// next-screen path skips OPTIONSAPPLY.
					m_CurrentGameScreen.SetQuitKey(Keys.Enter);
					m_CurrentGameScreen.SetQuitButton(Buttons.A);
					break;
				case GAMESCREENTYPE.INTRO:
					if(m_CurrentGameScreen != null)
					{ 
						m_CurrentGameScreen.Reset();
					}
					m_CurrentGameScreen = new Introscreen();
					m_CurrentGameScreen.LoadContent(m_Content, m_GraphicsDevice, m_Shader, GAMESCREENTYPE.START);
					break;
				case GAMESCREENTYPE.QUITFORREAL:
					if (m_CurrentGameScreen != null)
					{
						m_CurrentGameScreen.Reset();	
					}
                    
					Main.Quit();
					break;
                
				case GAMESCREENTYPE.VENDOMATIC:
					m_CurrentGameScreen = new Vendomatic();
					m_CurrentGameScreen.LoadContent(m_Content, m_GraphicsDevice, m_Shader, GAMESCREENTYPE.NONE);
					m_ShowVendomatic = false;
					break;
			}
			ShowStartscreenNext(false);
		}

		/// <summary>
		/// Sets the flag only when the vendomatic is not already current, so repeated calls do not
		/// rebuild it. It also writes the current screen type to the console.
		/// </summary>
		public static void ShowVendomatic(GameTime gameTime)
		{
			if (m_CurrentGameScreen != null)
			{
				Console.WriteLine(m_CurrentGameScreen.GetScreenType().ToString());
			}
			if (m_CurrentGameScreen == null || m_CurrentGameScreen.GetScreenType() != GAMESCREENTYPE.VENDOMATIC)
			{
				m_ShowVendomatic = true;
				m_Draw = true;
			}
			PREVIOUS_MOUSE_STATE = Mouse.GetState();
		}

		/// <summary>
		/// Always returns true.
		/// </summary>
		public static bool ShowCredits(GameTime gameTime)
		{
			ShowScreen(GAMESCREENTYPE.CREDITS);
			return true;
		}


		/// <summary>
		/// The screen updates before the input checks so it still sees last frame's PREVIOUS_*
		/// states.
		/// </summary>
		public static void Update(GameTime gameTime)
		{
			if (m_CurrentGameScreen != null)
			{
				m_CurrentGameScreen.Update(gameTime);
			}
			CheckKeyboard();
			CheckGamePad();
			// If the current gamescreen is rendering, check for user input (such as ESC pressed)
			if (m_Draw == true) 
			{				
				if(m_ShowVendomatic)
				{
					ShowScreen(GAMESCREENTYPE.VENDOMATIC);
					PREVIOUS_MOUSE_STATE = Mouse.GetState();
					// Returning here skips the intro check and the input timer for this frame.
					return;
				}
				// Only the intro advances by itself when done, once its video has ended. Other
				// screens wait for input.
				if(m_CurrentGameScreen.GetScreenType() == GAMESCREENTYPE.INTRO && 
				        m_CurrentGameScreen.IsDone())
				{					
					ShowScreen(m_CurrentGameScreen.GetNextScreen());
				}
                // We only start accepting keyboards inputs after 100 ms after some screen is diplayed
                m_ElapsedTime += gameTime.ElapsedGameTime.Milliseconds;
                // At about 16 ms per frame the quit key works from roughly the seventh frame,
                // since 7 × 16 = 112.
                if (m_ElapsedTime > 100)
                {
                    m_TopLevelScreen = true;
                }
			}
     
			PREVIOUS_MOUSE_STATE = Mouse.GetState();

		}

		/// <summary>
		/// Every exit path stores the new state into PREVIOUS_KEYBOARD_STATE, so presses are seen
		/// for one frame only.
		/// </summary>
		public static void CheckKeyboard()
		{
			KeyboardState keyState = Keyboard.GetState();
			
			// Escape opens pause only when no menu is drawn and neither the vendomatic nor the
			// credits are pending or showing.
			if (keyState.IsKeyDown(Keys.Escape) && PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Escape) 
			    && IsDrawing() == false && m_ShowVendomatic == false && m_ShowCredits == false)
			{
				ShowScreen(GAMESCREENTYPE.PAUSE);
				PREVIOUS_KEYBOARD_STATE = keyState;
				m_TopLevelScreen = false;
				m_ElapsedTime = 0;
				return;
			} else if (m_CurrentGameScreen != null) 
			{

				if ((keyState.IsKeyDown(Keys.Enter) && PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Enter)) ||
				    (keyState.IsKeyDown(Keys.Space) && PREVIOUS_KEYBOARD_STATE.IsKeyUp(Keys.Space)))
				{
					// Credits, options, options-apply and the vendomatic do not advance on
					// Enter/Space.
					if (!m_ShowCredits && m_CurrentGameScreen.GetScreenType() != GAMESCREENTYPE.OPTIONSAPPLY && 
					    m_CurrentGameScreen.GetScreenType() != GAMESCREENTYPE.OPTIONS && 
					    m_CurrentGameScreen.GetScreenType() != GAMESCREENTYPE.VENDOMATIC)
					{
						PREVIOUS_KEYBOARD_STATE = keyState;
						ShowScreen(m_CurrentGameScreen.GetNextScreen());
						
						return;
					}
				}
				// The quit key needs the 100 ms delay and is ignored on the start screen, on the
				// options screen and during credits.
				if (keyState.IsKeyDown(m_CurrentGameScreen.GetQuitKey()) && 
				    PREVIOUS_KEYBOARD_STATE.IsKeyUp(m_CurrentGameScreen.GetQuitKey()) &&
				    m_TopLevelScreen && m_CurrentGameScreen.GetScreenType() != GAMESCREENTYPE.START
				    && m_CurrentGameScreen.GetScreenType() != GAMESCREENTYPE.OPTIONS
				    && !m_ShowCredits)
				{
					ShowScreen(m_CurrentGameScreen.GetQuitScreen());
					m_ShowVendomatic = false;
					// Null here means the quit screen was NONE and control has gone back to the
					// game.
					if (m_CurrentGameScreen == null)
					{						
						PREVIOUS_KEYBOARD_STATE = keyState;
						return;
					}
					
				}
				if (m_CurrentGameScreen.GetScreenType() == GAMESCREENTYPE.VENDOMATIC || 
				    m_CurrentGameScreen.GetScreenType() == GAMESCREENTYPE.OPTIONS ||
				    m_CurrentGameScreen.GetScreenType() == GAMESCREENTYPE.WEAPONS ||
				    m_CurrentGameScreen.GetScreenType() == GAMESCREENTYPE.OPTIONS)
				{
					PREVIOUS_KEYBOARD_STATE = keyState;
					return;
				}
			}
		      
			PREVIOUS_KEYBOARD_STATE = keyState;
		}

		/// <summary>
		/// Mirrors CheckKeyboard with Start, A and the screen's quit button. The quit branch is an
		/// else-if, so A and quit cannot both act in one frame, and unlike the keyboard path,
		/// options is not excluded from quitting.
		/// </summary>
		public static void CheckGamePad()
		{
			GamePadState gamePadState = GamePad.GetState(PlayerIndex.One);

			if (gamePadState.IsButtonDown(Buttons.Start) && PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.Start) && 
			    IsDrawing() == false && m_ShowVendomatic == false && m_ShowCredits == false)
			{
				ShowScreen(GAMESCREENTYPE.PAUSE);
				PREVIOUS_GAMEPAD_STATE = gamePadState;
				m_TopLevelScreen = false;
				m_ElapsedTime = 0;
				return;
			} else if (m_CurrentGameScreen != null) 
			{
				
				if (gamePadState.IsButtonDown(Buttons.A) && 
				    PREVIOUS_GAMEPAD_STATE.IsButtonUp(Buttons.A) && !m_ShowCredits &&
				    m_CurrentGameScreen.GetScreenType() != GAMESCREENTYPE.OPTIONSAPPLY &&
				    m_CurrentGameScreen.GetScreenType() != GAMESCREENTYPE.OPTIONS && 
				    m_CurrentGameScreen.GetScreenType() != GAMESCREENTYPE.VENDOMATIC)
				{
					GAMESCREENTYPE type = m_CurrentGameScreen.GetNextScreen();
					ShowScreen(type);
					PREVIOUS_GAMEPAD_STATE = gamePadState;
					return;
				} 
				else if (gamePadState.IsButtonDown(m_CurrentGameScreen.GetQuitButton()) && 
				         PREVIOUS_GAMEPAD_STATE.IsButtonUp(m_CurrentGameScreen.GetQuitButton()) &&
				         m_TopLevelScreen && m_CurrentGameScreen.GetScreenType() != GAMESCREENTYPE.START && !m_ShowCredits)
				{
					ShowScreen(m_CurrentGameScreen.GetQuitScreen());
					m_ShowVendomatic = false;
					if (m_CurrentGameScreen == null)
					{
						PREVIOUS_GAMEPAD_STATE = gamePadState;
						return;
					}
				} 
				
				if (m_CurrentGameScreen.GetScreenType() == GAMESCREENTYPE.VENDOMATIC || 
				    m_CurrentGameScreen.GetScreenType() == GAMESCREENTYPE.OPTIONS ||
				    m_CurrentGameScreen.GetScreenType() == GAMESCREENTYPE.WEAPONS)
				{
					PREVIOUS_GAMEPAD_STATE = gamePadState;
					return;
				}
			}
			
			PREVIOUS_GAMEPAD_STATE = gamePadState;
		}

		public static void Draw(GameTime gameTime)
		{
			if (m_Draw == true) 
			{
				// Sorted back to front with alpha blending; the background and the screen share
				// one batch.
				m_SpriteBatch.Begin(SpriteBlendMode.AlphaBlend, SpriteSortMode.BackToFront, SaveStateMode.None);
				if (m_Background != null) 
				{
					m_SpriteBatch.Draw(m_Background, Vector2.Zero, Color.White);
				}

				if(m_CurrentGameScreen != null)
				{
					m_CurrentGameScreen.Draw(gameTime, m_SpriteBatch);
				}
				m_SpriteBatch.End();
				// Turns alpha blending off and the depth buffer on after the batch, ready for the
				// next drawing pass.
				m_GraphicsDevice.RenderState.AlphaBlendEnable = false;
				m_GraphicsDevice.RenderState.DepthBufferEnable = true;
			}
		}
		public static bool IsDrawing()
		{
			return m_Draw;
		}

		/// <summary>
		/// Needs a current screen; after NONE, m_CurrentGameScreen is null.
		/// </summary>
		public static GAMESCREENTYPE GetCurrentScreenType()
		{
			return m_CurrentGameScreen.GetScreenType();
		}

		/// <summary>
		/// Once pause has been opened, this always leaves the flag false whatever is passed.
		/// </summary>
		public static void ShowStartscreenNext(bool showStartscreenNext)
		{
			m_ShowStartscreenNext = showStartscreenNext;
			if (m_HasQuitStartscreen)
			{
				m_ShowStartscreenNext = false;
			}
		}

		public static bool IsShowingCredits()
		{
			return m_ShowCredits;
		}
	} // Class
}// Namespace
