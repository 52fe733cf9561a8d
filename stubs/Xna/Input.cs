// Stand-in for XNA Game Studio 3.1 (Microsoft.Xna.Framework.Input): keyboard and mouse follow the
// game's window; no game pad is attached, unless a state is handed in through GamePad.SetState.
using System.Collections.Generic;
using System.Linq;

namespace Microsoft.Xna.Framework.Input
{
    public enum ButtonState { Released, Pressed }

    /// <summary>XNA's values, which are the Windows virtual-key codes.</summary>
    public enum Keys
    {
        None = 0, Back = 8, Tab = 9, Enter = 13, Pause = 19, CapsLock = 20, Kana = 21, Kanji = 25,
        Escape = 27, ImeConvert = 28, ImeNoConvert = 29, Space = 32, PageUp = 33, PageDown = 34,
        End = 35, Home = 36, Left = 37, Up = 38, Right = 39, Down = 40, Select = 41, Print = 42,
        Execute = 43, PrintScreen = 44, Insert = 45, Delete = 46, Help = 47,
        D0 = 48, D1, D2, D3, D4, D5, D6, D7, D8, D9,
        A = 65, B, C, D, E, F, G, H, I, J, K, L, M, N, O, P, Q, R, S, T, U, V, W, X, Y, Z,
        LeftWindows = 91, RightWindows = 92, Apps = 93, Sleep = 95,
        NumPad0 = 96, NumPad1, NumPad2, NumPad3, NumPad4, NumPad5, NumPad6, NumPad7, NumPad8, NumPad9,
        Multiply = 106, Add = 107, Separator = 108, Subtract = 109, Decimal = 110, Divide = 111,
        F1 = 112, F2, F3, F4, F5, F6, F7, F8, F9, F10, F11, F12, F13, F14, F15, F16, F17, F18, F19,
        F20, F21, F22, F23, F24,
        NumLock = 144, Scroll = 145, LeftShift = 160, RightShift = 161, LeftControl = 162,
        RightControl = 163, LeftAlt = 164, RightAlt = 165, BrowserBack = 166, BrowserForward = 167,
        BrowserRefresh = 168, BrowserStop = 169, BrowserSearch = 170, BrowserFavorites = 171,
        BrowserHome = 172, VolumeMute = 173, VolumeDown = 174, VolumeUp = 175, MediaNextTrack = 176,
        MediaPreviousTrack = 177, MediaStop = 178, MediaPlayPause = 179, LaunchMail = 180,
        SelectMedia = 181, LaunchApplication1 = 182, LaunchApplication2 = 183, OemSemicolon = 186,
        OemPlus = 187, OemComma = 188, OemMinus = 189, OemPeriod = 190, OemQuestion = 191,
        OemTilde = 192, ChatPadGreen = 202, ChatPadOrange = 203, OemOpenBrackets = 219, OemPipe = 220,
        OemCloseBrackets = 221, OemQuotes = 222, Oem8 = 223, OemBackslash = 226, ProcessKey = 229,
        OemCopy = 242, OemAuto = 243, OemEnlW = 244, Attn = 246, Crsel = 247, Exsel = 248,
        EraseEof = 249, Play = 250, Zoom = 251, Pa1 = 253, OemClear = 254
    }

    public struct KeyboardState
    {
        readonly Keys[] m_Pressed;

        public KeyboardState(params Keys[] keys) { m_Pressed = keys; }

        public Keys[] GetPressedKeys() { return m_Pressed == null ? new Keys[0] : (Keys[])m_Pressed.Clone(); }
        public bool IsKeyDown(Keys key) { return m_Pressed != null && m_Pressed.Contains(key); }
        public bool IsKeyUp(Keys key) { return !IsKeyDown(key); }

        public static bool operator ==(KeyboardState a, KeyboardState b)
        {
            return a.GetPressedKeys().OrderBy(k => k).SequenceEqual(b.GetPressedKeys().OrderBy(k => k));
        }

        public static bool operator !=(KeyboardState a, KeyboardState b) { return !(a == b); }
        public override bool Equals(object obj) { return obj is KeyboardState && (KeyboardState)obj == this; }
        public override int GetHashCode() { return GetPressedKeys().Length; }
    }

    public static class Keyboard
    {
        static readonly List<Keys> m_Pressed = new List<Keys>();

        public static KeyboardState GetState() { return new KeyboardState(m_Pressed.ToArray()); }

        /// <summary>The window's key events come in here, in the order the keys went down.</summary>
        public static void SetKey(Keys key, bool down)
        {
            m_Pressed.Remove(key);
            if (down) m_Pressed.Add(key);
        }
    }

    public struct MouseState
    {
        public MouseState(int x, int y, int scrollWheel, ButtonState leftButton) : this()
        {
            X = x;
            Y = y;
            ScrollWheelValue = scrollWheel;
            LeftButton = leftButton;
        }

        public int X { get; private set; }
        public int Y { get; private set; }
        public int ScrollWheelValue { get; private set; }
        public ButtonState LeftButton { get; private set; }

        public static bool operator ==(MouseState a, MouseState b)
        {
            return a.X == b.X && a.Y == b.Y && a.ScrollWheelValue == b.ScrollWheelValue && a.LeftButton == b.LeftButton;
        }

