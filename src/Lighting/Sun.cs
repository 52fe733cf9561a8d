/*
 * Renders a directional light's shadows with split shadow maps and uploads the light's values to
 * the shader. Initialize stores the device and effect, sizes the shadow map and the split table,
 * and sends the light direction and colours; it has to run before Render or any setter that
 * touches the shader. Each Render splits the camera's near-to-far range, then handles each split
 * from farthest to nearest. For each one it fits a light projection around that slice of the
 * camera frustum, draws depth into a square float target, and draws the scene again clipped to
 * that slice and to a matching depth range. All state is static and shared, and Render also
 * overwrites Camera.View and Camera.Projection.
 */
using System;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Bash.CameraNS;
using Bash.Utils;

namespace Bash.Lighting
{
    /// <summary>
    /// Holds its state in static fields, so there is a single light and a single shadow map for the
    /// whole program.
    /// </summary>
    public static class Sun
    {
        /// <summary>
        /// The lights direction
        /// </summary>
        public static Vector4 Direction = Vector4.Zero;
        public static Vector4 DiffuseColor = new Vector4(0.6f, 0.6f, 1, 1); 
        /// <summary>
        /// Brightness is a percentage mapped to 0–1 per channel, e.g. BRIGHTNESS 30 gives an
        /// ambient of 0.3 grey; SetBrightness rebuilds it the same way.
        /// </summary>
        public static Vector4 AmbientColor = new Vector4(Settings.BRIGHTNESS / 100.0f, Settings.BRIGHTNESS / 100.0f, Settings.BRIGHTNESS / 100.0f, 1);
        
        // Virtual camera parameters
        private const float Near = 10;
        /// <summary>
        /// Only a working value: CalculateLightForFrustrum overwrites it for every split.
        /// </summary>
        private static float Far = 200;
        public static Vector3 Position = new Vector3(-200,120,200);
        public static Vector3 Lookat = Vector3.Zero;
        /// <summary>
        /// The loose far plane used for the first light projection, before Far is tightened to the
        /// current split's corners.
        /// </summary>
        private const float FarMax = 400f;

        /// <summary>
        /// A 90° field of view with aspect 1 matches the square shadow map.
        /// </summary>
        private const float FOV = (float)Math.PI / 2;
        private const float Aspect = 1;

        /// <summary>
        ///  Xna stuff
        /// </summary>
        private static GraphicsDevice m_GraphicsDevice;

        /// <summary>
        /// The device shader
        /// </summary>
        private static Effect m_Shader;

        /// <summary>
        /// The light view and projection matrices
        /// </summary>
        public static Matrix View;
        public static Matrix Projection;

        /// <summary>
        /// SHADOWMAP RELATED
        /// </summary>
        private static RenderTarget2D m_ShadowMapTarget;
        private static DepthStencilBuffer m_ShadowMapDepthBuffer;
        private static Texture2D m_ShadowMapTexture;
        public static int SHADOWMAP_SIZE;
        private static float[] m_SplitDistances;
        private static float m_SplitCountDiv;
        private static Matrix m_ShadowMapTextureScale;
        private static Vector3[] m_FrustumCorners = new Vector3[8];
        /// <summary>
        /// Starts as identity; CalculateLightForFrustrum rewrites only the X/Y scale (M11, M22) and
        /// translation (M41, M42).
        /// </summary>
        private static Matrix m_LightCropView = new Matrix(1,0,0,0, 0,1,0,0, 0,0,1,0, 0,0,0,1);
        public static int m_NumSplits = Settings.SHADOW_SPLITS;
        private static float m_SplitSchemeLambda = Settings.SHADOW_LAMBDA;
        private static bool m_ShowSprites;


        // Screenshot taking
        private static bool m_TakeScreenshot = false;

        /// <summary>
        /// Screenshot taking
        /// </summary>
        public static ResolveTexture2D m_Screenshot;

        /// <summary>
        /// Lambda parameter for split computation
        /// </summary>
        public static float SplitSchemeLambda
        {
            get { return m_SplitSchemeLambda; }
            // Accepts any value; CalculateSplitDistances clamps it to 0–1 on its next run.
            set { m_SplitSchemeLambda = value; }
        }

