/*
 * Runs the game: it reads settings, sets up the graphics device and the static services, loads the
 * oil-rig level and the hero, and then sends each frame to one of three modes. While a menu screen
 * shows, only the screen manager and the music run. While a minigame is loaded, only the minigame
 * runs. Otherwise the level, bullets, input, camera and hero all update, and the hero respawns at
 * the last save after death. State that lasts across frames lives in static fields (hero, current
 * level, shader, previous input states used to detect presses) and is exposed through static
 * getters and methods.
 */
using System;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Xclna.Xna.Animation;
using Bash.HeroNS;
using Bash.Bullets;
using Bash.GameObjects;
using Bash.Managers;
using Bash.CameraNS;
using Bash.Levels;
using Bash.Utils;
using Bash.Minigames;
using Bash.Lighting;
using Bash.HUDNS;
using System.Runtime.InteropServices;
using Bash.Pickups;
using Microsoft.Xna.Framework.Content;
using Bash.Enemies;

namespace Bash
{
    /// <summary>
    /// This is the main type for your game
    /// </summary>
    public class Main : Game
    {
        public const float SCALE_BASE_WIDTH = 1024;
        public const float SCALE_BASE_HEIGHT = 768;

        GraphicsDeviceManager m_Graphics;
        static Game m_Game;
        static Effect m_Shader;

        static Hero m_Hero;
        private uint m_CurrentLevelNumber = 0;
        public static Level m_CurrentLevel;
        static int m_HalfScreenWidth;
        static int m_HalfScreenHeight;
        static MouseState m_PreviousMouseState;
        static float m_MouseSensitivity = 300;

        private static KeyboardState m_PreviousKeyboardState;
        private static GamePadState m_PreviousGamePadState;

        private SpriteFont m_DebugFont;

        public static float SCALE_FACTOR_WIDTH;
        public static float SCALE_FACTOR_HEIGHT;

        [DllImport("user32.dll", CharSet = CharSet.Auto)]
        public static extern uint MessageBox(IntPtr hWnd, String text, String caption, uint type);


        public Main()
            : base()
        {
            try
            {
                m_Graphics = new GraphicsDeviceManager(this);
                m_Graphics.PreparingDeviceSettings += new EventHandler<PreparingDeviceSettingsEventArgs>(m_Graphics_PreparingDeviceSettings);
                
                Content.RootDirectory = "Content";

                m_Game = this;

                IniReader.Load();
                ReloadSettings();

                m_Graphics.PreferredBackBufferWidth = Settings.SCREEN_WIDTH;
                m_Graphics.PreferredBackBufferHeight = Settings.SCREEN_HEIGHT;

                if (Settings.FULLSCREEN)
                {
                    m_Graphics.ToggleFullScreen();
                }

                m_Graphics.SynchronizeWithVerticalRetrace = true;

                m_HalfScreenWidth = Settings.SCREEN_WIDTH / 2;
                m_HalfScreenHeight = Settings.SCREEN_HEIGHT / 2;

                // Scale factors are relative to a 1024x768 base, so a 1280x720 setting gives 1.25
                // wide and 0.9375 high; screens size their art by these values.
                SCALE_FACTOR_WIDTH = Settings.SCREEN_WIDTH / SCALE_BASE_WIDTH;
                SCALE_FACTOR_HEIGHT = Settings.SCREEN_HEIGHT / SCALE_BASE_HEIGHT;
            }
            catch ( NoSuitableGraphicsDeviceException e)
            {
                // Without a usable graphics device the game shows a native message box and exits
                // instead of running.
                MessageBox(IntPtr.Zero, e.Message, "Error!", 0);
                Quit();
            }
        }

        private void m_Graphics_PreparingDeviceSettings(object sender, PreparingDeviceSettingsEventArgs e)
        {
            // Keeps the contents of a render target after it is switched away from, instead of
            // letting the device discard them.
            e.GraphicsDeviceInformation.PresentationParameters.RenderTargetUsage = RenderTargetUsage.PreserveContents;
        }

