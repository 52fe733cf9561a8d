// Stand-in for XNA Game Studio 3.1 (Microsoft.Xna.Framework): the game loop in a Windows Forms
// window, game components, and the graphics device manager that sizes that window.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Forms = System.Windows.Forms;

namespace Microsoft.Xna.Framework
{
    public class GameTime
    {
        public GameTime(TimeSpan totalGameTime, TimeSpan elapsedGameTime)
        {
            TotalGameTime = totalGameTime;
            ElapsedGameTime = elapsedGameTime;
        }

        public TimeSpan TotalGameTime { get; private set; }
        public TimeSpan ElapsedGameTime { get; private set; }
    }

    public class GameComponent : IDisposable
    {
        public GameComponent(Game game)
        {
            Game = game;
            Enabled = true;
        }

        public Game Game { get; private set; }
        public bool Enabled { get; set; }

        public virtual void Update(GameTime gameTime) { }

        public void Dispose()
        {
            Dispose(true);
        }

        protected virtual void Dispose(bool disposing)
        {
            Game.Components.Remove(this);
        }
    }

    public class DrawableGameComponent : GameComponent
    {
        public DrawableGameComponent(Game game) : base(game)
        {
            Visible = true;
        }

        public bool Visible { get; set; }
        public virtual void Draw(GameTime gameTime) { }
    }

    public class Game : IDisposable
    {
        static readonly TimeSpan TargetElapsedTime = TimeSpan.FromTicks(TimeSpan.TicksPerSecond / 60);

        readonly List<GameComponent> m_Components = new List<GameComponent>();
        internal GraphicsDeviceManager m_GraphicsManager;
        internal GameForm m_Form;
        TimeSpan m_TotalGameTime;
        bool m_Started, m_ExitRequested, m_Ended;

        public Game()
        {
            Content = new ContentManager();
        }

        public ContentManager Content { get; set; }
        public List<GameComponent> Components { get { return m_Components; } }

        public GraphicsDevice GraphicsDevice
        {
            get { return m_GraphicsManager == null ? null : m_GraphicsManager.GraphicsDevice; }
        }

        /// <summary>Opens the window and runs frames at a fixed step of 1/60 s until Exit.</summary>
        public void Run()
        {
            Stopwatch clock = Stopwatch.StartNew();
            TimeSpan due = TimeSpan.Zero;
            while (!m_Ended)
            {
                Forms.Application.DoEvents();
                if (clock.Elapsed < due)
                {
                    Thread.Sleep(1);
                    continue;
                }
                // A slow frame is caught up with fixed steps, as XNA does, up to half a second.
                if (clock.Elapsed - due > TimeSpan.FromSeconds(0.5)) due = clock.Elapsed;
                due += TargetElapsedTime;
                Tick();
            }
        }

        /// <summary>One fixed step: Update then Draw. The first call opens the window and
        /// initializes the game; the first call after Exit ends it.</summary>
        public void Tick()
        {
            if (!m_Started)
            {
                m_Started = true;
                if (m_GraphicsManager != null) m_GraphicsManager.CreateDevice();
                m_Form = new GameForm(this);
                m_Form.Show();
                Initialize();
            }
            if (!m_ExitRequested)
            {
                m_TotalGameTime += TargetElapsedTime;
                GameTime time = new GameTime(m_TotalGameTime, TargetElapsedTime);
                Update(time);
                Draw(time);
            }
            if (m_ExitRequested && !m_Ended)
            {
                m_Ended = true;
                OnExiting(this, EventArgs.Empty);
                UnloadContent();
                m_Form.Close();
            }
        }

        public void Exit()
        {
            m_ExitRequested = true;
        }

        protected virtual void Initialize()
        {
            LoadContent();
        }

        protected virtual void LoadContent() { }
        protected virtual void UnloadContent() { }

        protected virtual void Update(GameTime gameTime)
        {
            // Components update in the order they were added; XNA sorts them by UpdateOrder, which
            // this stub does not have.
            foreach (GameComponent component in m_Components.ToArray())
            {
                if (component.Enabled) component.Update(gameTime);
            }
        }

        protected virtual void Draw(GameTime gameTime)
        {
            // Drawable components draw in the order they were added; XNA sorts them by DrawOrder.
            foreach (GameComponent component in m_Components.ToArray())
            {
                DrawableGameComponent drawable = component as DrawableGameComponent;
                if (drawable != null && drawable.Visible) drawable.Draw(gameTime);
            }
        }

        protected virtual void OnExiting(object sender, EventArgs args) { }

        public void Dispose()
        {
            if (m_Form != null) m_Form.Dispose();
        }
    }

    /// <summary>The game's window: its key and mouse events feed Keyboard and Mouse, and closing
    /// it ends the game.</summary>
    class GameForm : Forms.Form
    {
        readonly Game m_Game;

        public GameForm(Game game)
        {
            m_Game = game;
            Text = "Game";
            BackColor = System.Drawing.Color.Black;
            KeyPreview = true;
            Mouse.Window = this;
            StartPosition = Forms.FormStartPosition.CenterScreen;
            FitToBackBuffer();
        }

