using System;
using System.Collections.Generic;
using System.IO;
using Bash;
using Bash.Managers;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Bash.Utils;
using Microsoft.Xna.Framework.Input;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Bash.Tests
{
    /// <summary>
    /// Runs the real Main on the stand-in one frame at a time, with keys pressed through the
    /// keyboard stand-in as the window's events would.
    /// </summary>
    public sealed class GameRun : IDisposable
    {
        /// <summary>The settings the game starts each test with, as IniWriter writes them.</summary>
        public const string DefaultSettings = "[screen]\nscreen_width = 1024\nscreen_height = 768\nfullscreen = false\nbrightness = 30\n"
            + "[quality]\nshadows = medium\n[keys]\nforward = 87\nbackward = 83\nstrafe_left = 65\nstrafe_right = 68\njump = 32\naction = 70\n"
            + "[other]\nmouse_sensitivity = 70\ninvert_y_axis = false\ninvert_x_axis = false\n";

        public readonly Main Game;

        public GameRun()
        {
            File.WriteAllText(SettingsFile, DefaultSettings);
            Game = new Main();
            Game.Tick();
        }

        /// <summary>settings.ini in the save-game container, found as IniReader finds it.</summary>
        public static string SettingsFile
        {
            get
            {
                var device = Guide.EndShowStorageDeviceSelector(Guide.BeginShowStorageDeviceSelector(PlayerIndex.One, null, null));
                using (var container = device.OpenContainer("Bash")) return Path.Combine(container.Path, "settings.ini");
            }
        }

        /// <summary>The current screen, or NONE while the game itself has control.</summary>
        public GAMESCREENTYPE Screen
        {
            get { return GameScreenManager.IsDrawing() ? GameScreenManager.GetCurrentScreenType() : GAMESCREENTYPE.NONE; }
        }

        /// <summary>From the intro, past the start menu, into play.</summary>
        public void StartNewGame()
        {
            Press(Keys.Enter);
            Press(Keys.Enter);
        }

        /// <summary>Presses each key in turn, with a pause of 150 ms after each so that a screen
        /// opened by one takes the next.</summary>
        public void Type(params Keys[] keys)
        {
            foreach (Keys key in keys)
            {
                Press(key);
                Frames(9);
            }
        }

        public void Frames(int count)
        {
            for (int i = 0; i < count; i++) Game.Tick();
        }

        /// <summary>The level's collision mesh as the content processor tags it: a floor at height
        /// y from -1000 to 1000 on X and Z, and, with wallZ, a wall across Z = wallZ.</summary>
        public static void Ground(float y, float? wallZ = null)
        {
            var vertices = new List<Vector3> {
                new Vector3(-1000, y, -1000), new Vector3(1000, y, -1000), new Vector3(1000, y, 1000),
                new Vector3(-1000, y, -1000), new Vector3(1000, y, 1000), new Vector3(-1000, y, 1000) };
            if (wallZ.HasValue)
            {
                float z = wallZ.Value;
                vertices.AddRange(new[] {
                    new Vector3(-100, y, z), new Vector3(100, y, z), new Vector3(100, y + 10, z),
                    new Vector3(-100, y, z), new Vector3(100, y + 10, z), new Vector3(-100, y + 10, z) });
            }
            var root = new ModelBone("Root", 0, null);
            var mesh = new ModelMesh(root, new BoundingSphere(Vector3.Zero, 150), new ModelMeshPart[0]);
            mesh.Tag = new Dictionary<string, object> {
                { "BoundingBox", new BoundingBox(new Vector3(-1000, y, -1000), new Vector3(1000, y + 10, 1000)) },
                { "Vertices", vertices.ToArray() } };
            Physics.HitMesh.Model = new Model(new[] { root }, new[] { mesh });
        }

        /// <summary>Gives an object of a blank model the box its mesh would give it: from its feet
        /// up to the height, one unit wide.</summary>
        public static void GiveHeight(Bash.GameObjects.GameObject obj, float height)
        {
            var box = (Vector3[])Field(obj, "AABB");
            box[0] = new Vector3(-0.5f, 0, -0.5f);
            box[7] = new Vector3(0.5f, height, 0.5f);
        }

        /// <summary>A private field of the game's, for what the game shows only on screen.</summary>
        public static object Field(object owner, string name)
        {
            var flags = System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Public
                | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Static;
            for (Type type = owner as Type ?? owner.GetType(); type != null; type = type.BaseType)
            {
                var field = type.GetField(name, flags);
                if (field != null) return field.GetValue(owner is Type ? null : owner);
            }
            throw new ArgumentException(name);
        }

        /// <summary>Pad buttons down for one frame, then released.</summary>
        public void PressPad(Buttons button)
        {
            GamePad.SetState(new GamePadState(Vector2.Zero, Vector2.Zero, 0, 0, button));
            Game.Tick();
            GamePad.SetState(new GamePadState());
            Game.Tick();
        }

        /// <summary>Key down for one frame, then up for one frame.</summary>
        public void Press(Keys key)
        {
            Keyboard.SetKey(key, true);
            Game.Tick();
            Keyboard.SetKey(key, false);
            Game.Tick();
        }

        public void Dispose()
        {
            foreach (Keys key in Keyboard.GetState().GetPressedKeys()) Keyboard.SetKey(key, false);
            Main.Quit();
            Game.Tick();
            Game.Dispose();
        }
    }
}