        public static void ReloadSettings()
        {
            // A setting of 100 gives 10 and a setting of 1 gives 1000. CheckMouse divides pixel
            // offsets by this value, so higher settings turn the view faster.
            m_MouseSensitivity = (101 - Settings.MOUSE_SENSITIVITY) * 10f;
        }

        /// <summary>
        /// Allows the game to perform any initialization it needs to before starting to run.
        /// This is where it can query for any required services and load any non-graphic
        /// related content.  Calling base.Initialize will enumerate through any components
        /// and initialize them as well.
        /// </summary>
        protected override void Initialize()
        {
            // The game cannot go on without a camera, so a failed init exits.
            if(!Camera.Init(GraphicsDevice, Level.LastSavePosition))
            {
                Exit();
            }

            Camera.Position = new Vector3(0, 3f, 5f);
            Camera.Lookat = new Vector3(0, 0, 0);

            // Game objects and levels read the device, content manager and game from these static
            // fields, so the fields must be set before LoadContent creates any level or object.
            GameObject.GraphicsDevice = GraphicsDevice;
            GameObject.Content = Content;
            GameObject.Game = this;

            Level.GraphicsDevice = GraphicsDevice;
            Level.Content = Content;
            Level.Game = this;

            // Centring the cursor gives CheckMouse its reference point, because it measures every
            // offset from the screen centre.
            Mouse.SetPosition(m_HalfScreenWidth, m_HalfScreenHeight);
            m_PreviousMouseState = Mouse.GetState();

            ScreenDisplayHelper.Init(m_Graphics);

            Video.Init(GraphicsDevice);

            base.Initialize();
        }

        /// <summary>
        /// LoadContent will be called once per game and is the place to load
        /// all of your content.
        /// </summary>
        protected override void LoadContent()
        {
            // The shader is loaded first because the level, hero, bullets, screens and renderers
            // below all receive it.
            m_Shader = Content.Load<Effect>("Shaders/shader");

            LoadLevel(m_CurrentLevelNumber);
            
            m_Hero = new Hero();
            m_Hero.Load("Models/Hero/hero", m_Shader);
            m_Hero.Position = Level.LastSavePosition;
            m_Hero.Rotation.Y = Level.LastSaveRotation;

            BulletManager.Init(Content, m_Shader);
            Bullet.m_Shader = m_Shader;

            GameScreenManager.Initialize(Content, m_Graphics.GraphicsDevice, m_Shader);

            Sun.Initialize(GraphicsDevice, m_Shader);

            m_DebugFont = Content.Load<SpriteFont>("Fonts/Debug");

            HUD.Initialize(Content, m_Graphics.GraphicsDevice);
            Billboard.Init(GraphicsDevice, m_Shader);
            Quad.Init(GraphicsDevice, m_Shader);

            Sound.Init();

            GameScreenManager.ShowScreen(GAMESCREENTYPE.INTRO);

            MinigameManager.Init(Content, m_Graphics.GraphicsDevice);
        }

        /// <summary>
        /// UnloadContent will be called once per game and is the place to unload
        /// all content.
        /// </summary>
        protected override void UnloadContent()
        {
            Content.Unload();
        }

        /// <summary>
        /// Takes a snapshot of the keyboard and pad so that a key or button still held from the
        /// menu is not read as a new press in the first game frame.
        /// </summary>
        public static void FromGamescreenToGame()
        {
            m_PreviousKeyboardState = Keyboard.GetState();
            m_PreviousGamePadState = GamePad.GetState(PlayerIndex.One);
        }