        public static void Initialize(GraphicsDevice graphicsDevice, Effect shader)
        {
            // The device and effect must be stored before SetShadowMapSize, which uses both to
            // create targets and set ShadowMapSize.
            m_GraphicsDevice = graphicsDevice;
            m_Shader = shader;

            SetShadowMapSize(Settings.SHADOW_MAP);
            SetNumSplits(m_NumSplits);

            // W is 0, so Normalize works on the XYZ direction alone. With the default positions,
            // (200,-120,-200) has length about 307.2, giving roughly (0.651,-0.391,-0.651).
            Direction = new Vector4(Lookat - Position, 0);
            Direction.Normalize();

            m_Shader.Parameters["LightDir"].SetValue(new Vector3(Direction.X, Direction.Y, Direction.Z));
            m_Shader.Parameters["LightColor"].SetValue(new Vector3(DiffuseColor.X, DiffuseColor.Y, DiffuseColor.Z));
            m_Shader.Parameters["LightAmbient"].SetValue(new Vector3(AmbientColor.X, AmbientColor.Y, AmbientColor.Z));
        }

        /// <summary>
        /// Calculates the distances of the splits (in camera space)
        /// </summary>
        private static void CalculateSplitDistances()
        {
            // The result is written back, so the property can later return the clamped value.
            m_SplitSchemeLambda = MathHelper.Clamp(m_SplitSchemeLambda, 0, 1);

            // n is the far-to-near ratio, so NEAR * n^k reaches Camera.Far at k = 1. With the near
            // plane at 0.5, Far = 200 and 4 splits, n = 400 and split 1 falls at 0.5 * 400^0.25,
            // about 2.24.
            float n = Camera.Far / Camera.NEAR;

            for (int s = 0; s < m_NumSplits; s++)
            {
                // k runs over 0, 1/N, …, (N-1)/N, so the loop fills slots 0..N-1 of the N+1-entry
                // table.
                float k = s * m_SplitCountDiv;

                // logarithmic split scheme
                float l = (float)(Camera.NEAR * Math.Pow(n, k));

                // uniform split scheme
                float u = Camera.NEAR + (Camera.Far - Camera.NEAR) * k;

                // Lambda 1 is purely logarithmic and 0 is purely uniform. With the near plane at
                // 0.5, Far 200, 4 splits and lambda 0.5, split 1 is 0.5·2.24 + 0.5·50.375 ≈ 26.3.
                m_SplitDistances[s] = l * m_SplitSchemeLambda + u * (1 - m_SplitSchemeLambda);
            }

            m_SplitDistances[0] = Camera.NEAR; // = nearplane
            // The loop never reaches slot N, so the last boundary is set to the camera far plane
            // here.
            m_SplitDistances[m_NumSplits] = Camera.Far;         // = farplane
        }

