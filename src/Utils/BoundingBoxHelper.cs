/*
 * Static helper that draws wireframe boxes and frusta. Init stores the device and shader and
 * builds a position-and-colour vertex declaration. Each public overload reduces to DrawCorners,
 * with identity as the default world matrix. Drawing happens only while ShowBoundingBoxes is true.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace Bash.Utils
{
    public static class BoundingBoxHelper
    {

        /// <summary>
        /// These are null until Init runs, so DrawCorners throws if ShowBoundingBoxes is turned on
        /// before Init.
        /// </summary>
        public static Effect m_Shader;
        public static GraphicsDevice m_GraphicsDevice;
        public static VertexDeclaration m_VertDecl;

        public static bool ShowBoundingBoxes = false;

        public static void Init(GraphicsDevice device, Effect shader)
        {
            m_GraphicsDevice = device;
            m_Shader = shader;
            m_VertDecl = new VertexDeclaration(m_GraphicsDevice, VertexPositionColor.VertexElements);
        }

        public static void DrawBoundingBox(BoundingBox bb, Color color, Matrix world)
        {
            DrawCorners(bb.GetCorners(), color, world);
        }

        public static void DrawBoundingBox(BoundingBox bb, Color color)
        {
            DrawBoundingBox(bb, color, Matrix.Identity);
        }

        public static void DrawBoundingFrustum(BoundingFrustum frustum, Color color, Matrix world)
        {
            DrawCorners(frustum.GetCorners(), color, world);
        }

        public static void DrawBoundingFrustum(BoundingFrustum frustum, Color color)
        {
            DrawBoundingFrustum(frustum, color, Matrix.Identity);
        }

        private static void DrawCorners(Vector3[] corners, Color color, Matrix world)
        {
            // We don't draw bounding boxes if this bool is false (so we don't have to check
            // whether we should draw a bounding box or not in all the functions that call these)
            if(!ShowBoundingBoxes)
                return;
            
            // GetCorners gives the near face (top-left, top-right, bottom-right, bottom-left) and
            // then the far face in the same order. Swapping the first two of each face makes every
            // face a 2x2 grid: 0 top-right, 1 top-left, 2 bottom-right, 3 bottom-left.
            VertexPositionColor[] verts = new VertexPositionColor[8];

            verts[0]= new VertexPositionColor(corners[1], color);
            verts[1]= new VertexPositionColor(corners[0], color);
            verts[2]= new VertexPositionColor(corners[2], color);
            verts[3]= new VertexPositionColor(corners[3], color);
            verts[4]= new VertexPositionColor(corners[5], color);
            verts[5]= new VertexPositionColor(corners[4], color);
            verts[6]= new VertexPositionColor(corners[6], color);
            verts[7]= new VertexPositionColor(corners[7], color);

            // With that grid, the pairs 0-1, 0-2, 1-3 and 2-3 outline the near face, the next four
            // outline the far face, and the last four join matching near and far corners, giving
            // 12 edges.
            short[] index = {
                                0, 1, 
                                0, 2,
                                1, 3, 
                                2, 3,

                                4, 5, 
                                4, 6,
                                5, 7, 
                                6, 7,

                                0, 4,
                                1, 5,
                                2, 6,
                                3, 7
                                };

            m_GraphicsDevice.VertexDeclaration = m_VertDecl;
            // Selects the bounding-box technique through EffectHelper. View and Projection come
            // from the static Camera, so boxes match the current camera.
            m_Shader.CurrentTechnique = m_Shader.Techniques[EffectHelper.GetTechnique(TECHNIQUE.BoundingBox)];
            m_Shader.Parameters["World"].SetValue(world);
            m_Shader.Parameters["View"].SetValue(Bash.CameraNS.Camera.View);
            m_Shader.Parameters["Projection"].SetValue(Bash.CameraNS.Camera.Projection);

            // Effect and every pass are bracketed by Begin/End, and the draw call sits inside each
            // pass.
            m_Shader.Begin();

            foreach(EffectPass pass in m_Shader.CurrentTechnique.Passes) 
            {
                pass.Begin();
                // LineList with 8 vertices and 12 primitives uses all 24 indices, two per edge.
                m_GraphicsDevice.DrawUserIndexedPrimitives(PrimitiveType.LineList, verts, 0, 8, index, 0, 12);
                pass.End();
            }

            m_Shader.End();
        }
    }
}