        /// <summary>
        /// Allows the game to run logic such as updating the world,
        /// checking for collisions, gathering input, and playing audio.
        /// </summary>
        /// <param name="gameTime">Provides a snapshot of timing values.</param>
        protected override void Update(GameTime gameTime)
        {
            KeyboardState keyState = Keyboard.GetState();
            // Holding PageDown skips the whole update, which freezes the game and ignores all
            // other input.
            if (keyState.IsKeyDown(Keys.PageDown))
            {
                
                return;
            }

            GamePadState curGamePadState = GamePad.GetState(PlayerIndex.One);
            // Back opens the quit prompt only on the frame it goes down, and never while the
            // credits run. The previous pad state is refreshed at once so the same press is not
            // seen again.
            if (curGamePadState.IsButtonDown(Buttons.Back) && m_PreviousGamePadState.IsButtonUp(Buttons.Back) && !GameScreenManager.IsShowingCredits())
            {
                GameScreenManager.ShowScreen(GAMESCREENTYPE.QUITYESNO);
                m_PreviousGamePadState = GamePad.GetState(PlayerIndex.One);
            }

            //bash background music
            Sound.Update();

            GameScreenManager.Update(gameTime);
            
            HUD.UpdateInformaticMessages(gameTime);

            if (GameScreenManager.IsDrawing())
            {
                //Do not update anything that represents
                //parts of the current level.
                if (GameScreenManager.m_Background == null)
                {   
                    // The scene behind the menu is rendered and captured only once, on the first
                    // menu frame that has no background set.
                    Sun.TakeScreenshot();
                    Sun.Render(gameTime);
                    GameScreenManager.m_Background = Sun.m_Screenshot;
                }

                switch(GameScreenManager.GetCurrentScreenType())
                {
                    case GAMESCREENTYPE.INTRO:
                        break;
                    case GAMESCREENTYPE.CREDITS:
                        Sound.PlayBackground(BackgroundMusicType.CREDITS);
                        break;
                    default:
                        Sound.PlayBackground(BackgroundMusicType.MENU);
                        break;
                }

                // Keeping the previous mouse state current while menus run means CheckMouse starts
                // from the present state when play resumes.
                m_PreviousMouseState = Mouse.GetState();
                return;
            }

            if (MinigameManager.IsGameLoaded())
            {
                MinigameManager.Update(gameTime);

                Sound.PlayBackground(BackgroundMusicType.MINIGAME);

                return;
            }
            
            Sound.PlayBackground(m_CurrentLevel.BackgroundMusic);

            // The A button counts while it is held, but Space counts only on the frame it goes
            // down. Either one skips a running cutscene and ends this frame's update.
            if (GamePad.GetState(PlayerIndex.One).Buttons.A == ButtonState.Pressed ||
                (Keyboard.GetState().IsKeyDown(Keys.Space)  && m_PreviousKeyboardState.IsKeyUp(Keys.Space))) 
            {
                if (m_CurrentLevel.IsInCutSceneMode())
                {
                    m_CurrentLevel.SkipCutScene();
                    return;
                }
            }

            // The shader's Time advances 2 units per second of game time, and ViewI gets the
            // inverse of the camera view.
            m_Shader.Parameters["Time"].SetValue((float)gameTime.TotalGameTime.TotalMilliseconds / 500.0f);
            m_Shader.Parameters["ViewI"].SetValue(Matrix.Invert(Camera.View));

            m_CurrentLevel.Update(gameTime);

            BulletManager.Update(gameTime);

            // During a cutscene the level and bullets still update, but input, camera and hero do
            // not, and the cursor stays centred.
            if (m_CurrentLevel.IsInCutSceneMode())
            {
                Mouse.SetPosition(m_HalfScreenWidth, m_HalfScreenHeight);
                base.Update(gameTime);
                m_PreviousMouseState = Mouse.GetState();
                return;
            }

            if (!m_Hero.IsDying())
            {
                // Input is scaled to tenths of a second, so a 16 ms frame gives 0.16.
                float time = (float)gameTime.ElapsedGameTime.Milliseconds / 100.0f;

                CheckKeyboard(time);
                CheckMouse();
                CheckGamePad(time);
            }

            if (m_Hero.IsDying())
            {
                // While the hero is dying, the camera backs away one unit per frame along the line
                // from its target to itself.
                Vector3 directon = Camera.Position - Camera.Lookat;
                directon.Normalize();
                Camera.Position += directon;
            }
            else
            {
                // Otherwise the camera aims at a point 2.5 units above the hero's position.
                Camera.Lookat = m_Hero.Position + new Vector3(0, 2.5f, 0);
            }

            Camera.Update(gameTime);
            m_Hero.Update(gameTime);

            m_Hero.CheckMouse();
            m_Hero.CheckGamePad();

            m_CurrentLevel.HitTest(gameTime);

            // On death the hero respawns at the last save point with its saved facing, and the
            // camera is put back behind it before the level resets its own state.
            if (m_Hero.IsDead())
            {
                m_Hero.Reset(Level.LastSavePosition);
                m_Hero.Rotation.Y = Level.LastSaveRotation;
                m_Hero.CalcDirection();

                Camera.SetPosition(Level.LastSavePosition);
                Camera.SetLookat(Level.LastSavePosition);
                Camera.SetRotation(Camera.DEFAULT_X_ROTATION, m_Hero.Rotation.Y);
                Camera.Position = Level.LastSavePosition;
                Camera.Lookat = Level.LastSavePosition;
                m_CurrentLevel.ResetFromDying();
            }

            base.Update(gameTime);
        }