        public static void Render(GameTime gameTime)
        {
            DepthStencilBuffer oldBuffer;

            // With shadows off, no split, target or light matrix work is done; the scene gets a
            // single normal draw.
            if (Settings.SHADOWS_ON == false)
            {
                m_GraphicsDevice.Clear(ClearOptions.Target | ClearOptions.DepthBuffer, Color.Black, 1, 0);

                // Draw scene using single pass
                Main.DrawScene(gameTime, false);

                MakeScreenshot();
                return;
            }

            CalculateSplitDistances();
            m_GraphicsDevice.Clear(ClearOptions.Target | ClearOptions.DepthBuffer, Color.Black, 1, 0);

            // calculate height and size of each viewport
            float subViewportHeight = m_GraphicsDevice.Viewport.Height / m_NumSplits;
            // The sprite scale that makes the square shadow map as tall as one strip, e.g. 150 /
            // 1024 ≈ 0.146.
            float subTextureSize = subViewportHeight / SHADOWMAP_SIZE;
            
            // Render shadow passes
            for (int s = m_NumSplits - 1; s >= 0; s--)
            {
                float near = m_SplitDistances[s];
                float far = m_SplitDistances[s + 1];

                // calculate frustum corners positions
                CalculateFrustumCorners(near, far, 1.10f);
                CalculateLightForFrustrum();

                oldBuffer = m_GraphicsDevice.DepthStencilBuffer;
                // The shadow map's depth buffer is swapped in because the back-buffer depth buffer
                // has a different size from the square render target.
                m_GraphicsDevice.DepthStencilBuffer = m_ShadowMapDepthBuffer;
                m_GraphicsDevice.SetRenderTarget(0, m_ShadowMapTarget);
                // Clearing to white with depth 1 means texels with no occluder hold the largest
                // value.
                m_GraphicsDevice.Clear(ClearOptions.Target | ClearOptions.DepthBuffer, Color.White, 1, 0);

                // Set shader values
                m_Shader.Parameters["LightView"].SetValue(View);
                m_Shader.Parameters["LightProjection"].SetValue(Projection);

                // Draw scene using single pass
                Main.DrawScene(gameTime, true);

                // Revert to original buffers
                m_GraphicsDevice.DepthStencilBuffer = oldBuffer;

                m_GraphicsDevice.SetRenderTarget(0, null);

                // Row-vector order goes world → light view → light clip → shadow-map texture
                // coordinates. It is set here because the camera pass below reads it.
                m_Shader.Parameters["ShadowMapMatrix"].SetValue(View * Projection * m_ShadowMapTextureScale);
                var vp = m_GraphicsDevice.Viewport;

                // Each split writes only its own band of the depth buffer. With 4 splits, split 1
                // uses 0.25–0.5, so nearer slices keep smaller depths than farther ones.
                vp.MinDepth = s * m_SplitCountDiv;
                vp.MaxDepth = (s + 1) * m_SplitCountDiv;
                m_GraphicsDevice.Viewport = vp;

                // Setup camera view/proj parameters
                CalculateViewProj(ref Camera.View, ref Camera.Projection, Camera.Position, Camera.Lookat, Vector3.Up, MathHelper.PiOver4, near, far, Camera.Aspect);
                
                m_ShadowMapTexture = m_ShadowMapTarget.GetTexture();
                m_Shader.Parameters["ShadowMapTexture"].SetValue(m_ShadowMapTexture);
                m_GraphicsDevice.RenderState.CullMode = CullMode.CullCounterClockwiseFace;

  
                // Draw scene using single pass
                Main.DrawScene(gameTime, false);

                if (m_ShowSprites)
                { // Draw box to see shadowmap
                    using (SpriteBatch spriteBatch = new SpriteBatch(m_GraphicsDevice))
                    {
                        // Draws a debug strip per split at y = s·strip height, showing that
                        // split's shadow map.
                        spriteBatch.Begin(SpriteBlendMode.None, SpriteSortMode.Texture, SaveStateMode.None);
                        spriteBatch.Draw(m_ShadowMapTexture, new Vector2(0, s * subViewportHeight), null, Color.White, 0,
                                         Vector2.Zero, subTextureSize, SpriteEffects.None, 1);
                        spriteBatch.End();
                    }

                    // SpriteBatch turns off depth testing and SaveStateMode.None does not restore
                    // it, so it is turned back on before the next split draws.
                    m_GraphicsDevice.RenderState.DepthBufferEnable = true;
                }
            }

            MakeScreenshot();
        }

        private static void MakeScreenshot()
        {
            // A one-shot request: TakeScreenshot sets the flag, and the next Render ends by
            // capturing the finished back buffer once and clearing the flag.
            if (m_TakeScreenshot)
            {
                m_Screenshot = new ResolveTexture2D(m_GraphicsDevice, m_GraphicsDevice.Viewport.Width,
                                                         m_GraphicsDevice.Viewport.Height, 1, SurfaceFormat.Color);
                m_GraphicsDevice.ResolveBackBuffer(m_Screenshot);

                m_TakeScreenshot = false;
            }
        }

