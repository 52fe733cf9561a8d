/*
 * Draws one textured quad, centred on the origin of a world matrix, through a shared shader. Init
 * must run first: it keeps the device and shader and builds the vertex declaration, four vertices
 * and six indices that every Draw reuses. Draw rewrites the shared vertices' positions and texture
 * coordinates in place on each call, then runs every pass of the chosen technique. The overload
 * taking a position builds a camera-facing world matrix first.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Bash.CameraNS;

namespace Bash.Utils
{
    public static class Billboard
    {
        private static VertexDeclaration m_VertexDecl;
        private static VertexPositionTexture[] m_Vertices;
        private static short[] m_IB;

        private static GraphicsDevice m_GraphicsDevice;
        private static Effect m_Shader;

        public static void Init(GraphicsDevice graphicsDevice, Effect shader)
        {
            m_GraphicsDevice = graphicsDevice;
            m_Shader         = shader;

            m_VertexDecl = new VertexDeclaration(graphicsDevice, VertexPositionTexture.VertexElements);

            m_Vertices = new VertexPositionTexture[]
                         {
                             new VertexPositionTexture(Vector3.Zero, Vector2.One),   
                             new VertexPositionTexture(Vector3.Zero, Vector2.UnitY), 
                             new VertexPositionTexture(Vector3.Zero, Vector2.Zero),  
                             new VertexPositionTexture(Vector3.Zero, Vector2.UnitX)
                         };


            // Two triangles, 0-1-2 and 2-3-0, share the diagonal from vertex 0 to vertex 2 and
            // together cover the quad.
            m_IB = new short[] { 0, 1, 2, 2, 3, 0 };
        }

        public static void Draw(float width, float height, BillboardRotation rotation, TECHNIQUE technique, Matrix world)
        {
            // Arrays are reference types, so this names the same shared array, and the writes
            // below change m_Vertices.
            VertexPositionTexture[] vertices = m_Vertices;

            // Corners run (−w/2, −h/2), (w/2, −h/2), (w/2, h/2), (−w/2, h/2); for width 2 and
            // height 1 that gives (−1, −0.5), (1, −0.5), (1, 0.5), (−1, 0.5).
            vertices[0].Position.X = -width / 2;
            vertices[0].Position.Y = -height / 2;
            vertices[0].Position.Z = 0;

            vertices[1].Position.X =  width / 2;
            vertices[1].Position.Y = -height / 2;
            vertices[1].Position.Z = 0;

            vertices[2].Position.X =  width / 2;
            vertices[2].Position.Y =  height / 2;
            vertices[2].Position.Z = 0;

            vertices[3].Position.X = -width / 2;
            vertices[3].Position.Y = height / 2;
            vertices[3].Position.Z = 0;

            // Every rotation sets all four texture coordinates; Zero puts back the mapping Init
            // gives.
            switch (rotation)
            {
                case BillboardRotation.Zero:
                    m_Vertices[0].TextureCoordinate = Vector2.One;
                    m_Vertices[1].TextureCoordinate = Vector2.UnitY;
                    m_Vertices[2].TextureCoordinate = Vector2.Zero;
                    m_Vertices[3].TextureCoordinate = Vector2.UnitX;

                    break;
                // Each case shifts the Zero mapping by one more vertex: Ninety gives vertex 0 the
                // coordinate vertex 1 has under Zero, OneEighty the one vertex 2 has, and
                // TwoSeventy the one vertex 3 has. A value outside the four cases leaves the
                // previous call's coordinates in place.
                case BillboardRotation.Ninety:    
                    m_Vertices[0].TextureCoordinate = Vector2.UnitY;
                    m_Vertices[1].TextureCoordinate = Vector2.Zero;
                    m_Vertices[2].TextureCoordinate = Vector2.UnitX;
                    m_Vertices[3].TextureCoordinate = Vector2.One;

                    break;
                case BillboardRotation.OneEighty: 
                    m_Vertices[0].TextureCoordinate = Vector2.Zero; 
                    m_Vertices[1].TextureCoordinate = Vector2.UnitX;
                    m_Vertices[2].TextureCoordinate = Vector2.One;  
                    m_Vertices[3].TextureCoordinate = Vector2.UnitY;

                    break;
                case BillboardRotation.TwoSeventy:
                    m_Vertices[0].TextureCoordinate = Vector2.UnitX;
                    m_Vertices[1].TextureCoordinate = Vector2.One;  
                    m_Vertices[2].TextureCoordinate = Vector2.UnitY;
                    m_Vertices[3].TextureCoordinate = Vector2.Zero; 

                    break;
            }

            m_Shader.CurrentTechnique = m_Shader.Techniques[EffectHelper.GetTechnique(technique)];

            // World is the only shader parameter set here; the others keep whatever they already
            // held.
            m_Shader.Parameters["World"].SetValue(world);     

            m_Shader.Begin();

            foreach (EffectPass pass in m_Shader.CurrentTechnique.Passes)
            {
                pass.Begin();

                m_GraphicsDevice.VertexDeclaration = m_VertexDecl;
                // Draws two triangles from four vertices and six indices, starting at offset 0 in
                // both arrays.
                m_GraphicsDevice.DrawUserIndexedPrimitives(PrimitiveType.TriangleList, m_Vertices, 0, 4, m_IB, 0, 2);

                pass.End();
            }

            m_Shader.End();
        }

        public static void Draw(Vector3 position, float width, float height, BillboardRotation rotation, TECHNIQUE technique)
        {
            // CreateBillboard places the quad at position and turns it toward Camera.Position,
            // with the normalised look direction passed as the camera's forward vector.
            Matrix rotationMatrix = Matrix.CreateBillboard(position, Camera.Position, Vector3.Up, Vector3.Normalize(Camera.Lookat - Camera.Position));

            Draw(width, height, rotation, technique, rotationMatrix);
        }
    }
}