        /// <summary>
        /// Puts the hero, camera and save point back at the origin and resets the level and the
        /// music. The credits screen calls this before it shows the start screen.
        /// </summary>
        public static void ResetLevels()
        {
            m_CurrentLevel.BlackBordersHeight = 0;
            m_Hero.Reset(new Vector3(0, 0, 0));
            m_Hero.Rotation = new Vector3(0, 0, 0);
            m_Hero.ResetWeapon();
            Level.LastSavePosition = Vector3.Zero;
            Level.LastSaveRotation = 0;

            Camera.SetPosition(new Vector3(0, 3f, 5f));
            Camera.SetLookat(new Vector3(0, 0, 0));
            Camera.Position = new Vector3(0, 3f, 5f);
            Camera.Lookat = new Vector3(0, 0, 0);
            Camera.SetRotation(Camera.DEFAULT_X_ROTATION, 0f);

            m_CurrentLevel.Reset();

            Sound.ResetBackgroundMusic();
        }

        /// <summary>
        /// This is called when the game should draw itself.
        /// </summary>
        /// <param name="gameTime">Provides a snapshot of timing values.</param>
        protected override void Draw(GameTime gameTime)
        {
            // Drawing follows the same three modes as Update, and only the plain game mode renders
            // the level, through Sun.
            if (GameScreenManager.IsDrawing())
            {
                GameScreenManager.Draw(gameTime);
                base.Draw(gameTime);

                return;
            }

            if (MinigameManager.IsGameLoaded())
            {
                MinigameManager.Draw();
                HUD.DrawInformaticMessages();
                base.Draw(gameTime);

                return;
            }

            Sun.Render(gameTime);

            base.Draw(gameTime);
        }

        /// <summary>
        /// Draws the level, hero, hot zones and bullets for one pass. With shadowMap set, the HUD
        /// is left out so it never enters the shadow map; it is also hidden during cutscenes. Black
        /// borders are drawn last, on top of everything.
        /// </summary>
        public static void DrawScene(GameTime gameTime, bool shadowMap)
        {
            m_CurrentLevel.EnableShadowMapRendering(shadowMap);
            m_CurrentLevel.Draw(gameTime);

            m_Hero.EnableShadowMapRendering(shadowMap);
            m_Hero.Draw(gameTime);

            m_CurrentLevel.DrawHotZones(gameTime);

            BulletManager.EnableShadowMapRendering(shadowMap);
            BulletManager.Draw(gameTime);

            if (!m_CurrentLevel.IsInCutSceneMode() && !shadowMap)
            {
                HUD.Draw();
                HUD.DrawInformaticMessages();
            }

            m_CurrentLevel.DrawBlackBorders();
        }

        private void LoadLevel(uint level)
        {
            // Only level 0 exists, so any other number leaves m_CurrentLevel unchanged. The
            // level's collision mesh becomes the physics hit mesh.
            switch (level)
            {
                case 0:
                    m_CurrentLevel = new OilRig();
                    m_CurrentLevel.Initialize(Content, m_Shader);
                    Physics.HitMesh = m_CurrentLevel.CollisionObject;
                    break;
            }
        }