        /// <summary>
        /// Calculate the Lightspace matrix for the current light position and orientation
        /// </summary>
        private static void CalculateLightForFrustrum()
        {
            // First pass uses FarMax, so every corner of the slice falls inside the depth range
            // before it is measured.
            CalculateViewProj(ref View, ref Projection, Position, Lookat, Vector3.Up, FOV, Near, FarMax, 1);

            float maxX = float.MinValue;
            float maxY = float.MinValue;
            float maxZ = 0;

            float minX = float.MaxValue;
            float minY = float.MaxValue;

            var vp = View * Projection;
            for (int i = 0; i < 8; i++)
            { // Calculate min/max x, y, z among all corner points
                // Only X and Y are divided by W. Z stays in clip space, which for this projection
                // is about 400·(d−10)/390 at distance d from the light, so maxZ roughly tracks the
                // farthest corner's distance past Near.
                Vector4 transf = Vector4.Transform(m_FrustumCorners[i], vp);
                transf.X /= transf.W;
                transf.Y /= transf.W;

                if (transf.X > maxX) maxX = transf.X;
                if (transf.Y > maxY) maxY = transf.Y;

                if (transf.Y < minY) minY = transf.Y;
                if (transf.X < minX) minX = transf.X;

                if (transf.Z > maxZ) maxZ = transf.Z;
            }
            // Clamping keeps the crop from growing beyond the light's full field of view, however
            // far the slice reaches outside it.
            maxX = MathHelper.Clamp(maxX, -1.0f, 1.0f);
            maxY = MathHelper.Clamp(maxY, -1.0f, 1.0f);
            minX = MathHelper.Clamp(minX, -1.0f, 1.0f);
            minY = MathHelper.Clamp(minY, -1.0f, 1.0f);

            // Adding Near and a 1.25 margin turns that depth back into a far-plane distance just
            // past the farthest corner.
            Far = maxZ + Near + 1.25f;

            CalculateViewProj(ref View, ref Projection, Position, Lookat, Vector3.Up, FOV, Near, Far, 1);

            // Maps the box to −1..1. For minX −0.5 and maxX 0.3, scaleX is 2.5 and offsetX is
            // 0.25, sending −0.5 to −1 and 0.3 to 1. A box of zero width gives an infinite scale.
            float scaleX = 2.0f / (maxX - minX);
            float scaleY = 2.0f / (maxY - minY);
            float offsetX = -0.5f * (maxX + minX) * scaleX;
            float offsetY = -0.5f * (maxY + minY) * scaleY;

            m_LightCropView.M11 = scaleX;
            m_LightCropView.M22 = scaleY;
            m_LightCropView.M41 = offsetX;
            m_LightCropView.M42 = offsetY;

            // The crop matrix keeps its third column as identity, so the depth terms below come
            // straight from the perspective projection.
            Projection = Projection * m_LightCropView;
            // Dividing both depth terms by Far gives a clip Z of (d − Near)/(Far − Near) for a
            // point at view distance d, while W stays unchanged.
            Projection.M33 /= (Far);
            Projection.M43 /= (Far);
        }

        private static void CalculateViewProj(ref Matrix view, ref Matrix projection, Vector3 position, Vector3 lookat, Vector3 up, float fov, float near, float far, float aspect)
        {
            view = Matrix.CreateLookAt(position, lookat, up);
            projection = Matrix.CreatePerspectiveFieldOfView(fov, aspect, near, far);
        }

        /// <summary>
        /// Calculates the frustum corners in world space using the input parameters
        /// </summary>
        private static void CalculateFrustumCorners(float near, float far, float scale)
        {
            // construct two camera space planes up the view direction
            Vector3 dir = Camera.Lookat - Camera.Position;
            dir = Vector3.Normalize(dir);

            // The basis is built from world Up, so a camera looking straight up or down gives a
            // zero cross product, and normalizing it gives NaN.
            Vector3 right = Vector3.Cross(Vector3.Up, dir);
            right = Vector3.Normalize(right);

            Vector3 up = Vector3.Cross(dir, right);

            // calculate half screen size in world space
            var hs_near = (float)Math.Tan(MathHelper.PiOver4 / 2) * near;
            var hs_near_right = hs_near * Camera.Aspect;

            var hs_far = (float)Math.Tan(MathHelper.PiOver4 / 2) * far;
            var hs_far_right = hs_far * Camera.Aspect;

            // calculate position on near plane
            Vector3 point = Camera.Position + dir * (near);

            // calculate distance vectors between camera and both planes seen from the camera up vector
            Vector3 distanceVectorNearRight = right * hs_near_right;
            Vector3 distanceVectorNearUp = up * hs_near;

            Vector3 distanceVectorFarRight = right * hs_far_right;
            Vector3 distanceVectorFarUp = up * hs_far;

            // calculate frustum corners in world space
            m_FrustumCorners[0] = point - distanceVectorNearRight - distanceVectorNearUp;
            m_FrustumCorners[1] = point - distanceVectorNearRight + distanceVectorNearUp;
            m_FrustumCorners[2] = point + distanceVectorNearRight + distanceVectorNearUp;
            m_FrustumCorners[3] = point + distanceVectorNearRight - distanceVectorNearUp;

            // calculate position on far plane
            point = Camera.Position + dir * far;
            m_FrustumCorners[4] = point - distanceVectorFarRight - distanceVectorFarUp;
            m_FrustumCorners[5] = point - distanceVectorFarRight + distanceVectorFarUp;
            m_FrustumCorners[6] = point + distanceVectorFarRight + distanceVectorFarUp;
            m_FrustumCorners[7] = point + distanceVectorFarRight - distanceVectorFarUp;

            // calculate center of all frustum corners
            Vector3 center = Vector3.Zero;
            for (int i = 0; i < 8; i++)
                center += m_FrustumCorners[i];
            center /= 8;

            // scale and recalculate frustum corners
            for (int i = 0; i < 8; i++)
            {
                Vector3 direction = m_FrustumCorners[i] - center;
                // Moves each corner along its offset from the centroid, e.g. a corner 10 units
                // from the centre ends up 11 units away when scale is 1.10.
                m_FrustumCorners[i] += direction * (scale - 1);
            }
        }