        public static bool operator !=(MouseState a, MouseState b) { return !(a == b); }
        public override bool Equals(object obj) { return obj is MouseState && (MouseState)obj == this; }
        public override int GetHashCode() { return X ^ Y << 12; }
    }

    public static class Mouse
    {
        static MouseState m_State;

        internal static System.Windows.Forms.Control Window;

        public static MouseState GetState() { return m_State; }

        /// <summary>The window's mouse events come in here: the cursor in window coordinates, the
        /// left button when it changes (null keeps it) and the wheel turned by a delta.</summary>
        public static void SetState(int x, int y, ButtonState? leftButton, int wheelDelta)
        {
            m_State = new MouseState(x, y, m_State.ScrollWheelValue + wheelDelta, leftButton ?? m_State.LeftButton);
        }

        /// <summary>Moves the cursor within the game's window.</summary>
        public static void SetPosition(int x, int y)
        {
            SetState(x, y, null, 0);
            if (Window != null && Window.IsHandleCreated && Window.ContainsFocus)
            {
                System.Windows.Forms.Cursor.Position = Window.PointToScreen(new System.Drawing.Point(x, y));
            }
        }
    }

    public enum Buttons
    {
        DPadUp = 1, DPadDown = 2, DPadLeft = 4, DPadRight = 8, Start = 16, Back = 32,
        RightStick = 128, LeftShoulder = 256, RightShoulder = 512, A = 4096,
        B = 8192, X = 16384, Y = 32768
    }

    public struct GamePadButtons
    {
        readonly Buttons m_Buttons;

        public GamePadButtons(Buttons buttons) { m_Buttons = buttons; }

        ButtonState Of(Buttons button) { return (m_Buttons & button) != 0 ? ButtonState.Pressed : ButtonState.Released; }

        public ButtonState A { get { return Of(Buttons.A); } }
        public ButtonState Y { get { return Of(Buttons.Y); } }
        public ButtonState LeftShoulder { get { return Of(Buttons.LeftShoulder); } }
        public ButtonState RightShoulder { get { return Of(Buttons.RightShoulder); } }
    }

    public struct GamePadDPad
    {
        public GamePadDPad(ButtonState up, ButtonState down, ButtonState left, ButtonState right) : this()
        {
            Up = up; Down = down; Left = left; Right = right;
        }

        public ButtonState Up { get; private set; }
        public ButtonState Down { get; private set; }
        public ButtonState Left { get; private set; }
        public ButtonState Right { get; private set; }
    }

    public struct GamePadThumbSticks
    {
        public GamePadThumbSticks(Vector2 left, Vector2 right) : this() { Left = left; Right = right; }

        public Vector2 Left { get; private set; }
        public Vector2 Right { get; private set; }
    }

    public struct GamePadTriggers
    {
        public GamePadTriggers(float left, float right) : this() { Left = left; Right = right; }

        public float Left { get; private set; }
        public float Right { get; private set; }
    }

    public struct GamePadState
    {
        readonly Buttons m_Buttons;

        public GamePadState(Vector2 leftThumbStick, Vector2 rightThumbStick, float leftTrigger, float rightTrigger, params Buttons[] buttons) : this()
        {
            foreach (Buttons button in buttons) m_Buttons |= button;
            IsConnected = true;
            ThumbSticks = new GamePadThumbSticks(leftThumbStick, rightThumbStick);
            Triggers = new GamePadTriggers(leftTrigger, rightTrigger);
        }

        public bool IsConnected { get; private set; }
        public GamePadThumbSticks ThumbSticks { get; private set; }
        public GamePadTriggers Triggers { get; private set; }
        public GamePadButtons Buttons { get { return new GamePadButtons(m_Buttons); } }

        public GamePadDPad DPad
        {
            get
            {
                return new GamePadDPad(Of(Input.Buttons.DPadUp), Of(Input.Buttons.DPadDown), Of(Input.Buttons.DPadLeft), Of(Input.Buttons.DPadRight));
            }
        }

        ButtonState Of(Buttons button) { return IsButtonDown(button) ? ButtonState.Pressed : ButtonState.Released; }

        public bool IsButtonDown(Buttons button) { return (m_Buttons & button) == button; }
        public bool IsButtonUp(Buttons button) { return !IsButtonDown(button); }

        public static bool operator ==(GamePadState a, GamePadState b)
        {
            return a.m_Buttons == b.m_Buttons && a.IsConnected == b.IsConnected && a.ThumbSticks.Equals(b.ThumbSticks) && a.Triggers.Equals(b.Triggers);
        }

        public static bool operator !=(GamePadState a, GamePadState b) { return !(a == b); }
        public override bool Equals(object obj) { return obj is GamePadState && (GamePadState)obj == this; }
        public override int GetHashCode() { return (int)m_Buttons; }
    }

    public static class GamePad
    {
        static GamePadState m_State;

        /// <summary>A disconnected pad, unless a state was handed in with SetState.</summary>
        public static GamePadState GetState(PlayerIndex playerIndex) { return m_State; }

        /// <summary>For a test or a try: the state the pad answers from now on.</summary>
        public static void SetState(GamePadState state) { m_State = state; }
    }
}