        public void FitToBackBuffer()
        {
            GraphicsDeviceManager graphics = m_Game.m_GraphicsManager;
            if (graphics == null) return;
            FormBorderStyle = graphics.IsFullScreen ? Forms.FormBorderStyle.None : Forms.FormBorderStyle.FixedSingle;
            ClientSize = new System.Drawing.Size(graphics.PreferredBackBufferWidth, graphics.PreferredBackBufferHeight);
        }

        protected override void OnKeyDown(Forms.KeyEventArgs e)
        {
            Keyboard.SetKey(ToXna(e.KeyCode), true);
            e.Handled = true;
        }

        protected override void OnKeyUp(Forms.KeyEventArgs e)
        {
            Keyboard.SetKey(ToXna(e.KeyCode), false);
        }

        static Keys ToXna(Forms.Keys key)
        {
            switch (key)
            {
                // Windows Forms gives one code for either Shift, Control or Alt key, so both sides
                // read as the left key here; XNA tells the left and right keys apart.
                case Forms.Keys.ShiftKey: return Keys.LeftShift;
                case Forms.Keys.ControlKey: return Keys.LeftControl;
                case Forms.Keys.Menu: return Keys.LeftAlt;
                default: return (Keys)(int)key;
            }
        }

        protected override bool ProcessDialogKey(Forms.Keys keyData)
        {
            // Arrows, Tab and Enter go to the game, not to focus changes.
            return false;
        }

        protected override void OnMouseMove(Forms.MouseEventArgs e) { Mouse.SetState(e.X, e.Y, null, 0); }

        /// <summary>
        /// Only the left button is tracked here; XNA's mouse state also reports the right, middle
        /// and extra buttons.
        /// </summary>
        protected override void OnMouseDown(Forms.MouseEventArgs e)
        {
            if (e.Button == Forms.MouseButtons.Left) Mouse.SetState(e.X, e.Y, ButtonState.Pressed, 0);
        }

        protected override void OnMouseUp(Forms.MouseEventArgs e)
        {
            if (e.Button == Forms.MouseButtons.Left) Mouse.SetState(e.X, e.Y, ButtonState.Released, 0);
        }

        protected override void OnMouseWheel(Forms.MouseEventArgs e) { Mouse.SetState(e.X, e.Y, null, e.Delta); }

        protected override void OnFormClosed(Forms.FormClosedEventArgs e)
        {
            m_Game.Exit();
            base.OnFormClosed(e);
        }
    }

    public class GraphicsDeviceInformation
    {
        public PresentationParameters PresentationParameters { get; set; }
    }

    public class PreparingDeviceSettingsEventArgs : EventArgs
    {
        public PreparingDeviceSettingsEventArgs(GraphicsDeviceInformation information)
        {
            GraphicsDeviceInformation = information;
        }

        public GraphicsDeviceInformation GraphicsDeviceInformation { get; private set; }
    }

    public class NoSuitableGraphicsDeviceException : Exception { }

    public class GraphicsDeviceManager
    {
        readonly Game m_Game;

        public GraphicsDeviceManager(Game game)
        {
            m_Game = game;
            game.m_GraphicsManager = this;
            PreferredBackBufferWidth = 800;
            PreferredBackBufferHeight = 600;
        }

        public event EventHandler<PreparingDeviceSettingsEventArgs> PreparingDeviceSettings;

        public GraphicsDevice GraphicsDevice { get; private set; }
        public bool IsFullScreen { get; set; }
        /// <summary>
        /// Stored but never read here; in XNA, setting it makes presenting wait for the display's
        /// vertical retrace.
        /// </summary>
        public bool SynchronizeWithVerticalRetrace { get; set; }
        public int PreferredBackBufferWidth { get; set; }
        public int PreferredBackBufferHeight { get; set; }

        internal void CreateDevice()
        {
            PresentationParameters parameters = new PresentationParameters();
            GraphicsDeviceInformation information = new GraphicsDeviceInformation { PresentationParameters = parameters };
            if (PreparingDeviceSettings != null) PreparingDeviceSettings(this, new PreparingDeviceSettingsEventArgs(information));
            GraphicsDevice = new GraphicsDevice(information.PresentationParameters);
            ApplyChanges();
        }

        /// <summary>Sizes the back buffer, the viewport and the window to the preferred size.</summary>
        public void ApplyChanges()
        {
            if (GraphicsDevice == null) return;
            GraphicsDevice.PresentationParameters.BackBufferWidth = PreferredBackBufferWidth;
            GraphicsDevice.PresentationParameters.BackBufferHeight = PreferredBackBufferHeight;
            GraphicsDevice.Viewport = new Viewport { Width = PreferredBackBufferWidth, Height = PreferredBackBufferHeight, MaxDepth = 1 };
            if (m_Game.m_Form != null) m_Game.m_Form.FitToBackBuffer();
        }

        public void ToggleFullScreen()
        {
            // Only the window's border and size change here; XNA switches the device itself
            // between windowed and full-screen mode.
            IsFullScreen = !IsFullScreen;
            if (m_Game.m_Form != null) m_Game.m_Form.FitToBackBuffer();
        }
    }
}