        private void CheckKeyboard(float time)
        {
            var keyState = Keyboard.GetState();
            // Opposite keys cancel out: side is right minus left and forward is forward minus
            // backward, each one -1, 0 or 1.
            float sideSpeed = ((keyState.IsKeyDown(Keys.Left) || keyState.IsKeyDown(Settings.KeyStrafeLeft) ? 1 : 0) - (keyState.IsKeyDown(Keys.Right) || keyState.IsKeyDown(Settings.KeyStrafeRight) ? 1 : 0)) * -1;
            float forwardSpeed = (keyState.IsKeyDown(Keys.Up) || keyState.IsKeyDown(Settings.KeyForward) ? 1 : 0) - (keyState.IsKeyDown(Keys.Down) || keyState.IsKeyDown(Settings.KeyBackward) ? 1 : 0);

            // Diagonals are scaled by 0.75, so their combined length is about 1.06 instead of
            // 1.41.
            if (forwardSpeed != 0 && sideSpeed != 0)
            {
                forwardSpeed *= 0.75f;
                sideSpeed *= 0.75f;
            }

            if (Math.Abs(forwardSpeed) > 0)
            {
                m_Hero.MoveForward(forwardSpeed * time);
            }

            if (Math.Abs(sideSpeed) > 0)
            {
                // The second argument is true whenever the absolute side speed is above 0.5, which
                // for keyboard input means every strafe.
                m_Hero.Strafe(sideSpeed * time, Math.Abs(sideSpeed) > 0.5f);
            }

            if (!GameScreenManager.IsDrawing() && keyState.IsKeyDown(Settings.KeyJump) && m_PreviousKeyboardState.IsKeyUp(Settings.KeyJump))
            {
                m_Hero.Jump();
            }

            // The keyboard state is saved only here, so the Space check in Update and the jump
            // check compare against the last frame this method ran.
            m_PreviousKeyboardState = keyState;
        }

        private static void CheckMouse()
        {
            MouseState mouse = Mouse.GetState();

            //We don't need to check movement if we didm't moved with the mouse.
            if (mouse == m_PreviousMouseState)
            {
                return;
            }

            // The delta is the previous wheel value minus the current one, so a wheel increase of
            // 120 passes -120 to ChangeWeapon.
            int delta = m_PreviousMouseState.ScrollWheelValue - mouse.ScrollWheelValue;
            if(delta != 0)
            {
                m_Hero.ChangeWeapon(delta);
            }

            float movementamount = 0;
            // The cursor was put back in the centre last frame, so any other X is a movement.
            if (mouse.X != m_HalfScreenWidth)
            {
                // Each pixel right of centre changes Rotation.Y by 1/sensitivity: 50 pixels at 300
                // take 0.167 off it.
                movementamount = (mouse.X - m_HalfScreenWidth) / (float)m_MouseSensitivity;
                m_Hero.Rotation -= new Vector3(0, movementamount, 0);
                m_Hero.CalcDirection();
            }

            // The vertical offset adds to the camera tilt, while the camera yaw follows the hero's
            // rotation.
            float tilting = Camera.GetRotation().X + (mouse.Y - m_HalfScreenHeight) / (float)m_MouseSensitivity;
            Camera.SetRotation(tilting, m_Hero.Rotation.Y);

            // Recentring the cursor makes the next frame's offset equal to the motion since this
            // frame.
            Mouse.SetPosition(m_HalfScreenWidth, m_HalfScreenHeight);
            
            m_PreviousMouseState = mouse;

        }

