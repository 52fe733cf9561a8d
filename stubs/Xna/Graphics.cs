// Stand-in for XNA Game Studio 3.1 (Microsoft.Xna.Framework.Graphics): nothing is drawn. Sizes,
// formats and the objects the game reads back (effect parameters, render target textures, model
// bones and meshes) are real.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace Microsoft.Xna.Framework.Graphics
{
    public enum ClearOptions { Target = 1, DepthBuffer = 2, Stencil = 4 }
    public enum CullMode { None = 1, CullClockwiseFace = 2, CullCounterClockwiseFace = 3 }
    public enum DepthFormat { Unknown, Depth24Stencil8 }
    public enum DeviceType { Hardware = 1 }
    public enum MultiSampleType { None }
    public enum PrimitiveType { LineList = 2, TriangleList = 4 }
    public enum QueryUsages { None }
    public enum RenderTargetUsage { DiscardContents, PreserveContents }
    public enum ResourceType { RenderTarget = 8 }
    public enum SaveStateMode { None, SaveState }
    public enum SpriteBlendMode { None, AlphaBlend, Additive }
    public enum SpriteEffects { None }
    public enum SpriteSortMode { Deferred, Immediate, Texture, BackToFront, FrontToBack }
    public enum SurfaceFormat { Color = 1, Single = 9 }
    public enum TextureUsage { None }

    public struct Color
    {
        /// <summary>
        /// Alpha is dropped, and the struct has no A; XNA's Color keeps it.
        /// </summary>
        public Color(byte r, byte g, byte b, byte a) : this() { R = r; G = g; B = b; }
        public Color(byte r, byte g, byte b) : this(r, g, b, 255) { }

        public byte R { get; private set; }
        public byte G { get; private set; }
        public byte B { get; private set; }

        public static Color Black { get { return new Color(0, 0, 0); } }
        public static Color Red { get { return new Color(255, 0, 0); } }
        public static Color White { get { return new Color(255, 255, 255); } }
    }

    public struct Viewport
    {
        public int Width { get; set; }
        public int Height { get; set; }
        public float MinDepth { get; set; }
        public float MaxDepth { get; set; }
    }

    public class PresentationParameters
    {
        public int BackBufferWidth { get; set; }
        public int BackBufferHeight { get; set; }
        public int MultiSampleQuality { get; set; }
        public MultiSampleType MultiSampleType { get; set; }
        public RenderTargetUsage RenderTargetUsage { get; set; }
    }

    public class DisplayMode
    {
        public DisplayMode(int width, int height) { Width = width; Height = height; }

        public int Width { get; private set; }
        public int Height { get; private set; }
        public SurfaceFormat Format { get { return SurfaceFormat.Color; } }
    }

    public class DisplayModeCollection : List<DisplayMode> { }

    public class GraphicsAdapter
    {
        public static readonly GraphicsAdapter DefaultAdapter = new GraphicsAdapter();

        /// <summary>The screen's size.</summary>
        public DisplayMode CurrentDisplayMode
        {
            get
            {
                System.Drawing.Rectangle screen = System.Windows.Forms.Screen.PrimaryScreen.Bounds;
                return new DisplayMode(screen.Width, screen.Height);
            }
        }

        /// <summary>The usual sizes that fit the screen, then the screen's own.</summary>
        public DisplayModeCollection SupportedDisplayModes
        {
            // A fixed list derived from the primary screen's size; XNA lists the modes the adapter
            // reports, each with its own format.
            get
            {
                DisplayMode current = CurrentDisplayMode;
                DisplayModeCollection modes = new DisplayModeCollection();
                foreach (int[] size in new[] { new[] { 800, 600 }, new[] { 1024, 768 }, new[] { 1280, 1024 } })
                {
                    if (size[0] <= current.Width && size[1] <= current.Height && size[0] != current.Width)
                        modes.Add(new DisplayMode(size[0], size[1]));
                }
                modes.Add(current);
                return modes;
            }
        }

        public bool CheckDeviceFormat(DeviceType deviceType, SurfaceFormat adapterFormat, TextureUsage usage, QueryUsages queryUsages, ResourceType resourceType, SurfaceFormat checkFormat)
        {
            // Always true here, whatever the formats; XNA asks the adapter and gives false for a
            // format the hardware cannot use.
            return true;
        }

        public bool CheckDepthStencilMatch(DeviceType deviceType, SurfaceFormat adapterFormat, SurfaceFormat renderTargetFormat, DepthFormat depthStencilFormat)
        {
            // Always true here; XNA gives false for a depth format the adapter cannot pair with
            // the render target format.
            return true;
        }
    }

    public class RenderState
    {
        public bool AlphaBlendEnable { get; set; }
        public bool DepthBufferEnable { get; set; }
        public CullMode CullMode { get; set; }
    }

    public class GraphicsDevice
    {
        public GraphicsDevice(PresentationParameters presentationParameters)
        {
            PresentationParameters = presentationParameters;
            RenderState = new RenderState();
            DepthStencilBuffer = new DepthStencilBuffer(this, presentationParameters.BackBufferWidth, presentationParameters.BackBufferHeight, DepthFormat.Depth24Stencil8);
        }

        public PresentationParameters PresentationParameters { get; private set; }
        public RenderState RenderState { get; private set; }
        public DepthStencilBuffer DepthStencilBuffer { get; set; }
        public VertexDeclaration VertexDeclaration { get; set; }
        public Viewport Viewport { get; set; }
        public DisplayMode DisplayMode { get { return GraphicsAdapter.DefaultAdapter.CurrentDisplayMode; } }

        public void Clear(ClearOptions options, Color color, float depth, int stencil) { }
        public void SetRenderTarget(int renderTargetIndex, RenderTarget2D renderTarget) { }
        public void ResolveBackBuffer(ResolveTexture2D destination) { }
        public void DrawUserPrimitives<T>(PrimitiveType primitiveType, T[] vertexData, int vertexOffset, int primitiveCount) { }
        public void DrawUserIndexedPrimitives<T>(PrimitiveType primitiveType, T[] vertexData, int vertexOffset, int numVertices, short[] indexData, int indexOffset, int primitiveCount) { }
    }

    public class DepthStencilBuffer : IDisposable
    {
        public DepthStencilBuffer(GraphicsDevice graphicsDevice, int width, int height, DepthFormat format)
            : this(graphicsDevice, width, height, format, MultiSampleType.None, 0) { }

        /// <summary>
        /// Width and height are dropped here; XNA's buffer keeps them as Width and Height.
        /// </summary>
        public DepthStencilBuffer(GraphicsDevice graphicsDevice, int width, int height, DepthFormat format, MultiSampleType multiSampleType, int multiSampleQuality)
        {
            Format = format;
            MultiSampleType = multiSampleType;
            MultiSampleQuality = multiSampleQuality;
        }

        public DepthFormat Format { get; private set; }
        public MultiSampleType MultiSampleType { get; private set; }
        public int MultiSampleQuality { get; private set; }

        public void Dispose() { }
    }

    public class Texture : IDisposable
    {
        public void Dispose() { }
    }

    public class Texture2D : Texture
    {
        public Texture2D(GraphicsDevice graphicsDevice, int width, int height)
        {
            Width = width;
            Height = height;
        }

        public int Width { get; private set; }
        public int Height { get; private set; }
    }

    public class Texture3D : Texture { }

    public class ResolveTexture2D : Texture2D
    {
        public ResolveTexture2D(GraphicsDevice graphicsDevice, int width, int height, int numberLevels, SurfaceFormat format)
            : base(graphicsDevice, width, height) { }
    }

    public class RenderTarget : IDisposable
    {
        public GraphicsDevice GraphicsDevice { get; protected set; }
        public int Width { get; protected set; }
        public int Height { get; protected set; }
        public int MultiSampleQuality { get; protected set; }
        public MultiSampleType MultiSampleType { get; protected set; }
        public SurfaceFormat Format { get; protected set; }

        public void Dispose() { }
    }

    public class RenderTarget2D : RenderTarget
    {
        public RenderTarget2D(GraphicsDevice graphicsDevice, int width, int height, int numberLevels, SurfaceFormat format, MultiSampleType multiSampleType, int multiSampleQuality)
        {
            GraphicsDevice = graphicsDevice;
            Width = width;
            Height = height;
            Format = format;
            MultiSampleType = multiSampleType;
            MultiSampleQuality = multiSampleQuality;
        }

        public RenderTarget2D(GraphicsDevice graphicsDevice, int width, int height, int numberLevels, SurfaceFormat format, RenderTargetUsage usage)
            : this(graphicsDevice, width, height, numberLevels, format, MultiSampleType.None, 0) { }

        public Texture2D GetTexture() { return new Texture2D(GraphicsDevice, Width, Height); }
    }

    public class SpriteFont { }

    public class SpriteBatch : IDisposable
    {
        public SpriteBatch(GraphicsDevice graphicsDevice) { }

        public void Begin() { }
        public void Begin(SpriteBlendMode blendMode, SpriteSortMode sortMode, SaveStateMode stateMode) { }
        public void End() { }
        public void Draw(Texture2D texture, Rectangle destinationRectangle, Color color) { }
        public void Draw(Texture2D texture, Rectangle destinationRectangle, Rectangle? sourceRectangle, Color color) { }
        public void Draw(Texture2D texture, Vector2 position, Color color) { }
        public void Draw(Texture2D texture, Vector2 position, Rectangle? sourceRectangle, Color color) { }
        public void Draw(Texture2D texture, Vector2 position, Rectangle? sourceRectangle, Color color, float rotation, Vector2 origin, float scale, SpriteEffects effects, float layerDepth) { }
        public void DrawString(SpriteFont spriteFont, string text, Vector2 position, Color color) { }
        public void DrawString(SpriteFont spriteFont, string text, Vector2 position, Color color, float rotation, Vector2 origin, float scale, SpriteEffects effects, float layerDepth) { }
        public void Dispose() { }
    }

    public struct VertexElement { }

    public struct VertexPositionColor
    {
        public static readonly VertexElement[] VertexElements = new VertexElement[2];

        public Vector3 Position;
        public Color Color;

        public VertexPositionColor(Vector3 position, Color color) { Position = position; Color = color; }
    }

    public struct VertexPositionTexture
    {
        public static readonly VertexElement[] VertexElements = new VertexElement[2];

        public Vector3 Position;
        public Vector2 TextureCoordinate;

        public VertexPositionTexture(Vector3 position, Vector2 textureCoordinate) { Position = position; TextureCoordinate = textureCoordinate; }
    }

    public class VertexDeclaration : IDisposable
    {
        public VertexDeclaration(GraphicsDevice graphicsDevice, VertexElement[] elements) { }

        public void Dispose() { }
    }

    public class EffectParameter
    {
        public void SetValue(float value) { }
        public void SetValue(int value) { }
        public void SetValue(Matrix value) { }
        public void SetValue(Texture value) { }
        public void SetValue(Vector3 value) { }
        public void SetValue(Vector4 value) { }
    }

    /// <summary>Answers any name, keeping one parameter a name.</summary>
    public class EffectParameterCollection
    {
        readonly Dictionary<string, EffectParameter> m_Parameters = new Dictionary<string, EffectParameter>();

        public EffectParameter this[string name]
        {
            // Any name gives a parameter here, one per name; XNA gives null for a name the effect
            // does not declare.
            get
            {
                EffectParameter parameter;
                if (!m_Parameters.TryGetValue(name, out parameter)) m_Parameters[name] = parameter = new EffectParameter();
                return parameter;
            }
        }
    }

    public class EffectPass
    {
        public void Begin() { }
        public void End() { }
    }

    public class EffectPassCollection : List<EffectPass> { }

    public class EffectTechnique
    {
        public EffectTechnique()
        {
            Passes = new EffectPassCollection { new EffectPass() };
        }

        public EffectPassCollection Passes { get; private set; }
    }

    /// <summary>Answers any name, keeping one technique a name.</summary>
    public class EffectTechniqueCollection
    {
        readonly Dictionary<string, EffectTechnique> m_Techniques = new Dictionary<string, EffectTechnique>();

        public EffectTechnique this[string name]
        {
            // Any name gives a technique with one pass here; XNA gives null for a technique the
            // effect does not define.
            get
            {
                EffectTechnique technique;
                if (!m_Techniques.TryGetValue(name, out technique)) m_Techniques[name] = technique = new EffectTechnique();
                return technique;
            }
        }
    }

    public class Effect
    {
        public Effect()
        {
            Parameters = new EffectParameterCollection();
            Techniques = new EffectTechniqueCollection();
            CurrentTechnique = Techniques["Default"];
        }

        public EffectParameterCollection Parameters { get; private set; }
        public EffectTechniqueCollection Techniques { get; private set; }
        public EffectTechnique CurrentTechnique { get; set; }

        public void Begin() { }
        public void End() { }
    }

    public class BasicEffect : Effect
    {
        public bool PreferPerPixelLighting { get; set; }
        public Texture2D Texture { get; set; }

        public void EnableDefaultLighting() { }
    }

    public class ModelBone
    {
        public ModelBone(string name, int index, ModelBone parent)
        {
            Name = name;
            Index = index;
            Parent = parent;
            Transform = Matrix.Identity;
        }

        public string Name { get; private set; }
        public int Index { get; private set; }
        public ModelBone Parent { get; private set; }
        public Matrix Transform { get; set; }
    }

    /// <summary>A bone name the model lacks is answered by a bone at the model's root, kept for
    /// that name, so the game can read and write its transform.</summary>
    public class ModelBoneCollection : ReadOnlyCollection<ModelBone>
    {
        readonly Dictionary<string, ModelBone> m_Missing = new Dictionary<string, ModelBone>();

        public ModelBoneCollection(IList<ModelBone> bones) : base(bones) { }

        public ModelBone this[string name]
        {
            get
            {
                // For a name no bone has, XNA's collection throws KeyNotFoundException instead.
                foreach (ModelBone bone in this) if (bone.Name == name) return bone;
                ModelBone missing;
                if (!m_Missing.TryGetValue(name, out missing)) m_Missing[name] = missing = new ModelBone(name, 0, this[0]);
                return missing;
            }
        }
    }

    public class ModelEffectCollection : ReadOnlyCollection<Effect>
    {
        public ModelEffectCollection(IList<Effect> effects) : base(effects) { }
    }

    public class ModelMeshPart
    {
        public Effect Effect { get; set; }
    }

    public class ModelMeshPartCollection : ReadOnlyCollection<ModelMeshPart>
    {
        public ModelMeshPartCollection(IList<ModelMeshPart> parts) : base(parts) { }
    }

    public class ModelMesh
    {
        public ModelMesh(ModelBone parentBone, BoundingSphere boundingSphere, IList<ModelMeshPart> parts)
        {
            ParentBone = parentBone;
            BoundingSphere = boundingSphere;
            MeshParts = new ModelMeshPartCollection(parts);
        }

        public ModelBone ParentBone { get; private set; }
        public BoundingSphere BoundingSphere { get; private set; }
        public ModelMeshPartCollection MeshParts { get; private set; }
        public object Tag { get; set; }

        public ModelEffectCollection Effects
        {
            get
            {
                List<Effect> effects = new List<Effect>();
                foreach (ModelMeshPart part in MeshParts) if (part.Effect != null && !effects.Contains(part.Effect)) effects.Add(part.Effect);
                return new ModelEffectCollection(effects);
            }
        }

        public void Draw() { }
    }

    public class ModelMeshCollection : ReadOnlyCollection<ModelMesh>
    {
        public ModelMeshCollection(IList<ModelMesh> meshes) : base(meshes) { }
    }

    public class Model
    {
        /// <summary>A model of the given bones (the first is the root) and meshes.</summary>
        public Model(IList<ModelBone> bones, IList<ModelMesh> meshes)
        {
            Bones = new ModelBoneCollection(bones);
            Meshes = new ModelMeshCollection(meshes);
        }

        /// <summary>A blank model: one root bone and no meshes.</summary>
        public Model() : this(new[] { new ModelBone("Root", 0, null) }, new ModelMesh[0]) { }

        public ModelBoneCollection Bones { get; private set; }
        public ModelMeshCollection Meshes { get; private set; }

        public void CopyAbsoluteBoneTransformsTo(Matrix[] destinationBoneTransforms)
        {
            foreach (ModelBone bone in Bones)
            {
                destinationBoneTransforms[bone.Index] = bone.Parent == null
                    ? bone.Transform : bone.Transform * destinationBoneTransforms[bone.Parent.Index];
            }
        }
    }
}
