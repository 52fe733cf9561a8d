/*
 * Base for drawable scene objects. Load pulls a model through the shared ContentManager, puts one
 * shader on every mesh part, stores each mesh's diffuse texture in a dictionary on the mesh tag,
 * caches the absolute bone transforms and builds a model-space box from the mesh spheres. Draw
 * fills View, Projection and World on each effect. For custom shaders it also binds the tagged
 * textures and picks the technique from Technique or from the shadow-map flag. The World property
 * combines Position, Rotation and Scale, and BoundingBox uses it to move the cached box into world
 * space.
 */
using Bash.CameraNS;
using Bash.Utils;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Graphics;

using System;
using System.Collections.Generic;


namespace Bash.GameObjects
{
    //------------------------------------------------------------------
    public class GameObject
    {
        /// <summary>
        /// Shared by every game object; Content must be set before any Load call.
        /// </summary>
        public        static   GraphicsDevice  GraphicsDevice;
        public        static   ContentManager  Content;
        public        static   Main            Game;
        /// <summary>
        /// Null until Load, and Draw dereferences it, so Load must come first.
        /// </summary>
        public                 Model           Model;
        public                 AudioEmitter    AudioEmitter;
        public                 Vector3         Position                    = Vector3.Zero;
        public                 Vector3         Rotation                    = Vector3.Zero;
        public                 Vector3         Direction                   = Vector3.Zero;
        public                 float           Scale                       = 1f;
        public                 TECHNIQUE       Technique                   = TECHNIQUE.Shadow;
        /// <summary>
        /// Sized to the model's bone count in Load and refilled with absolute bone transforms on
        /// every Draw.
        /// </summary>
        private                Matrix[]        m_BoneTransforms            = null;
        /// <summary>
        /// The eight corners of the model-space box built by CalcAABB. Bit 0 of the index selects
        /// max X, bit 1 max Z and bit 2 max Y, so index 0 is the minimum corner and 7 the maximum.
        /// </summary>
        protected              Vector3[ ]      AABB                        = new Vector3[8];
        /// <summary>
        /// While this stays at identity, Draw uses the World property built from Position, Rotation
        /// and Scale instead.
        /// </summary>
        protected              Matrix          m_World                     = Matrix.Identity;
        /// <summary>
        /// When set, Draw switches custom shaders to the ShadowMap technique and binds no textures.
        /// </summary>
        protected              bool            m_RenderShadowMap           = false;
        protected              Texture2D       m_SpecularTexture           = null;
        protected              Physics         m_Physics                   = null;

        //------------------------------------------------------------------
        public virtual void Draw( GameTime gameTime, Matrix? view, Matrix? projection )
        {
            Model.CopyAbsoluteBoneTransformsTo( m_BoneTransforms );

            // A null view or projection means use the camera's current one.
            view       = !view.HasValue       ? Camera.View       : view;
            projection = !projection.HasValue ? Camera.Projection : projection;

            // render mesh with custom shader
            foreach( ModelMesh mesh in Model.Meshes )
            {                
                foreach( Effect e in mesh.Effects )
                {
                    e.Parameters[ "View"       ].SetValue( view.Value       );
                    e.Parameters[ "Projection" ].SetValue( projection.Value );
                    // Each mesh is placed first by its parent bone's absolute transform, then by
                    // the object's world matrix.
                    e.Parameters[ "World"      ].SetValue( m_BoneTransforms[mesh.ParentBone.Index] * ( m_World == Matrix.Identity ? World : m_World ) );

                    // BasicEffect meshes get default per-pixel lighting and palette effects are
                    // left as configured. Any other effect is treated as the custom shader and
                    // receives textures and a technique.
                    BasicEffect basicEffect = e as BasicEffect;
                    if (basicEffect != null)
                    {
                        basicEffect.EnableDefaultLighting();
                        basicEffect.PreferPerPixelLighting = true;
                    }
                    else if( e is Xclna.Xna.Animation.BasicPaletteEffect )
                    {
                    }
                    else
                    {
                        // in case the game object has more meshes, the diffuse texture is held in different places
                        if( ( !m_RenderShadowMap ) && ( mesh.Tag != null ) && ( mesh.Tag is Dictionary<string, object> ) )
                        {
                            // The textures come from the dictionary PrepareShader stores on the
                            // mesh tag, so ChangeDiffuseTexture takes effect on the next draw.
                            Dictionary<string, object> tag = ( Dictionary<string, object> )mesh.Tag;

                            e.Parameters[ "DiffuseTexture" ].SetValue( ( Texture2D )tag[ "DiffuseTexture" ] );

                            e.Parameters[ "SpecularTexture" ].SetValue( m_SpecularTexture );
                        }

                        if (m_RenderShadowMap)
                        {
                            e.CurrentTechnique = e.Techniques[EffectHelper.GetTechnique(TECHNIQUE.ShadowMap)];
                        }
                        else
                        {
                            e.CurrentTechnique = e.Techniques[EffectHelper.GetTechnique(this.Technique)];
                        }
                    }
                }    
                mesh.Draw();
            }

        }