        private static void CheckGamePad(float time)
        {
            GamePadState state = GamePad.GetState(PlayerIndex.One);

            // The D-pad takes priority over the left stick. Either one first turns the hero to
            // face away from the camera (camera yaw plus pi) and then moves it.
            if (state.DPad.Left == ButtonState.Pressed || state.DPad.Right == ButtonState.Pressed || state.DPad.Up == ButtonState.Pressed || state.DPad.Down == ButtonState.Pressed)
            {
                float sideSpeed = ((state.DPad.Left == ButtonState.Pressed ? 1 : 0) - (state.DPad.Right == ButtonState.Pressed ? 1 : 0)) * -1;
                float forwardSpeed = (state.DPad.Up == ButtonState.Pressed ? 1 : 0) - (state.DPad.Down == ButtonState.Pressed ? 1 : 0);

                if (forwardSpeed != 0 && sideSpeed != 0)
                {
                    forwardSpeed *= 0.75f;
                    sideSpeed *= 0.75f;
                }

                m_Hero.Rotation.Y = Camera.GetRotation().Y + MathHelper.Pi;
                m_Hero.CalcDirection();
                if (Math.Abs(forwardSpeed) > 0)
                {
                    m_Hero.MoveForward(forwardSpeed * time);
                }

                if (Math.Abs(sideSpeed) > 0)
                {
                    m_Hero.Strafe(sideSpeed * time, Math.Abs(sideSpeed) > 0.5f);
                }
            }
            else if(state.ThumbSticks.Left.X != 0 || state.ThumbSticks.Left.Y != 0 )
            {
                // Stick axes are analogue: X 0.8 with Y 0.5 becomes 0.6 and 0.375, so Strafe gets
                // true, while X 0.6 with Y 0.5 gives 0.45 and false.
                float sideSpeed = state.ThumbSticks.Left.X;
                float forwardSpeed = state.ThumbSticks.Left.Y;

                if (forwardSpeed != 0 && sideSpeed != 0)
                {
                    forwardSpeed *= 0.75f;
                    sideSpeed *= 0.75f;
                }

                m_Hero.Rotation.Y = Camera.GetRotation().Y + MathHelper.Pi;
                m_Hero.CalcDirection();
                if (Math.Abs(forwardSpeed) > 0)
                {
                    m_Hero.MoveForward(forwardSpeed * time);
                }

                if (Math.Abs(sideSpeed) > 0)
                {
                    m_Hero.Strafe(sideSpeed * time, Math.Abs(sideSpeed) > 0.5f);
                }
            }

            //Resets the camera to being behind the character
            if (state.IsButtonDown(Buttons.RightStick) && m_PreviousGamePadState.IsButtonUp(Buttons.RightStick))
            {
                Camera.SetRotation(Camera.DEFAULT_X_ROTATION, m_Hero.Rotation.Y);
            }

            // The left trigger or A makes the hero jump only on the frame it is first pressed.
            if ((state.Triggers.Left > 0 && m_PreviousGamePadState.Triggers.Left == 0) || (state.Buttons.A == ButtonState.Pressed && m_PreviousGamePadState.Buttons.A == ButtonState.Released))
            {
                m_Hero.Jump();
            }


            if (state.Buttons.RightShoulder == ButtonState.Pressed && m_PreviousGamePadState.Buttons.RightShoulder == ButtonState.Released)
            {
                m_Hero.ChangeWeapon(-1);
            }
            else if (state.Buttons.LeftShoulder == ButtonState.Pressed && m_PreviousGamePadState.Buttons.LeftShoulder == ButtonState.Released)
            {
                m_Hero.ChangeWeapon(1);
            }

            // The right stick turns the camera by at most 0.05 per frame at full deflection, and
            // each axis can be inverted on its own.
            var movementamount = state.ThumbSticks.Right.X / 20f * (Settings.INVERT_X_AXIS ? -1 : 1);
            var tilting = state.ThumbSticks.Right.Y / 20f * (Settings.INVERT_Y_AXIS ? -1 : 1);

            Camera.AddRotation(-tilting, -movementamount);
            
            // Saving the state at the end makes every press check above trigger only on the first
            // frame of a press.
            m_PreviousGamePadState = state;
        }

        public static void Quit()
        {
            // Exits through the instance the constructor stored, so static code can call it.
            m_Game.Exit();
        }

        public static Weapon GetWeapon()
        {
            return m_Hero.GetWeapon();
        }

        public static Hero GetHero()
        {
            return m_Hero;
        }

        public static Level GetCurrentLevel()
        {
            return m_CurrentLevel;
        }

        public static Effect GetShader()
        {
            return m_Shader;
        }

        protected override void OnExiting(object sender, EventArgs args)
        {
            // Playing videos are stopped before the base shutdown runs.
            Video.StopAll();
            base.OnExiting(sender, args);
        }
    }
}