        public static void ShowSprites()
        {
            m_ShowSprites = !m_ShowSprites;
        }

        public static void SetNumSplits(int num)
        {
            // Values are clamped to 1–9. The table gets one more entry than the split count,
            // because Render reads both s and s+1.
            m_NumSplits = (int)MathHelper.Clamp(num, 1, 9);
            m_SplitCountDiv = 1.0f / m_NumSplits;
            m_SplitDistances = new float[m_NumSplits + 1];
        }

        public static void SetShadowMapSize(int size)
        {
            int value = (int)MathHelper.Clamp(size, 128, 4096);

            // SHADOWMAP_SIZE starts at 0, so the first call always goes on; later calls with the
            // same clamped size keep the existing targets.
            if (value == SHADOWMAP_SIZE)
                return;

            SHADOWMAP_SIZE = value;
            // A half-texel offset, e.g. 0.5 + 0.5/1024 ≈ 0.50049 for a 1024 map.
            float offset = .5f + (.5f / SHADOWMAP_SIZE);

            // Maps clip X and Y from −1..1 to 0..1 texture coordinates. Y is flipped because
            // texture rows run downward, and Z passes through unchanged.
            m_ShadowMapTextureScale = new Matrix(
                .5f, 0, 0, 0,
                0, -.5f, 0, 0,
                0, 0, 1, 0,
                offset, offset, 0, 1
                );

			if (m_ShadowMapTarget != null)
				m_ShadowMapTarget.Dispose();
			
            // The old target is disposed first, since a new device resource is created for each
            // size change.
            m_ShadowMapTarget = new RenderTarget2D(m_GraphicsDevice,
											       SHADOWMAP_SIZE,
											       SHADOWMAP_SIZE,
											       1,
											       SurfaceFormat.Single,
											       RenderTargetUsage.PreserveContents);

			if (m_ShadowMapDepthBuffer != null)
				m_ShadowMapDepthBuffer.Dispose();
			
			m_ShadowMapDepthBuffer = new DepthStencilBuffer(m_GraphicsDevice,
														    SHADOWMAP_SIZE,
														    SHADOWMAP_SIZE,
														    DepthFormat.Depth24Stencil8);

			m_Shader.Parameters["ShadowMapSize"].SetValue(SHADOWMAP_SIZE);
        }

        public static void SetBrightness()
        {
            AmbientColor = new Vector4(Settings.BRIGHTNESS / 100.0f, Settings.BRIGHTNESS / 100.0f, Settings.BRIGHTNESS / 100.0f, 1);
            // This uploads only the ambient term; the direction and diffuse colour are set only
            // once, in Initialize.
            m_Shader.Parameters["LightAmbient"].SetValue(new Vector3(AmbientColor.X, AmbientColor.Y, AmbientColor.Z));
        }

        public static void TakeScreenshot()
        {
            m_TakeScreenshot = true;
        }
    }
}