        //------------------------------------------------------------------
        public BoundingBox BoundingBox
        {
            get
            {
                // Only the minimum and maximum corners are transformed into world space.
                BoundingBox bb = new BoundingBox(AABB[0], AABB[7]);

                bb.Min = Vector3.Transform(bb.Min, World);
                bb.Max = Vector3.Transform(bb.Max, World);

                // Rotation or negative scale can flip which corner is smaller. A yaw of π maps min
                // (-1,0,-1) to (1,0,1) and max (1,1,1) to (-1,1,-1), so X and Z get swapped back
                // here.
                if( bb.Min.X > bb.Max.X )
                {
                    float f = bb.Min.X;
                    bb.Min.X = bb.Max.X;
                    bb.Max.X = f;
                }
                if( bb.Min.Y > bb.Max.Y )
                {
                    float f = bb.Min.Y;
                    bb.Min.Y = bb.Max.Y;
                    bb.Max.Y = f;
                }
                if( bb.Min.Z > bb.Max.Z )
                {
                    float f = bb.Min.Z;
                    bb.Min.Z = bb.Max.Z;
                    bb.Max.Z = f;
                }

                return bb;
            }
        }

        //------------------------------------------------------------------
        public virtual void Update( GameTime gameTime )
        {
            // The base update only keeps the audio emitter on the object's position and facing.
            UpdateAudioEmitter();
        }

        //------------------------------------------------------------------
        protected void UpdateAudioEmitter()
        {
            // AudioEmitter is created in Load, so before loading this does nothing.
            if( AudioEmitter != null )
            {
                AudioEmitter.Position = Position;
                AudioEmitter.Forward  = Direction;
            }
        }

        //------------------------------------------------------------------
        public virtual void Reset( Vector3 position )
        {
            // Needs m_Physics, which this class leaves null; only types that assign it can be
            // reset.
            m_Physics.Reset( position );
        }

        //-------------------------------------------------------------
        public void Draw( GameTime gameTime )
        {
            // Passing null for both makes Draw use the camera matrices.
            Draw( gameTime, null, null );
        }

        //------------------------------------------------------------------
        public virtual void Load( string filename, Effect shader )
        {
            // Order matters. The shader is swapped in before any draw, and the bone transforms
            // must exist before CalcAABB reads them.
            Model = Content.Load<Model>( filename );

            // load a shader
            PrepareShader( shader );

            m_BoneTransforms                 = new Matrix[Model.Bones.Count];
            Model.CopyAbsoluteBoneTransformsTo( m_BoneTransforms );

            // Calc AABB
            CalcAABB();

            // Each Load creates a fresh emitter whose up vector is the Y axis.
            AudioEmitter = new AudioEmitter();
            AudioEmitter.Up = Vector3.Up;
        }

        //------------------------------------------------------------------
        private void CalcAABB()
        {
            Vector3 min      = new Vector3();
            Vector3 max      = new Vector3();
            min              = Vector3.Zero;
            max              = Vector3.Zero;
            // The merge starts from a zero-size box at the origin, so the result always contains
            // the origin. For example, one mesh sphere at (0,2,0) with radius 1 and no bone
            // translation gives min (-1,0,-1) and max (1,3,1).
            BoundingBox worldBB       = new BoundingBox();
            worldBB.Max      = max;
            worldBB.Min      = min;

            foreach( ModelMesh mesh in Model.Meshes )
            {
                // Each mesh sphere becomes a cube, then is shifted by the bone translation only;
                // rotation and scale of the bone are not applied to its extent. The box stays in
                // model space, since BoundingBox applies World.
                BoundingBox meshBB  = BoundingBox.CreateFromSphere( mesh.BoundingSphere );
                meshBB.Min          = ( meshBB.Min + m_BoneTransforms[mesh.ParentBone.Index].Translation );
                meshBB.Max          = ( meshBB.Max + m_BoneTransforms[mesh.ParentBone.Index].Translation );
                worldBB             = BoundingBox.CreateMerged( worldBB, meshBB );
            }

            AABB[ 0 ] = worldBB.Min;
            AABB[ 1 ] = new Vector3( worldBB.Max.X, worldBB.Min.Y, worldBB.Min.Z );
            AABB[ 2 ] = new Vector3( worldBB.Min.X, worldBB.Min.Y, worldBB.Max.Z );
            AABB[ 3 ] = new Vector3( worldBB.Max.X, worldBB.Min.Y, worldBB.Max.Z );
            AABB[ 4 ] = new Vector3( worldBB.Min.X, worldBB.Max.Y, worldBB.Min.Z );
            AABB[ 5 ] = new Vector3( worldBB.Max.X, worldBB.Max.Y, worldBB.Min.Z );
            AABB[ 6 ] = new Vector3( worldBB.Min.X, worldBB.Max.Y, worldBB.Max.Z );
            AABB[ 7 ] = worldBB.Max;
        }

        //------------------------------------------------------------------
        public Matrix World
        {
            get
            {
                // Rotation.Y is yaw, X is pitch and Z is roll. With XNA's row vectors, r * s * t
                // rotates first, then scales, then translates.
                Matrix r = Matrix.CreateFromYawPitchRoll( Rotation.Y, Rotation.X, Rotation.Z );
                Matrix t = Matrix.CreateTranslation( Position );

                float scale = Scale;

                Matrix s = Matrix.CreateScale( scale );
                
                Matrix m = r * s * t;

                return m;
            }
        }

        //------------------------------------------------------------------
        private void PrepareShader( Effect shader )
        {
            foreach( ModelMesh mesh in Model.Meshes )
            {
                // A mesh with no effects ends the whole method, so later meshes keep their own
                // effects and get no tag.
                if( mesh.Effects.Count == 0 )
                    return;

                // if there is no shader specified get one
                if( mesh.Effects[0] is BasicEffect )
                {
                    foreach( BasicEffect beffect in mesh.Effects )
                    {
                        // set tag to access data, if no tag is set and difuse and specular texture
                        if( mesh.Tag == null )
                        {
                            // The first BasicEffect of a mesh creates the tag. Later effects of
                            // that mesh find the key and add nothing, so the tag holds the first
                            // effect's texture.
                            Dictionary<string, object> texDic = new Dictionary<string, object>();
                            texDic.Add( "DiffuseTexture",         beffect.Texture );
                            // The saved copy lets RevertToOriginalDiffuseTexture undo
                            // ChangeDiffuseTexture.
                            texDic.Add( "OriginalDiffuseTexture", beffect.Texture );
                            mesh.Tag = texDic;

                        }
                        // if we already have a tag set via the worker
                        if( mesh.Tag is Dictionary<string, object> )
                        {
                            Dictionary<string, object> tag = mesh.Tag as Dictionary<string, object>;
                            // if diffuse texture already exists don't add it
                            if( !tag.ContainsKey( "DiffuseTexture" ) )
                            {
                                tag.Add( "DiffuseTexture",         beffect.Texture );
                                tag.Add( "OriginalDiffuseTexture", beffect.Texture );
                                mesh.Tag = tag;
                            }
                        }


                        // With no shader given, the first effect found becomes the shader. It then
                        // stays for every later mesh, because shader is no longer null.
                        if( shader == null )
                            shader = beffect;
                    }
                }
                else if( mesh.Effects[0] is Xclna.Xna.Animation.BasicPaletteEffect )
                {
                    foreach( Xclna.Xna.Animation.BasicPaletteEffect beffect in mesh.Effects )
                    {
                        if( mesh.Tag == null )
                        {
                            Dictionary<string, object> texDic = new Dictionary<string, object>();
                            texDic.Add( "DiffuseTexture",         beffect.Texture );
                            texDic.Add( "OriginalDiffuseTexture", beffect.Texture );
                            mesh.Tag = texDic;
                        }

                        if( shader == null )
                            shader = beffect;
                    }
                  
                }

                // Every mesh part is switched to the chosen shader, replacing its own effect.
                foreach( ModelMeshPart meshpart in mesh.MeshParts )
                    meshpart.Effect = shader;
                
            }
        }

        //------------------------------------------------------------------
        public void ChangeDiffuseTexture( Texture2D texture )
        {
            foreach( ModelMesh mesh in Model.Meshes )
            {
                // Only meshes with a tag are changed, and Draw reads the new texture for custom
                // shaders only.
                Dictionary<string, object> tag = mesh.Tag as Dictionary<string, object>;

                if( mesh.Tag != null )
                    tag[ "DiffuseTexture" ] = texture;
            }
        }

        //------------------------------------------------------------------
        public void RevertToOriginalDiffuseTexture()
        {
            // set back to original texture
            foreach( ModelMesh mesh in Model.Meshes )
            {
                // Copies the saved original back into the slot Draw reads.
                Dictionary<string, object> tag = mesh.Tag as Dictionary<string, object>;

                if( mesh.Tag != null )
                    tag[ "DiffuseTexture" ] = tag[ "OriginalDiffuseTexture" ];
            }
        }

        //------------------------------------------------------------------
        public void EnableShadowMapRendering( bool enable )
        {
            m_RenderShadowMap = enable;
        }

        //------------------------------------------------------------------
        public void SetSpecularTexture( string filename  )
        {
            // Draw binds this texture as SpecularTexture on custom-shader meshes that carry a
            // texture tag.
            m_SpecularTexture = Content.Load<Texture2D>( filename );
        }
    }
}
